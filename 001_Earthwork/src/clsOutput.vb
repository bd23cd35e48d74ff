' Writes reports to a text file as HTML, CSV or plain text, all through one StreamWriter.
' OpenTextFile_ForWrite creates that writer, and CloseTextFile_ForWrite or Dispose closes it and
' flushes it. A StreamReader can also be opened and closed alongside it. Every writer method
' checks that the writer exists, catches any exception and reports the outcome only as a Boolean,
' so nothing here throws to the caller. A report is written by opening the file, writing a header,
' then lines or table rows, then (for HTML) a footer, and finally closing the file.
Imports System.IO

Public Class clsOutput
    Implements IDisposable
#Region " initialize class "
    ' used in Dispose
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' used in output routines  ======================================================
    Private Const DBL_QUOTE As Integer = 34
    ' HTML table structure:
    Private Structure HTML_TABLE
        Dim TableWidth As Int16     ' Percent
        Dim CellWidth As Int16      ' Percent
        Dim CellSpacing As Int16    ' number of pixels
        Dim CellPadding As Int16    ' number of visible pixels
    End Structure
    ''' <summary>
    ''' Holds the attribute values that HTML_OpenTable and the cell writers put into the markup;
    ''' each starts at zero until an HTML_ property sets it, and each is written as a bare number.
    ''' </summary>
    Private reportTable As HTML_TABLE
#End Region

#Region " open/close  Methods "
    ''' <summary>
    ''' Only opened and closed in this class; no method here reads from it.
    ''' </summary>
    Private tsIn As StreamReader = Nothing
    ''' <summary>
    ''' Shared by every write method; while it is Nothing, each of them returns False without
    ''' writing.
    ''' </summary>
    Private tsOut As StreamWriter = Nothing
    ''' <summary>
    ''' One flag covers both the reader and the writer: it stays set while either one is open.
    ''' </summary>
    Private tsIsOpen As Boolean
    Public Sub New()
        tsIsOpen = False
    End Sub
    ''' <summary>
    ''' Returns True when there was nothing to close or the close succeeded. If Close throws, the
    ''' result is False, but the Finally still drops the writer and sets the flag from the reader
    ''' alone, so the writer counts as closed either way.
    ''' </summary>
    Friend Function CloseTextFile_ForWrite() As Boolean
        Dim retVal As Boolean = False
        Try
            If tsOut IsNot Nothing Then tsOut.Close()
            retVal = True
        Catch ex As Exception
            ' ignore any errors
        Finally
            tsOut = Nothing
            tsIsOpen = tsIn IsNot Nothing
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Mirrors CloseTextFile_ForWrite for the reader: the reference is cleared and the flag then
    ''' follows the writer, even when Close fails.
    ''' </summary>
    Friend Function CloseTextFile_ForRead() As Boolean
        Dim retVal As Boolean = False
        Try
            If tsIn IsNot Nothing Then tsIn.Close()
            retVal = True
        Catch ex As Exception
            ' ignore any errors
        Finally
            tsIn = Nothing
            tsIsOpen = tsOut IsNot Nothing
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' An existing file of that name is deleted first, so each report starts from an empty file. If
    ''' the delete or the create throws, the writer stays Nothing, False is returned, and later
    ''' writes do nothing.
    ''' </summary>
    Friend Function OpenTextFile_ForWrite(ByVal fileName As String) As Boolean
        OpenTextFile_ForWrite = False
        Try
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If
            tsOut = New StreamWriter(fileName)
            tsIsOpen = True
            OpenTextFile_ForWrite = True
        Catch ex As Exception
            tsOut = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False without throwing when the file does not exist or cannot be opened, and in both
    ''' cases leaves the reader Nothing.
    ''' </summary>
    Friend Function OpenTextFile_ForRead(ByVal fileName As String) As Boolean
        OpenTextFile_ForRead = False
        Try
            If File.Exists(fileName) Then
                tsIn = New StreamReader(fileName)
                tsIsOpen = True
                OpenTextFile_ForRead = True
            Else
                tsIn = Nothing
            End If
        Catch ex As Exception
            tsIn = Nothing
        End Try
    End Function
#End Region
    ' general purpose output routines  =============================================
#Region " HTML Output Methods "
    ''' <summary>
    ''' Each of these four properties reads or writes one field of reportTable. The table and cell
    ''' writers read these values at the moment they write, so set them before writing.
    ''' </summary>
    Public Property HTML_CellWidth() As Int16
        Get
            HTML_CellWidth = reportTable.CellWidth
        End Get
        Set(ByVal Value As Int16)
            reportTable.CellWidth = Value
        End Set
    End Property
    Public Property HTML_TableWidth() As Int16
        Get
            HTML_TableWidth = reportTable.TableWidth
        End Get
        Set(ByVal Value As Int16)
            reportTable.TableWidth = Value
        End Set
    End Property
    Public Property HTML_CellSpacing() As Int16
        Get
            HTML_CellSpacing = reportTable.CellSpacing
        End Get
        Set(ByVal Value As Int16)
            reportTable.CellSpacing = Value
        End Set
    End Property
    Public Property HTML_CellPadding() As Int16
        Get
            HTML_CellPadding = reportTable.CellPadding
        End Get
        Set(ByVal Value As Int16)
            reportTable.CellPadding = Value
        End Set
    End Property
    ''' <summary>
    ''' Select Case True takes the first case that is true, so a closing &lt;/p&gt; wins over
    ''' &lt;br&gt;, and with both False nothing is appended. With the defaults, a&lt;b is written as
    ''' &lt;p&gt;a&amp;lt;b&lt;/p&gt;; with parCloseTag False and BreakTag True it is written as
    ''' &lt;p&gt;a&amp;lt;b&lt;br&gt;. An empty line becomes &amp;nbsp; so the paragraph still takes
    ''' up space.
    ''' </summary>
    Friend Function HTML_WriteLine(ByVal inLine As String,
                                   Optional ByVal parOpenTag As Boolean = True,
                                   Optional ByVal parCloseTag As Boolean = True,
                                   Optional ByVal BreakTag As Boolean = False) As Boolean
        HTML_WriteLine = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim s As String
            s = ""
            If parOpenTag Then s = "<p>"
            If Len(inLine) = 0 Then
                s = s & "&nbsp;"
            Else
                s = s & StringToXML(inLine)
            End If
            Select Case True
                Case parCloseTag
                    s = s & "</p>"
                Case BreakTag
                    s = s & "<br>"
            End Select
            tsOut.WriteLine(s)
            HTML_WriteLine = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes the document head, opens the body and adds a title block: the title as a heading, a
    ''' fixed report line, the current user name and today's date in the current culture's short
    ''' format. HTML_WriteFooter writes the matching closing tags.
    ''' </summary>
    Friend Function HTML_WriteHeader(ByVal docTitle As String) As Boolean
        HTML_WriteHeader = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine("<html>")
            tsOut.WriteLine("")
            tsOut.WriteLine("<head>")
            tsOut.WriteLine("<meta http-equiv=Content-Type content=""text/html; charset=utf-8"">")
            tsOut.WriteLine("<title>" & docTitle & "</title>")
            tsOut.WriteLine("</head>")
            tsOut.WriteLine("")
            tsOut.WriteLine("<body>")
            tsOut.WriteLine("")
            tsOut.WriteLine("<H1>" & StringToXML(docTitle) & "</H1>")
            tsOut.WriteLine("<p>Highway Agency Report<br>")
            tsOut.WriteLine("Created by: " & StringToXML(Environment.UserName) & "<br>")
            tsOut.WriteLine("Created on: " & StringToXML(Now.ToShortDateString) & "</p>")
            tsOut.WriteLine("<p>&nbsp;</p>")
            HTML_WriteHeader = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes the opening table tag from reportTable, then one th cell for each element from LBound
    ''' to UBound, with an empty header shown as &amp;nbsp;. The table is left open: rows follow,
    ''' and HTML_CloseTable must end it. A Nothing array makes LBound throw, and the Catch turns
    ''' that into False.
    ''' </summary>
    Friend Function HTML_OpenTable(ByVal strColHeaders() As String) As Boolean
        HTML_OpenTable = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim n As Integer
            Dim s As String
            s = "<table border=0 cellspacing=" & reportTable.CellSpacing.ToString &
                " cellpadding=" & reportTable.CellPadding.ToString &
                " width=" & reportTable.TableWidth.ToString & ">"
            tsOut.WriteLine(s)
            For n = LBound(strColHeaders) To UBound(strColHeaders)
                tsOut.WriteLine(vbTab & vbTab & "<th valign=""top"" align=""left"">")
                s = vbTab & vbTab & vbTab
                If Len(strColHeaders(n)) = 0 Then
                    s = s & "&nbsp;"
                Else
                    s = s & StringToXML(strColHeaders(n))
                End If
                tsOut.WriteLine(s)
                tsOut.WriteLine(vbTab & vbTab & "</th>")
            Next
            HTML_OpenTable = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes only the closing tag and does not check whether a table is open.
    ''' </summary>
    Friend Function HTML_CloseTable() As Boolean
        HTML_CloseTable = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine("</table>")
            HTML_CloseTable = True
        Catch ex As Exception
        End Try
    End Function
    Friend Function HTML_OpenTableRow() As Boolean
        HTML_OpenTableRow = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine("<tr>")
            HTML_OpenTableRow = True
        Catch ex As Exception
        End Try
    End Function
    Friend Function HTML_CloseTableRow() As Boolean
        HTML_CloseTableRow = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine("</tr>")
            HTML_CloseTableRow = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Each element becomes one td with the CellWidth width, so the elements x and an empty string
    ''' give two cells, x and &amp;nbsp;. The results of HTML_OpenTableRow and HTML_CloseTableRow
    ''' are not checked. If writing a cell throws, the loop stops, no closing row tag is written and
    ''' False is returned.
    ''' </summary>
    Friend Function HTML_WriteTableRow(ByVal strRowData() As String) As Boolean
        HTML_WriteTableRow = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim n As Integer
            Dim s As String
            HTML_OpenTableRow()
            For n = LBound(strRowData) To UBound(strRowData)
                s = vbTab & vbTab & "<td valign=""top"" align=""left"" "
                s &= " width=" & reportTable.CellWidth.ToString & ">"
                tsOut.WriteLine(s)
                s = vbTab & vbTab & vbTab
                If Len(strRowData(n)) = 0 Then
                    s = s & "&nbsp;"
                Else
                    s = s & StringToXML(strRowData(n))
                End If
                tsOut.WriteLine(s)
                tsOut.WriteLine(vbTab & vbTab & "</td>")
            Next
            HTML_CloseTableRow()
            HTML_WriteTableRow = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes one cell with no row tags, so a row can be built cell by cell between
    ''' HTML_OpenTableRow and HTML_CloseTableRow. An omitted or empty value gives an &amp;nbsp;
    ''' cell.
    ''' </summary>
    Friend Function HTML_WriteTableCell(Optional ByVal cellValue As String = "") As Boolean
        HTML_WriteTableCell = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim s As String
            s = vbTab & vbTab & "<td valign=""top"" align=""left"" "
            s &= " width=" & reportTable.CellWidth.ToString & ">"
            tsOut.WriteLine(s)
            s = vbTab & vbTab & vbTab
            If Len(cellValue) = 0 Then
                s = s & "&nbsp;"
            Else
                s = s & StringToXML(cellValue)
            End If
            tsOut.WriteLine(s)
            tsOut.WriteLine(vbTab & vbTab & "</td>")
            HTML_WriteTableCell = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Adds a blank spacer paragraph, then closes the body and html elements opened by
    ''' HTML_WriteHeader; it does not close the file.
    ''' </summary>
    Friend Function HTML_WriteFooter() As Boolean
        HTML_WriteFooter = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine("")
            tsOut.WriteLine("<p>&nbsp;</p>")
            tsOut.WriteLine("")
            tsOut.WriteLine("</body>")
            tsOut.WriteLine("")
            tsOut.WriteLine("</html>")
            tsOut.WriteLine("")
            HTML_WriteFooter = True
        Catch ex As Exception
        End Try
    End Function
#End Region
#Region " CSV Output Methods "
    ''' <summary>
    ''' Chr(DBL_QUOTE) is the double-quote character. With AddQuotes the whole line becomes one
    ''' quoted field: each quote is doubled and the result is wrapped in quotes, so a"b is written
    ''' as "a""b". Without AddQuotes the line is written as given, so any commas in it separate
    ''' fields.
    ''' </summary>
    Friend Function CSV_WriteLine(ByVal strLine As String, Optional ByVal AddQuotes As Boolean = True) As Boolean
        CSV_WriteLine = False
        If tsOut Is Nothing Then Exit Function
        Try
            If AddQuotes Then
                tsOut.WriteLine(Chr(DBL_QUOTE) & Replace(strLine, Chr(DBL_QUOTE), Chr(DBL_QUOTE) & Chr(DBL_QUOTE)) & Chr(DBL_QUOTE))
            Else
                tsOut.WriteLine(strLine)
            End If
            CSV_WriteLine = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Only the title is quoted and escaped. The created-by and created-on lines are written as two
    ''' unquoted fields each, and a blank line separates the header from the data that follows.
    ''' </summary>
    Friend Function CSV_WriteHeader(ByVal docTitle As String) As Boolean
        CSV_WriteHeader = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine(Chr(DBL_QUOTE) & Replace(docTitle, Chr(DBL_QUOTE), Chr(DBL_QUOTE) & Chr(DBL_QUOTE)) & Chr(DBL_QUOTE))
            tsOut.WriteLine("Highway Agency Report")
            tsOut.WriteLine("Created by," & Environment.UserName)
            tsOut.WriteLine("Created on," & Now.ToShortDateString)
            tsOut.WriteLine("")
            CSV_WriteHeader = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' For each element, appends q1, the field with its quotes doubled, and q2; Left then drops the
    ''' comma after the last field. With AddQuotes, the fields a and b"c give "a","b""c"; without it
    ''' they give a,b"c. An empty array leaves s empty, so Left gets -1, throws, and the Catch
    ''' returns False without writing.
    ''' </summary>
    Friend Function CSV_WriteTableRow(ByVal strRowData() As String, Optional ByVal AddQuotes As Boolean = True) As Boolean
        CSV_WriteTableRow = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim n As Integer
            Dim s As String
            Dim q1, q2 As String
            s = ""
            If AddQuotes Then
                q1 = Chr(DBL_QUOTE)
                q2 = Chr(DBL_QUOTE) & ","
            Else
                q1 = ""
                q2 = ","
            End If
            ' Inside quotes a quote is doubled; without quotes q1 is empty and Replace leaves the
            ' field as it is.
            For n = LBound(strRowData) To UBound(strRowData)
                s = s & q1 & Replace(strRowData(n), q1, q1 & q1) & q2
            Next
            s = Left(s, Len(s) - 1)
            tsOut.WriteLine(s)
            CSV_WriteTableRow = True
        Catch ex As Exception
        End Try
    End Function
#End Region
#Region " TXT Output Methods "
    Friend Function TXT_WriteLine(ByVal strLine As String) As Boolean
        TXT_WriteLine = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine(strLine)
            TXT_WriteLine = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes the same lines as CSV_WriteHeader, except that the title is neither quoted nor
    ''' escaped.
    ''' </summary>
    Friend Function TXT_WriteHeader(ByVal docTitle As String) As Boolean
        TXT_WriteHeader = False
        If tsOut Is Nothing Then Exit Function
        Try
            tsOut.WriteLine(docTitle)
            tsOut.WriteLine("Highway Agency Report")
            tsOut.WriteLine("Created by," & Environment.UserName)
            tsOut.WriteLine("Created on," & Now.ToShortDateString)
            tsOut.WriteLine("")
            TXT_WriteHeader = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' A tab goes before every field, the first one included, so fields x and y are written as a
    ''' tab, x, a tab, y. Fields are written without escaping.
    ''' </summary>
    Friend Function TXT_WriteTableRow(ByVal strRowData() As String) As Boolean
        TXT_WriteTableRow = False
        If tsOut Is Nothing Then Exit Function
        Try
            Dim n As Integer
            Dim s As String
            s = ""
            For n = LBound(strRowData) To UBound(strRowData)
                s = s & vbTab & strRowData(n)
            Next
            tsOut.WriteLine(s)
            TXT_WriteTableRow = True
        Catch ex As Exception
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Markup characters and the three symbol characters become entities. Each CRLF closes the
    ''' current paragraph and opens a new one, which fits text placed inside &lt;p&gt;...&lt;/p&gt;
    ''' as HTML_WriteLine does. A lone CR or LF is left as it is, and any double quote that remains
    ''' becomes &amp;quot; at the end.
    ''' </summary>
    Public Function StringToXML(ByVal iStr As String, Optional ByVal combineQuotes As Boolean = False) As String
        Dim s, result As String
        ' "&" is replaced first; done later, it would turn the "&" of the entities added below
        ' into "&amp;". "A&B<C" becomes "A&amp;B&lt;C".
        result = Replace(iStr, "&", "&amp;")
        result = Replace(result, ">", "&gt;")
        result = Replace(result, "<", "&lt;")
        result = Replace(result, "™", "&#153;") ' &trade;
        result = Replace(result, "©", "&copy;")
        result = Replace(result, "®", "&reg;")
        result = Replace(result, vbCrLf, "</p><p>")
        If combineQuotes Then
            ' A run of three quote characters is replaced before a run of two; the other order
            ' would leave one quote over from each run of three. With combineQuotes, a""b becomes
            ' a&quot;b.
            result = Replace(result, """""""", "&quot;")
            result = Replace(result, """""", "&quot;")
            ' After the runs are collapsed, one trailing quote is dropped only when the result is
            ' longer than two characters: abc" becomes abc, while a" keeps its quote, which
            ' becomes &quot; below.
            If Len(result) > 2 Then
                s = Mid(result, Len(result))
                If s = Chr(DBL_QUOTE) Then
                    result = Mid(result, 1, Len(result) - 1)
                End If
            End If
        End If
        s = Replace(result, Chr(DBL_QUOTE), "&quot;")
        Return s
    End Function
    ''' <summary>
    ''' True while the reader or the writer is open, as kept by the open and close methods.
    ''' </summary>
    ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = tsIsOpen
        End Get
    End Property

    '==============================================================================
    ' dispose methods
    Protected Overridable Overloads Sub Dispose _
      (ByVal disposing As Boolean)
        ' Closes what is still open, so buffered output reaches the file, then drops the
        ' references.
        If Not Me.disposedValue Then
            CloseTextFile_ForRead()
            CloseTextFile_ForWrite()
            tsIn = Nothing
            tsOut = Nothing
        End If
        ' Set after the first call, so a second Dispose skips the closes.
        Me.disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    '==============================================================================
End Class
