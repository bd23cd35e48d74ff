' Drives Excel through late-bound COM. It starts or attaches to an Excel instance, opens and
' closes one workbook, and edits its sheets, rows and cells, including CSV import and export.
' myApp holds the application and nearly every method goes through it; it is set by AppStart or by
' IsRunning with HiJackIfRunning. myXlBook is set only by OpenFile and is used by CloseFile,
' AppStop, ImportCSV and ExportCSV. Most cell and row methods act on whatever sheet is active, so
' SetWorksheet, or the overloads taking a sheet name, must select the sheet first. The usual order
' is AppStart, OpenFile, sheet and cell calls, then CloseFile or AppStop.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Public Class clsApp_Excel
    '   require having the .NET programmer's guide for Excel 
    '       (i.e. Office Dev start menu option)
    '   requires "Microsoft Excel 11.0 Object Library" 
    '       (i.e. Project|Add Reference... |COM|Microsoft Excel 11.0 Object Library)
    '   and the Excel object with the "New" clause -- which does not support
    '   early binding
    '      ? can not find "New" syntax for Early binding
    '      ? must rely on LateBinding for New .OBJS
    '     implications:
    '      ? objects are untyped, thus no automatic VB help
    '      ? no object menus
    '      ? no object browsing
    '      ? no baldly named constants
    Private Const APP_EXE = "excel.exe"
    ''' <summary>
    ''' Excel's own numeric constants are written out as literals because late binding exposes no
    ''' named constants. EXCEL_LASTCELL goes to SpecialCells, and the direction values go to Insert
    ''' and Delete as Shift.
    ''' </summary>
    Private Const APP_OBJECT = "Excel.Application"
    Private Const EXCEL_DELIMITED = 1
    Private Const EXCEL_SAVEASCSV = 6
    Private Const EXCEL_EXPRESSION = 2
    Private Const EXCEL_VALIDATE_WHOLENUMBER = 1
    Private Const EXCEL_VALIDATE_DECIMAL = 2
    Private Const EXCEL_VALIDATE_LIST = 3
    Private Const EXCEL_VALIDATE_TEXTLENGTH = 6
    Private Const EXCEL_OPERATOR_BETWEEN = 1
    Private Const EXCEL_OPERATOR_EQUAL = 3
    Private Const EXCEL_VALIDALERT_STOP = 1
    Private Const EXCEL_VALIDALERT_WARN = 2
    Private Const EXCEL_VALIDALERT_INFO = 3
    Private Const EXCEL_LASTCELL = 11
    Private Const EXCEL_DIRECTION_UP = -4162
    Private Const EXCEL_DIRECTION_DOWN = -4121
    Private Const EXCEL_DIRECTION_LEFT = -4159
    Private Const EXCEL_DIRECTION_RIGHT = -4161
    'enum and type used with formating symbology
    Private Enum XL_Color
        ''' <summary>
        ''' Excel color index values, stored by the constructor in the cFormat styles.
        ''' </summary>
        Aqua = 42
        Black = 1
        Blue = 5
        Brown = 53
        Gold = 44
        Gray = 16
        Green = 10
        Indigo = 55
        Lavender = 39
        Pink = 7
        Orange = 46
        Red = 3
        Yellow = 6
        noColor = -4142
    End Enum
    ''' <summary>
    ''' One cell style: bold and italic flags, font color and background color.
    ''' </summary>
    Private Structure XL_Font
        Dim fBold As Boolean
        Dim fItalic As Boolean
        Dim fColor As XL_Color
        Dim bgColor As XL_Color
    End Structure
    ''' <summary>
    ''' Five named cell styles, filled in once by the constructor.
    ''' </summary>
    Private Structure FormatSymbology
        Dim fmtPass As XL_Font
        Dim fmtFail As XL_Font
        Dim fmtWarn As XL_Font
        Dim fmtUsed As XL_Font
        Dim fmtNotUsed As XL_Font
    End Structure
    Private cFormat As FormatSymbology
    ''' <summary>
    ''' State shared across calls. appIsOpen is set by AppStart and IsRunning and read by
    ''' IsFileOpen. appFileIsOpen is set by OpenFile and cleared by CloseFile. The version fields
    ''' are filled by GetVersion.
    ''' </summary>
    Private Structure mClassData
        'Application variables
        Dim appVersion As String
        ''' <summary>
        ''' Parsed from the text before the first dot of Excel's Version string; it drives the appIs
        ''' flags.
        ''' </summary>
        Dim appVersionMajor As Integer
        Dim appVersionSubMajor As Integer
        Dim appVersionMinor As Integer
        Dim appVersionRevision As Integer
        Dim appIs2000 As Boolean
        Dim appIsXP As Boolean
        Dim appIs2003 As Boolean
        Dim appIs2007 As Boolean
        Dim appFileName As String
        Dim appFullName As String
        Dim appFileIsOpen As Boolean
        Dim appIsOpen As Boolean
    End Structure
    ''' <summary>
    ''' Holds the application and workbook flags described in mClassData for the life of this
    ''' object.
    ''' </summary>
    Private MyData As mClassData
    ''' <summary>
    ''' Set by AppStart to a new instance or by IsRunning to an instance that is already running;
    ''' AppStop and the catch blocks release it.
    ''' </summary>
    Private myApp As Object 'the excel application
    ''' <summary>
    ''' Set only by OpenFile; cleared by CloseFile and AppStop.
    ''' </summary>
    Private myXlBook As Object  'an instanciated worksheet object
    Private strMessage As String
    ''' <summary>
    ''' Each logging method sets this at entry and passes it to WriteError, so after a nested call
    ''' it holds the inner method's name.
    ''' </summary>
    Private myName As String
    Private myClassName As String = "clsApp_Excel"

    ''' <summary>
    ''' Fills the five cFormat styles. Pass, used and not-used styles are bold with no background;
    ''' fail and warn styles are bold italic black on red or yellow.
    ''' </summary>
    Public Sub New()
        cFormat.fmtPass.fBold = True
        cFormat.fmtPass.fItalic = False
        cFormat.fmtPass.fColor = XL_Color.Green
        cFormat.fmtPass.bgColor = XL_Color.noColor
        cFormat.fmtFail.fBold = True
        cFormat.fmtFail.fItalic = True
        cFormat.fmtFail.fColor = XL_Color.Black
        cFormat.fmtFail.bgColor = XL_Color.Red
        cFormat.fmtWarn.fBold = True
        cFormat.fmtWarn.fItalic = True
        cFormat.fmtWarn.fColor = XL_Color.Black
        cFormat.fmtWarn.bgColor = XL_Color.Yellow
        cFormat.fmtUsed.fBold = True
        cFormat.fmtUsed.fItalic = False
        cFormat.fmtUsed.fColor = XL_Color.Blue
        cFormat.fmtUsed.bgColor = XL_Color.noColor
        cFormat.fmtNotUsed.fBold = True
        cFormat.fmtNotUsed.fItalic = False
        cFormat.fmtNotUsed.fColor = XL_Color.Brown
        cFormat.fmtNotUsed.bgColor = XL_Color.noColor
    End Sub
    ''' <summary>
    ''' Gives callers the late-bound application object itself, so they can make calls this class
    ''' does not wrap.
    ''' </summary>
    Public ReadOnly Property objApplication() As Object
        Get
            objApplication = myApp
        End Get
    End Property
    Public ReadOnly Property objWorkbook() As Object
        Get
            objWorkbook = myXlBook
        End Get
    End Property
    ''' <summary>
    ''' Shuts down the attached Excel instance. The open workbook is saved and closed first, then
    ''' Excel quits. Returns True when no exception was raised, including when nothing was open.
    ''' </summary>
    Public Function AppStop() As Boolean
        myName = "AppStop"
        myLog.CallStackPush(myClassName & "." & myName)
        With myLog
            .WriteLine("")
            .WriteLine("Stopping Microsoft Excel")
            .WriteLine("")
        End With
        AppStop = False

        Try
            ' Nothing is attached, so there is nothing to quit and the method still returns True.
            If myApp Is Nothing Then
                'do nothing
            Else
                If myXlBook Is Nothing Then
                    'do nothing
                Else
                    ' The workbook is saved before closing, so changes are written without a
                    ' prompt. A book opened read-only cannot be saved, so it is only closed.
                    If Not myXlBook.ReadOnly Then myXlBook.Save()
                    ' The workbook is closed before Quit so Excel has no open book to ask about.
                    myXlBook.Close()
                    myXlBook = Nothing
                End If
                myApp.Quit()
            End If
            AppStop = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            '	release all of the object variables
            myXlBook = Nothing
            ' References are dropped even when Quit failed, so the next AppStart or IsRunning
            ' begins clean.
            myApp = Nothing
            '   Garbage Collection
            System.GC.Collect()
            ' Forcing a collection and waiting for finalizers releases the COM wrappers right
            ' away, which lets the Excel process end instead of lingering until a later
            ' collection.
            System.GC.WaitForPendingFinalizers()
            myLog.CallStackPop()
        End Try

    End Function
    ''' <summary>
    ''' Launches a separate Excel instance and records its version. Returns True only when
    ''' CreateObject gave an object; on an exception myApp is cleared and the result is False.
    ''' </summary>
    Public Function AppStart() As Boolean
        myName = "AppStart"
        myLog.CallStackPush(myClassName & "." & myName)

        AppStart = False
        MyData.appIsOpen = False
        Try
            'use createObject so that when a new Excel application is opened, if another one is open as well
            'the Excel binaries do not get confused
            myApp = CreateObject(APP_OBJECT)   '   creates a new object
            ' GetVersion needs a live myApp, so it runs only when the object was created.
            MyData.appIsOpen = Not myApp Is Nothing
            If MyData.appIsOpen Then
                GetVersion()
            End If
            With myLog
                .WriteLine("")
                .WriteLine("Starting Microsoft Excel")
                .WriteLine("" & vbTab & "Version: " & MyData.appVersion)
                .WriteLine("")
            End With
        Catch ex As System.Exception
            myApp = Nothing
        Finally
            myLog.CallStackPop()
            AppStart = MyData.appIsOpen
        End Try

    End Function
    ''' <summary>
    ''' Attaches to an Excel instance that is already running, if there is one. With StopIfRunning
    ''' it tries to quit that instance up to three times. Returns whether an instance is still
    ''' reachable. Unless HiJackIfRunning is set, myApp is released at the end, so the caller gets
    ''' only the answer.
    ''' </summary>
    Public Function IsRunning(Optional ByVal StopIfRunning As Boolean = False, Optional ByVal HiJackIfRunning As Boolean = False) As Boolean
        myName = "IsRunning"
        myLog.CallStackPush(myClassName & "." & myName)

        Dim iCounter As Integer
        IsRunning = False

        Try
            'GetObject God if an Excel binary is open, it will hijack it
            'note that GetObject does NOT allow for a new instance of the Excel application to open
            myApp = GetObject(, APP_OBJECT)
            ' When no instance is running, GetObject raises an error, which the Catch turns into a
            ' False result.
            MyData.appIsOpen = Not myApp Is Nothing
            ' An instance with no active workbook jumps past the version read and the stop loop;
            ' Finally still runs and returns True.
            If myApp.ActiveWorkbook Is Nothing Then
                '   this is almost certainly an orphaned process of the Excel binary
                GoTo exit_IsRunning
            End If
            If MyData.appIsOpen Then
                GetVersion()
            End If
            ' Each pass quits the attached instance through AppStop and then calls GetObject
            ' again. When none is left, GetObject raises an error, the Catch runs and the result
            ' is False.
            If MyData.appIsOpen And StopIfRunning Then
                iCounter = 0
                Do While MyData.appIsOpen
                    ' The limit of three attempts keeps a stubborn instance from looping forever.
                    ' An instance left with no active workbook ends the loop and still counts as
                    ' running.
                    If iCounter >= 3 Or myApp.ActiveWorkbook Is Nothing Then
                        Exit Do
                    End If
                    '   quite Excel
                    AppStop()
                    '   check again
                    myApp = GetObject(, APP_OBJECT)
                    ' GetObject may attach to another running instance, and the next pass will
                    ' stop that one as well.
                    MyData.appIsOpen = Not myApp Is Nothing
                    iCounter += 1
                Loop
            End If
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
            MyData.appIsOpen = False
            myApp = Nothing
        Finally
            myLog.CallStackPop()
            ' The result is taken from appIsOpen in Finally, so the early jump and the exception
            ' path return through the same rule.
            IsRunning = MyData.appIsOpen
            ' Without hijacking, the reference is dropped so this class does not hold an instance
            ' it did not start.
            If Not HiJackIfRunning Then
                myApp = Nothing
            End If
        End Try

' Target of the orphaned-instance jump above; Finally has already popped the call stack and set
' the result.
exit_IsRunning:

    End Function
    Public ReadOnly Property Is2007() As Boolean
        Get
            Is2007 = MyData.appIs2007
        End Get
    End Property
    ''' <summary>
    ''' Reads the version string from myApp and splits it on dots. The major part sets one of four
    ''' flags: 9, 10, 11 or 12. For "12.0" the major is 12, the minor is 0 and appIs2007 is True.
    ''' Any other major leaves every flag False.
    ''' </summary>
    Private Sub GetVersion()
        myName = "GetVersion"
        myLog.CallStackPush(myClassName & "." & myName)
        'initialization
        MyData.appVersion = ""
        MyData.appIs2000 = False
        MyData.appIs2003 = False
        MyData.appIs2007 = False
        MyData.appIsXP = False
        MyData.appVersionMajor = 0
        MyData.appVersionMinor = 0
        MyData.appVersionRevision = 0
        MyData.appVersionSubMajor = 0
        Dim arrVersion() As String
        Try
            ' All fields are reset above first, so a failure here leaves zeros and False rather
            ' than values from an earlier instance.
            MyData.appVersion = myApp.Version
            arrVersion = Split(MyData.appVersion, ".")
            ' Trim's text is converted implicitly to Integer. A string with no dot makes
            ' arrVersion(1) raise an error, which is logged, while the major value is already
            ' stored.
            MyData.appVersionMajor = Trim(arrVersion(0))
            MyData.appVersionMinor = Trim(arrVersion(1))

            Select Case MyData.appVersionMajor
                Case 9
                    MyData.appIs2000 = True
                Case 10
                    MyData.appIsXP = True
                Case 11
                    MyData.appIs2003 = True
                Case 12
                    MyData.appIs2007 = True
            End Select

            myLog.WriteLine("Excel Version: " & MyData.appVersion)
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether Excel has an active workbook. Its name and full path are recorded as a side
    ''' effect. This looks at ActiveWorkbook, not at myXlBook, so it also sees books that OpenFile
    ''' did not open.
    ''' </summary>
    Public Function IsFileOpen() As Boolean
        IsFileOpen = False
        myName = "IsFileOpen"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            ' When this class holds no instance, it attaches to one that is running and keeps it,
            ' so that instance's active workbook can be read.
            If MyData.appIsOpen = False Then
                ' The running instance is kept, so its active workbook can be read below.
                If IsRunning(False, True) = False Then
                    GoTo exit_IsFileOpen
                End If
            End If
            ' With no active workbook this call raises an error; the empty Catch turns it into a
            ' False result without logging.
            MyData.appFileName = myApp.ActiveWorkbook.Name
            MyData.appFullName = myApp.ActiveWorkbook.FullName
            IsFileOpen = Len(MyData.appFileName) > 0
        Catch ex As System.Exception
        Finally
            myLog.CallStackPop()
        End Try
exit_IsFileOpen:
    End Function
    ''' <summary>
    ''' Opens FileName as the working workbook, read-only by default, and stores it in myXlBook.
    ''' Needs myApp from AppStart or IsRunning; with no application the call fails, is logged and
    ''' returns False.
    ''' </summary>
    Public Function OpenFile(ByVal FileName As String, Optional ByVal AsReadOnly As Boolean = True) As Boolean
        myName = "OpenFile"
        myLog.CallStackPush(myClassName & "." & myName)
        OpenFile = False
        With myLog
            .WriteLine("Opening Excel File")
            .WriteLine("" & vbTab & "File Name: " & FileName)
            .WriteLine("" & vbTab & "as read-only = " & AsReadOnly)
        End With

        Try
            ' The skipped second argument is UpdateLinks; the third is ReadOnly.
            myXlBook = myApp.Workbooks.Open(FileName, , AsReadOnly)
            MyData.appFileIsOpen = Not myXlBook Is Nothing
            If MyData.appFileIsOpen Then
                MyData.appFullName = FileName
            End If
            OpenFile = MyData.appFileIsOpen
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
            MyData.appFileIsOpen = False
            myXlBook = Nothing
        Finally
            myLog.CallStackPop()
        End Try

    End Function
    ''' <summary>
    ''' Closes the working workbook, saving unless SaveFile is False. Finally clears myXlBook and
    ''' appFileIsOpen even when Close fails, so the class never keeps a reference to a book that may
    ''' be half closed.
    ''' </summary>
    Public Sub CloseFile(Optional ByVal SaveFile As Boolean = True)
        myName = "CloseFile"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            ' Calling this with no workbook open does nothing; Exit Sub still passes through
            ' Finally.
            If myXlBook Is Nothing Then
                Exit Sub
            End If
            If SaveFile Then
                ' A book opened read-only cannot be saved, so it is only closed.
                If Not myXlBook.ReadOnly Then myXlBook.Save()
                myXlBook.Close()
            Else
                ' SaveChanges:=False discards edits without Excel showing a save prompt.
                myXlBook.Close(SaveChanges:=False)
            End If
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            myXlBook = Nothing
            MyData.appFileIsOpen = False
        End Try
    End Sub
    ''' <summary>
    ''' Tests whether Excel can open FileName by opening it read-only and closing it at once. Any
    ''' failure gives False without logging. myXlBook and the class state are left alone.
    ''' </summary>
    Public Function IsValidWorkbook(ByVal FileName As String) As Boolean
        myName = "IsValidWorkbook"
        myLog.CallStackPush(myClassName & "." & myName)
        IsValidWorkbook = False
        Dim pXLBook As Object
        Try
            pXLBook = myApp.Workbooks.Open(FileName, , True)
            pXLBook.Close()
            '   get rid of the office property window
            pXLBook = Nothing
            IsValidWorkbook = True
        Catch ex As System.Exception
        Finally
            myLog.CallStackPop()
        End Try

    End Function
    ''' <summary>
    ''' Loads a comma-delimited file into the named sheet at column A of startRow through a
    ''' temporary text query table. The inputs are checked first; each failed check is logged and
    ''' returns False before any Excel call. With AutoFitCells, columns A through IV are resized
    ''' afterwards.
    ''' </summary>
    Public Function ImportCSV(ByVal csvFile As String, ByVal csvTabName As String, ByVal startRow As Long, Optional ByVal AutoFitCells As Boolean = True) As Boolean
        myName = "ImportCSV"
        myLog.CallStackPush(myClassName & "." & myName)
        ImportCSV = False
        ' These early exits come before the Try, so each pops the call stack itself to keep pushes
        ' and pops balanced.
        If myXlBook Is Nothing Then
            strMessage = "No Excel Workbook Object"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Len(csvTabName) = 0 Then
            strMessage = "No csvTabName"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Len(csvFile) = 0 Then
            strMessage = "No csvFileName"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf startRow <= 0 Then
            strMessage = "Start Row <=0"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Not My.Computer.FileSystem.FileExists(csvFile) Then
            strMessage = "csv FileName does not exist: " & csvFile
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        '

        Dim pWB, pWS As Object

        Try
            ' An unknown sheet name raises an error here, which is caught and logged.
            pWS = myXlBook.Worksheets.Item(csvTabName)
            If pWS Is Nothing Then GoTo exit_Function
            ' The destination is built through myApp.Range, which resolves on the active sheet.
            ' Selecting pWS first makes the Range belong to the sheet that gets the query table.
            pWS.Select()
            '   open the csv file -- might need to run Proc_ResetDBFile()
            pWB = pWS.QueryTables.Add(Connection:="TEXT;" & csvFile, Destination:=myApp.Range("A" & CStr(startRow)))
            If pWB Is Nothing Then
                'No Query Table
                strMessage = "No Query Table" & vbCrLf & vbTab & _
                            "csv FileName: " & csvFile & vbCrLf & vbTab & _
                            "csv TabName: " & csvTabName
                myLog.WriteError(strMessage, myClassName, myName)
                GoTo exit_Function
            End If
            ' The "TEXT;" connection prefix makes the query read a text file. Delimited parsing
            ' with commas splits each line into columns.
            With pWB
                .TextFileParseType = EXCEL_DELIMITED
                .TextFileCommaDelimiter = True
                ' Refresh pulls the rows in. Delete then removes only the query definition, so the
                ' data stays as plain cell values with no link to the file.
                .Refresh()
                .Delete()
            End With
            If AutoFitCells Then
                ' A through IV covers 256 columns.
                pWS.Columns("A:IV").EntireColumn.AutoFit()
            End If
            ImportCSV = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            '   release all of the object variables
            pWB = Nothing
            pWS = Nothing
        End Try
exit_Function:

    End Function
    ''' <summary>
    ''' Writes the named sheet to csvFile in Excel's CSV format. Returns False, after logging, on
    ''' bad input or any Excel error.
    ''' </summary>
    Public Function ExportCSV(ByVal csvFile As String, ByVal csvTabName As String) As Boolean
        ExportCSV = False
        myName = "ExportCSV"
        myLog.CallStackPush(myClassName & "." & myName)
        If myXlBook Is Nothing Then
            strMessage = "No Excel Workbook Object"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Len(csvTabName) = 0 Then
            strMessage = "No csvTabName"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Len(csvFile) = 0 Then
            strMessage = "No csvFileName"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        Dim pWS As Object
        Try
            pWS = myXlBook.Worksheets.Item(csvTabName)
            ' CSV SaveAs writes only the active sheet, so the requested sheet must be selected
            ' first.
            pWS.Select()
            ' After SaveAs the open workbook refers to csvFile, so a later Save from CloseFile or
            ' AppStop writes to that file.
            myXlBook.SaveAs(csvFile, EXCEL_SAVEASCSV)
            ExportCSV = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            pWS = Nothing
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Turns a column name into its 1-based number, treating letters as base-26 digits with A=1
    ''' through Z=26. Lower case is accepted. Empty input returns 0, and -1 is returned only if an
    ''' exception is raised.
    ''' </summary>
    Public Function ConvertColumnLetterToNumber(ByVal LtrIn As String) As Long
        myName = "ConvertColumnLetterToNumber"
        myLog.CallStackPush(myClassName & "." & myName)
        ConvertColumnLetterToNumber = -1
        Dim iChar As String
        Dim arrLetterNum(0) As Integer
        Dim iRange, jRange, UB, LB As Integer
        Dim ResultString As String = ""
        Dim Result As Integer = 0
        Try
            LtrIn = UCase(LtrIn)
            ' arrLetterNum(0) is never filled. Slots 1 to n hold the letter values from left to
            ' right, so UBound equals the number of letters.
            For iRange = 1 To Len(LtrIn)
                iChar = ""            'initialization
                ResultString = Mid$(LtrIn, iRange, 1)
                ReDim Preserve arrLetterNum(0 To iRange)
                ' Asc minus 64 maps "A" to 1 and "Z" to 26.
                arrLetterNum(iRange) = Asc(ResultString) - 64
            Next
            UB = UBound(arrLetterNum)
            LB = UB - 1
            ' LB starts at the highest power. For "AB", 1*26^1 + 2*26^0 = 28; for "AAA", 676 + 26
            ' + 1 = 703.
            For iRange = 1 To UB
                Result = Result + arrLetterNum(iRange) * 26 ^ LB  'account for leading
                '                                                     0's
                LB = LB - 1
            Next

            ConvertColumnLetterToNumber = Result
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Turns a column number into its letters, the reverse of ConvertColumnLetterToNumber. With
    ''' StartAt0, the input is taken as 0-based, so 0 gives "A". Numbers that are zero or below
    ''' after that give an empty string.
    ''' </summary>
    Public Function ConvertColumnNumberToLetter(ByVal ColumnNumber As Long, Optional ByVal StartAt0 As Boolean = False) As String
        myName = "ConvertColumnNumberToLetter"
        myLog.CallStackPush(myClassName & "." & myName)
        ConvertColumnNumberToLetter = ""
        Dim Extra As String
        Dim iChar As Integer
        Dim iSub As Integer
        Dim iExtra As Integer
        Try
            If StartAt0 Then ColumnNumber = ColumnNumber + 1
            ' Exit Function inside Try still runs Finally, so the pushed call-stack entry is
            ' popped.
            If ColumnNumber <= 0 Then Exit Function

            ' For 28, iSub = 1 and iExtra = 2, giving "A" & "B" = "AB". Multiples of 26 have no
            ' zero letter and are handled below: 26 gives "Z" and 52 gives "AZ". The leading
            ' letters name column iSub in turn, so 703 gives "AA" & "A" = "AAA".
            iSub = ColumnNumber \ 26
            iExtra = ColumnNumber Mod 26
            iChar = ColumnNumber Mod 26
            If iSub = 0 Then
                Extra = ""
            ElseIf iSub = 1 And iExtra = 0 Then
                Extra = ""
                ConvertColumnNumberToLetter = "Z"
                Exit Function
            ElseIf iSub > 1 And iExtra = 0 Then
                Extra = ConvertColumnNumberToLetter(iSub - 1)
                ConvertColumnNumberToLetter = Extra & "Z"
                Exit Function
            Else
                Extra = ConvertColumnNumberToLetter(iSub)
            End If
            ' Chr(64 + iChar) turns a remainder of 1 to 25 into "A" through "Y"; a remainder of 0
            ' is handled above as "Z".
            ConvertColumnNumberToLetter = Extra & Chr(64 + iChar)
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Reports the row and column of the active sheet's last used cell, the bottom-right corner of
    ''' the range Excel tracks as used. For data in A1:D20 that gives 20 and 4. On an error the
    ''' ByRef arguments keep whatever the caller passed in.
    ''' </summary>
    Public Sub LastCellsWithData(ByRef lastRow As Integer, ByRef lastCol As Integer)
        myName = "LastCellsWithData"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            Dim iRange As Object
            iRange = myApp.ActiveSheet.Cells.SpecialCells(EXCEL_LASTCELL)
            lastRow = iRange.Row
            lastCol = iRange.Column
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Sub
    ''' <summary>
    ''' Same as the overload above, but for a sheet object passed in, which does not need to be
    ''' active.
    ''' </summary>
    Public Sub LastCellsWithData(ByVal iSheet As Object, ByRef lastRow As Integer, ByRef lastCol As Integer)
        myName = "LastCellsWithData"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            Dim iRange As Object
            iRange = iSheet.Cells.SpecialCells(EXCEL_LASTCELL)
            lastRow = iRange.Row
            lastCol = iRange.Column
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Sub
    ''' <summary>
    ''' Converts the row numbers to text and delegates to the string overload.
    ''' </summary>
    Public Function SumColumn(ByVal strCol As String, ByVal StartRow As Integer, ByVal EndRow As Integer, ByVal SumRow As Integer) As Boolean
        SumColumn = SumColumn(strCol, StartRow.ToString, EndRow.ToString, SumRow.ToString)
    End Function
    ''' <summary>
    ''' Writes a SUM formula below a column. Column "C", rows 2 to 10 and sum row 11 put
    ''' =SUM(C2:C10) into C11 on the active sheet. The result is UpdateCell's.
    ''' </summary>
    Public Function SumColumn(ByVal strCol As String, ByVal StartRow As String, ByVal EndRow As String, ByVal SumRow As String) As Boolean
        Dim strSumCell As String
        Dim Result As Boolean
        strSumCell = "=SUM(" & strCol & StartRow & ":" & strCol & EndRow & ")"
        ' The formula is passed as the cell value; text that begins with "=" is taken by Excel as
        ' a formula.
        Result = UpdateCell(strCol & SumRow, strSumCell)
        SumColumn = Result
    End Function
    'allow for setting the sum cell and the sum column different the add column
    Public Function SumColumn(ByVal strCol As String, ByVal StartRow As Integer, ByVal EndRow As Integer, ByVal SumRow As Integer, ByVal SumCol As String) As Boolean
        ' Converts the row numbers to text and delegates to the string overload.
        SumColumn = SumColumn(strCol, StartRow.ToString, EndRow.ToString, SumRow.ToString, SumCol)
    End Function
    ''' <summary>
    ''' Like the four-argument version, but the total goes in column SumCol: with SumCol "D" the
    ''' formula lands in D11 while still adding column C.
    ''' </summary>
    Public Function SumColumn(ByVal strCol As String, ByVal StartRow As String, ByVal EndRow As String, ByVal SumRow As String, ByVal SumCol As String) As Boolean
        Dim strSumCell As String
        Dim Result As Boolean
        strSumCell = "=SUM(" & strCol & StartRow & ":" & strCol & EndRow & ")"
        Result = UpdateCell(SumCol & SumRow, strSumCell)
        SumColumn = Result
    End Function
    ''' <summary>
    ''' Scans one column of the active sheet from StartRow down. With MatchCase the comparison is
    ''' exact; otherwise both sides are upper-cased. Returns the first matching row, or -1 when
    ''' nothing matches or the input is invalid.
    ''' </summary>
    Public Function FindValueInColumn(ByVal strValue As String, ByVal strCol As String, Optional ByVal StartRow As Integer = 1, Optional ByVal EndRow As Integer = -1, Optional ByVal MatchCase As Boolean = False) As Integer
        '   return the firt instance of strValue in column strCol -- returns the integer row number.  Return -1 if not found
        myName = "FindValueInColumn"
        ' The checks below exit before the Try, so they pop the call stack themselves.
        myLog.CallStackPush(myClassName & "." & myName)
        FindValueInColumn = -1
        If StartRow < 1 Then
            strMessage = "Start Row <= 0"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf Len(strCol) = 0 Or Len(strCol) > 2 Then
            strMessage = "Invalid Column Name: " & strCol
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        Dim iRow, jRow As Integer
        Dim CellValue As String
        Try
            ' With the default EndRow of -1, or any EndRow below StartRow, the scan ends at the
            ' last used row of the active sheet.
            If EndRow < StartRow Then
                ' lastRow lands in jRow. The column goes into iRow, which the loop then
                ' overwrites.
                LastCellsWithData(myApp.ActiveWorkbook.ActiveSheet, jRow, iRow)
            Else
                jRow = EndRow 'Last Row by Column passed into this function
            End If
            For iRow = StartRow To jRow 'Last Row by Column passed into this function
                ' The column letters and row number form an address such as "B12", which resolves
                ' on the active sheet.
                CellValue = myApp.Range(strCol & CStr(iRow)).Value
                If MatchCase Then
                    If CellValue <> strValue Then
                        Continue For
                    Else
                        FindValueInColumn = iRow
                        Exit For
                    End If
                Else
                    If UCase(CellValue) = UCase(strValue) Then
                        FindValueInColumn = iRow
                        Exit For
                    End If
                End If
            Next
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Sizes sheetArray to the active workbook's worksheet count and fills it in collection order.
    ''' For three sheets it holds indexes 0 to 2 and the result is 3. Returns -1 when there are no
    ''' worksheets or an error is raised.
    ''' </summary>
    Public Function GetWorksheetNames(ByRef sheetArray() As String) As Integer
        '   return the list of the worksheet names available in the current Excel work book
        '   dynamically sized, so the master calling routine does not need to know a priori
        '   the number of worksheets
        '   Inputs
        '       sheetArray  =   a string array.  Must be loaded by reference
        '   Outputs
        '       function = the number of worksheets
        '       stringArray = the array of worksheet names.  
        myName = "GetWorksheetNames"
        myLog.CallStackPush(myClassName & "." & myName)
        GetWorksheetNames = -1
        Dim iSheet As Integer
        Dim sht As Object
        Try
            ' Count minus one is the top index for the ReDim below.
            iSheet = myApp.ActiveWorkbook.Worksheets.Count - 1
            If (iSheet < 0) Then Exit Function
            ReDim sheetArray(iSheet)
            ' Reset to -1 so the first increment in the loop writes index 0.
            iSheet = -1
            For Each sht In myApp.ActiveWorkbook.Worksheets
                iSheet += 1
                sheetArray(iSheet) = sht.Name
            Next
            GetWorksheetNames = iSheet + 1
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            sht = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Makes the named worksheet active, which sets where the other Range-based calls act. Returns
    ''' False, after logging, when the sheet cannot be selected.
    ''' </summary>
    Public Function SetWorksheet(ByVal iSheet As String) As Boolean
        myName = "SetWorksheet"
        myLog.CallStackPush(myClassName & "." & myName)
        SetWorksheet = False
        Try
            myApp.Worksheets(iSheet).Select()
            SetWorksheet = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Selects a cell or range on the active sheet by its address, such as "B3" or "A1:C4".
    ''' </summary>
    Public Function SetCell(ByVal strCell As String) As Boolean
        myName = "SetCell"
        myLog.CallStackPush(myClassName & "." & myName)
        SetCell = False
        Try
            myApp.Range(strCell).Select()
            SetCell = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Activates the sheet first, because the single-argument SetCell resolves the address on the
    ''' active sheet.
    ''' </summary>
    Public Function SetCell(ByVal iSheet As String, ByVal strCell As String) As Boolean
        myName = "SetCell"
        myLog.CallStackPush(myClassName & "." & myName)
        SetCell = False
        Try
            If Not SetWorksheet(iSheet) Then Exit Function
            SetCell = SetCell(strCell)
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Returns the cell's value from the active sheet, converted to String. Returns an empty
    ''' string, after logging, when the address is invalid.
    ''' </summary>
    Public Function GetCellValue(ByVal strCell As String) As String
        myName = "GetCellValue"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            GetCellValue = myApp.Range(strCell).Value
        Catch ex As System.Exception
            GetCellValue = ""
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Activates the sheet first, then reads through the single-argument overload. A sheet that
    ''' cannot be selected gives an empty string.
    ''' </summary>
    Public Function GetCellValue(ByVal iSheet As String, ByVal strCell As String) As String
        myName = "GetCellValue"
        myLog.CallStackPush(myClassName & "." & myName)
        Try
            If Not SetWorksheet(iSheet) Then
                GetCellValue = ""
                Exit Function
            End If
            GetCellValue = GetCellValue(strCell)
        Catch ex As System.Exception
            GetCellValue = ""
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Writes text into a cell on the active sheet. Text beginning with "=" becomes a formula,
    ''' which SumColumn relies on. Returns False on failure.
    ''' </summary>
    Public Function UpdateCell(ByVal strCell As String, ByVal strValue As String) As Boolean
        myName = "UpdateCell"
        myLog.CallStackPush(myClassName & "." & myName)
        UpdateCell = False
        Try
            myApp.Range(strCell).Value = strValue
            UpdateCell = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Activates the sheet first, then writes through the single-argument overload.
    ''' </summary>
    Public Function UpdateCell(ByVal iSheet As String, ByVal strCell As String, ByVal strValue As String) As Boolean
        myName = "UpdateCell"
        myLog.CallStackPush(myClassName & "." & myName)
        UpdateCell = False
        Try
            If Not SetWorksheet(iSheet) Then Exit Function
            UpdateCell = UpdateCell(strCell, strValue)
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Selects rows iStartRow to iEndRow and inserts that many blank rows there. Existing rows move
    ''' down: 5 and 7 insert three rows at rows 5 to 7.
    ''' </summary>
    Public Function RowsInsert(ByVal iStartRow As Integer, ByVal iEndRow As Integer) As Boolean
        myName = "RowsInsert"
        myLog.CallStackPush(myClassName & "." & myName)
        RowsInsert = False
        Try
            With myApp
                .Rows(iStartRow.ToString & ":" & iEndRow.ToString).Select()
                .Selection.Insert(Shift:=EXCEL_DIRECTION_DOWN)
            End With
            RowsInsert = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Copies rows iStartRow to iEndRow through the clipboard and pastes them starting at column A
    ''' of toRow, overwriting what is there.
    ''' </summary>
    Public Function RowsCopy(ByVal iStartRow As Integer, ByVal iEndRow As Integer, ByVal toRow As Integer) As Boolean
        myName = "RowsCopy"
        myLog.CallStackPush(myClassName & "." & myName)
        RowsCopy = False
        Try
            With myApp
                .Rows(iStartRow.ToString & ":" & iEndRow.ToString).Select()
                .Selection.Copy()
                .Range("A" & toRow.ToString).Select()
                .ActiveSheet.Paste()
                ' Turning off CutCopyMode ends the copy marquee, so later pastes do not reuse this
                ' selection.
                .Application.CutCopyMode = False
            End With
            RowsCopy = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Removes rows iStartRow to iEndRow and moves the rows below up to close the gap.
    ''' </summary>
    Public Function RowsDelete(ByVal iStartRow As Integer, ByVal iEndRow As Integer) As Boolean
        myName = "RowsDelete"
        myLog.CallStackPush(myClassName & "." & myName)
        RowsDelete = False

        Try
            With myApp
                .Rows(iStartRow.ToString & ":" & iEndRow.ToString).Select()
                .Selection.Delete(Shift:=EXCEL_DIRECTION_UP)
            End With
            RowsDelete = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Adds a sheet named NewSheetName. Sheets.Add places it in front of the active sheet, so
    ''' InFrontOfSheetName is selected first to control where it goes.
    ''' </summary>
    Public Function WorksheetInsert(ByVal NewSheetName As String, Optional ByVal InFrontOfSheetName As String = "") As Boolean
        myName = "WorksheetInsert"
        myLog.CallStackPush(myClassName & "." & myName)
        WorksheetInsert = False
        Dim Result As Object

        Try
            With myApp
                ' SetWorksheet's result is ignored. If that sheet cannot be selected, the new
                ' sheet goes in front of whichever sheet is active.
                If Len(InFrontOfSheetName) > 0 Then
                    SetWorksheet(InFrontOfSheetName)
                End If
                Result = .Sheets.Add
                If Result Is Nothing Then
                    'invalid input
                    Exit Function
                End If
                Result.Select()
                ' A name Excel rejects raises an error after the sheet is already added. The
                ' method then returns False, and the new sheet stays with Excel's default name.
                Result.Name = NewSheetName
            End With
            WorksheetInsert = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            Result = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies every cell of FromSheet onto ToSheet at A1 through the clipboard. Both sheets must
    ''' exist. It ends with FromSheet active at A1.
    ''' </summary>
    Public Function WorksheetCopy(ByVal FromSheet As String, ByVal ToSheet As String) As Boolean
        myName = "WorksheetCopy"
        myLog.CallStackPush(myClassName & "." & myName)
        WorksheetCopy = False
        Try
            With myApp
                .Sheets(FromSheet).Select()
                .Cells.Select()
                .Selection.Copy()
                ' Paste targets the active sheet, so ToSheet is selected and anchored at A1 before
                ' pasting.
                .Sheets(ToSheet).Select()
                .Range("A1").Select()
                .ActiveSheet.Paste()
                .Range("A1").Select()
                .Sheets(FromSheet).Select()
                .Range("A1").Select()
            End With

            WorksheetCopy = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    ''' <summary>
    ''' Deletes the named sheet by selecting it alone and deleting the selected sheets of the active
    ''' window. Returns False, after logging, when the name is not found.
    ''' </summary>
    Public Function WorksheetDelete(ByVal SheetName As String) As Boolean
        myName = "WorksheetDelete"
        myLog.CallStackPush(myClassName & "." & myName)
        WorksheetDelete = False
        Try
            With myApp
                .Sheets(SheetName).Select()
                .ActiveWindow.SelectedSheets.Delete()
            End With
            WorksheetDelete = True
        Catch ex As System.Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function
    Public Function WorksheetExists(ByVal SheetName As String) As Boolean
        '   assume the file is open
        myName = "WorksheetExists"
        ' Tests for the sheet by trying to select it, so a sheet that exists also becomes active.
        ' A missing sheet gives False without logging.
        myLog.CallStackPush(myClassName & "." & myName)
        WorksheetExists = False
        Try
            myApp.Sheets(SheetName).Select()
            WorksheetExists = True
        Catch ex As System.Exception
        Finally
            myLog.CallStackPop()
        End Try

    End Function
End Class
