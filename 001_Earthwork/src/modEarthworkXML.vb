' Turns an earthwork XML report into Excel workbooks: it reads the alignment and cross sections
' from the XML, writes per-alignment detail worksheets from a template, and then builds a summary
' worksheet whose formulas reference those detail sheets. Control normally runs from
' Earthwork_Process_Detail (once per detail sheet) to GetEarthworkDivisions_Express, which scans
' the finished detail sheets into a SummaryDivisions structure, and then to
' Earthwork_Process_Summary, which consumes that structure. Every function relies on module-level
' state set by the caller first: cEarthwork, appXL, xlTemplateName, the column maps, expansion
' factors and mass ordinate flags. Each function returns False after showing a message box and
' logging the error.
Option Explicit On

Imports System.Xml
Module modEarthworkXML

    Private Const MY_MOD_NAME As String = "modEarthworkXML"

    ''' <summary>
    ''' Column identifiers that are joined to row numbers to form cell addresses, as in
    ''' colDetail.cStation &amp; "12"; the detail map addresses detail sheets and the summary map
    ''' addresses the summary sheet.
    ''' </summary>
    Public colDetail As XLColumns_Detail
    Public colSummary As XLColumns_Summary

    ''' <summary>
    ''' Factors written into the expansion factor row of each sheet; the summary formulas reference
    ''' the summary factor cells by address, so the factors and the formulas have to use the same
    ''' row.
    ''' </summary>
    Public efDetail As ExpansionFactors
    Public efSummary As ExpansionFactors

    ''' <summary>
    ''' moDetail's four flags are passed to ProcessCrossSections for detail rows; moSummary's flags
    ''' decide which backfill terms go into the summary mass ordinate formula.
    ''' </summary>
    Public moDetail As MassOrdinateFactors
    Public moSummary As MassOrdinateFactors

    ''' <summary>
    ''' Parses the XML report nodes; it must be assigned before any function here is called, because
    ''' none of them test it for Nothing.
    ''' </summary>
    Public cEarthwork As clsEarthworkXML

    Public appXL As clsApp_Excel
    ''' <summary>
    ''' Path of the workbook template; Earthwork_Process_Detail copies it to a missing output file
    ''' and fails if the template itself is absent.
    ''' </summary>
    Public xlTemplateName As String

    ''' <summary>
    ''' Scratch fields shared by all functions and overwritten on each call; myName is the caller
    ''' name used for message box titles, log entries and the call stack.
    ''' </summary>
    Private myName As String
    Private strMessage As String

    ''' <summary>
    ''' Reads the single alignment node of the XML report and returns its name plus its start and
    ''' end stations through the ByRef arguments. By default the stations are plain numeric text.
    ''' When UseAlgObject is True, the alignment is looked up by name in the drawing and the
    ''' stations are formatted by cAlg.GetStationString instead. Returns False on a missing file, a
    ''' missing node or attributes, an alignment that cannot be found, or any exception.
    ''' </summary>
    Public Function GetEarthworkAlignment(ByVal xmlReportName As String, ByRef algName As String, ByRef strStartingStation As String, ByRef strEndingStation As String, Optional ByVal UseAlgObject As Boolean = False) As Boolean
        GetEarthworkAlignment = False

        myName = "GetEarthworkAlignment" 'get alignment name, starting and ending stations
        myLog.CallStackPush(myName)
        ' This check is outside the Try, so it has to pop the call stack itself; exits inside the
        ' Try rely on Finally to do that.
        If My.Computer.FileSystem.FileExists(xmlReportName) = False Then
            strMessage = "XML file does not exist :" & xmlReportName
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        'read xml 
        'define Alignment node - One alignment per xml file (for earthwork reporting)
        Dim myAlgNode As XmlNode
        Dim myAlgInfo As clsEarthworkXML.AlignmentInformation

        Dim xDoc As XmlDocument
        Try
            xDoc = New XmlDocument()
            xDoc.Load(xmlReportName)
            If xDoc Is Nothing Then
                strMessage = "Cannot open file: " & xmlReportName
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            'get alignment
            myAlgNode = cEarthwork.GetNode_Alignment(xDoc)
            If myAlgNode Is Nothing Then
                strMessage = "Cannot get Alignment XML Node"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            ' The name is initialised before it is passed ByRef, so a failed read does not leave
            ' it unassigned.
            myAlgInfo.algName = ""
            If cEarthwork.AlignmentAttributes(myAlgNode, myAlgInfo.algName, myAlgInfo.dStartingStation, myAlgInfo.dEndingStation) = False Then
                strMessage = "Cannot get Alignment XML Attributes"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If
            algName = myAlgInfo.algName
            ' Without an alignment object, a station of 1234.5 is returned simply as "1234.5".
            strStartingStation = myAlgInfo.dStartingStation.ToString
            strEndingStation = myAlgInfo.dEndingStation.ToString
            If UseAlgObject = True Then
                myAlg = cAlg.GetAlignmentByName(myAlgInfo.algName, aeccDoc)
                If myAlg Is Nothing Then
                    strMessage = "Cannot get Alignment object for Alignment: " & myAlgInfo.algName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                    myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                    Exit Function
                End If
                ' With an alignment object, both stations are replaced by the alignment's own
                ' station string format.
                strStartingStation = cAlg.GetStationString(myAlg, myAlgInfo.dStartingStation, True)
                strEndingStation = cAlg.GetStationString(myAlg, myAlgInfo.dEndingStation, True)
            End If
            GetEarthworkAlignment = True
        Catch ex As Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(ex.Message, MY_MOD_NAME, myName)
        Finally
            ' myAlg is shared state, so it is cleared on every path, successful or not.
            xDoc = Nothing
            myAlg = Nothing
            myLog.CallStackPop()
        End Try
    End Function

    ''' <summary>
    ''' Builds one detail worksheet. It reads the alignment and cross sections from the XML, has
    ''' cEarthwork write the cross sections within the station range to a CSV file, then copies the
    ''' detail template into the target sheet, writes the expansion factors and imports the CSV
    ''' below them. The station range is the XML range unless UseAlgObject is True and non-empty
    ''' station strings are given. Excel is started if needed and stopped before returning.
    ''' </summary>
    Public Function Earthwork_Process_Detail(ByVal xmlReportName As String, ByVal xlFileName As String, ByVal xlSheetName As String, Optional ByVal strStartingStation As String = "", Optional ByVal strEndingStation As String = "", Optional ByVal UseAlgObject As Boolean = False) As Boolean
        Earthwork_Process_Detail = False

        myName = "Earthwork_Process_Detail" 'create worksheet and save data from the app to the worksheet
        myLog.CallStackPush(myName)
        If My.Computer.FileSystem.FileExists(xmlReportName) = False Then
            strMessage = "XML file does not exist :" & xmlReportName
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf My.Computer.FileSystem.FileExists(xlTemplateName) = False Then
            strMessage = "Excel template file does not exist :" & xlTemplateName
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        ElseIf My.Computer.FileSystem.FileExists(xlFileName) = False Then
            ' The copy happens only when the output file is missing, so an existing workbook keeps
            ' its other sheets.
            My.Computer.FileSystem.CopyFile(xlTemplateName, xlFileName, True)
        End If
        If appXL Is Nothing Then
            strMessage = "Microsoft Excel object has not been initialized"
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        Dim myCrossSectionsNode As XmlNode 'Dont need to define Crosssection nodes

        Dim myAlgNode As XmlNode
        Dim myAlgInfo As clsEarthworkXML.AlignmentInformation

        Dim myCrossSec As clsEarthworkXML.XSectionsData

        Dim strRptFile As String
        Dim strTempFolder As String

        Dim dStartingStation As Double
        Dim dEndingStation As Double

        Dim xDoc As XmlDocument
        Try
            ' The CSV path is fixed in the user's TEMP folder, so each call overwrites the file
            ' from the previous call.
            strTempFolder = Environment.GetEnvironmentVariable("TEMP")
            strRptFile = My.Computer.FileSystem.CombinePath(strTempFolder, "EarthworkDetail.csv")

            xDoc = New XmlDocument()
            xDoc.Load(xmlReportName)
            If xDoc Is Nothing Then
                strMessage = "Cannot open file: " & xmlReportName
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            'get alignment
            myAlgNode = cEarthwork.GetNode_Alignment(xDoc)
            If myAlgNode Is Nothing Then
                strMessage = "Cannot get Alignment XML Node"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            myAlgInfo.algName = ""
            If cEarthwork.AlignmentAttributes(myAlgNode, myAlgInfo.algName, myAlgInfo.dStartingStation, myAlgInfo.dEndingStation) = False Then
                strMessage = "Cannot get Alignment XML Attributes"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If
            ' The station range defaults to the XML alignment range; only the UseAlgObject branch
            ' can narrow it.
            dStartingStation = myAlgInfo.dStartingStation
            dEndingStation = myAlgInfo.dEndingStation
            If UseAlgObject = True Then
                myAlg = cAlg.GetAlignmentByName(myAlgInfo.algName, aeccDoc)
                If myAlg Is Nothing Then
                    strMessage = "Cannot get Alignment object for Alignment: " & myAlgInfo.algName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                    myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                    Exit Function
                End If

                ' A user station string overrides the XML start only if GetRawStation turns it
                ' into a positive value. For example, an empty string keeps the XML start, and a
                ' string resolving to 0 also falls back to it.
                If Len(strStartingStation) > 0 Then
                    dStartingStation = cAlg.GetRawStation(myAlg, strStartingStation, , True)
                    If dStartingStation <= 0 Then
                        dStartingStation = myAlgInfo.dStartingStation
                    End If
                End If
                If Len(strEndingStation) > 0 Then
                    dEndingStation = cAlg.GetRawStation(myAlg, strEndingStation, , True)
                    If dEndingStation <= 0 Then
                        dEndingStation = myAlgInfo.dEndingStation
                    End If
                End If
            End If

            ' The cross sections node is looked up under the alignment node; a missing node or
            ' missing attributes stops processing before any file is written.
            myCrossSectionsNode = cEarthwork.GetNode_CrossSections(myAlgNode)
            If myCrossSectionsNode Is Nothing Then
                strMessage = "Cannot get Cross Section XML Node"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            myCrossSec.xName = ""
            If cEarthwork.CrossSectionsAttributes(myCrossSectionsNode, myCrossSec.xName, myCrossSec.xStartingStation, myCrossSec.xEndingStation) = False Then
                strMessage = "Cannot get Cross Section XML Attributes"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            ' The CSV has to be written here, before Excel is opened, because ImportCSV below
            ' reads it. The moDetail flags control how marsh and EBS rows are produced.
            If cEarthwork.ProcessCrossSections(myCrossSectionsNode, dStartingStation, dEndingStation, strRptFile, UseAlgObject, moDetail.UseMarsh, moDetail.UseEBS, moDetail.BackfillMarsh, moDetail.BackfillEBS) = False Then
                strMessage = "Error processing XML Cross Sections"
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                Exit Function
            End If

            With appXL
                ' Excel is started only if IsRunning reports that it is not already running.
                If .IsRunning(False, True) = False Then
                    If .AppStart = False Then
                        strMessage = "Cannot start Microsoft Excel"
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                        myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                        Exit Function
                    End If
                End If
                ' The book is written and saved, so it is opened for writing.
                If .OpenFile(xlFileName, False) = False Then
                    strMessage = "Cannot open Microsoft Excel spreadsheet file: " & xlFileName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                    myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                    .AppStop()
                    Exit Function
                End If
                ' A missing sheet is inserted first, and the detail template is then copied into
                ' the named sheet whether or not the sheet already existed.
                If .WorksheetExists(xlSheetName) = False Then
                    .WorksheetInsert(xlSheetName, TEMPLATE_DETAIL)
                End If
                .WorksheetCopy(TEMPLATE_DETAIL, xlSheetName)
                ' The first call names the sheet; the later calls pass only the address. Every
                ' factor is written to EXPANSION_FACTOR_ROW_DETAIL in its own column.
                .UpdateCell(xlSheetName, colDetail.cExpandedCut & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efCut.ToString)
                .UpdateCell(colDetail.cExpandedFill & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efExpandedFill.ToString)
                .UpdateCell(colDetail.cExpandedMarshBackFill & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efExpandedMarshBackfill.ToString)
                .UpdateCell(colDetail.cExpandedRock & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efExpandedRock.ToString)
                .UpdateCell(colDetail.cExpandedEBSBackfill & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efExpandedEBSBackfill.ToString)
                .UpdateCell(colDetail.cReducedMarshInFill & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efReducedMarshInFill.ToString)
                .UpdateCell(colDetail.cReducedEBSInFill & EXPANSION_FACTOR_ROW_DETAIL.ToString, efDetail.efReducedEBSInFill.ToString)
                ' The cross section rows start at DATA_ROW_START_DETAIL;
                ' GetEarthworkDivisions_Express later reads from that same row.
                .ImportCSV(strRptFile, xlSheetName, DATA_ROW_START_DETAIL, True)
                .CloseFile()
                .AppStop()
            End With
            Earthwork_Process_Detail = True
        Catch ex As Exception
            ' On an exception, the workbook is closed and Excel is stopped before the error is
            ' reported.
            With appXL
                .CloseFile()
                .AppStop()
            End With
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(ex.Message, MY_MOD_NAME, myName)
        Finally
            xDoc = Nothing
            myAlg = Nothing
            myLog.CallStackPop()
        End Try
    End Function

    ''' <summary>
    ''' Opens the workbook and builds ewkDivisions from every worksheet that is not one of the two
    ''' templates or the summary sheet. For each detail sheet it records the sheet name, first and
    ''' last data rows, and first and last station values. With AllToOne, all detail sheets become
    ''' rows of one division; otherwise each sheet is its own single-row division. The summary sheet
    ''' name is always SHEET_SUMMARY.
    ''' </summary>
    Public Function GetEarthworkDivisions_Express(ByVal xlFileName As String, ByRef ewkDivisions As SummaryDivisions, ByVal AllToOne As Boolean) As Boolean
        GetEarthworkDivisions_Express = False
        myName = "GetEarthworkDivisions_Express" 'extract division from each detail worksheet name, xl row # earthwork data starts, xl row # earthwork data ends 
        myLog.CallStackPush(myName)
        Try
            Dim arrWorksheets(0 To 0) As String
            Dim lastWorksheet As Integer
            With appXL
                If .IsRunning(False, True) = False Then
                    If .AppStart = False Then
                        strMessage = "Cannot start Microsoft Excel"
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                        myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                        Exit Function
                    End If
                End If
                If .OpenFile(xlFileName, True) = False Then
                    strMessage = "Cannot open Microsoft Excel spreadsheet file: " & xlFileName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                    myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                    .AppStop()
                    Exit Function
                End If
                ' GetWorksheetNames fills arrWorksheets and returns a value that is treated as the
                ' worksheet count; less than 1 means the workbook is empty.
                lastWorksheet = .GetWorksheetNames(arrWorksheets)
            End With
            If lastWorksheet < 1 Then
                strMessage = "No Worksheets in Microsoft Excel spreadsheet file: " & xlFileName
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                appXL.CloseFile(False)
                appXL.AppStop()
                Exit Function
            End If
            Dim lb As Integer
            Dim ub As Integer
            Dim x As Integer
            lb = LBound(arrWorksheets)
            ub = UBound(arrWorksheets)

            ' The array is sized for every worksheet, because the number of detail sheets is known
            ' only after filtering; worksheetCount is the last used index and starts at -1.
            Dim arrEarthworkWorksheets(0 To ub) As String
            Dim worksheetCount As Integer
            worksheetCount = -1
            For x = lb To ub
                ' The names are compared in lower case, so "summary" and "Summary" are both
                ' skipped. For example, sheets Template_Detail, A, Summary and B leave A and B at
                ' indexes 0 and 1.
                Select Case LCase(arrWorksheets(x))
                    Case LCase(TEMPLATE_DETAIL)
                    Case LCase(TEMPLATE_SUMMARY)
                    Case LCase(SHEET_SUMMARY)
                    Case Else
                        worksheetCount += 1
                        arrEarthworkWorksheets(worksheetCount) = arrWorksheets(x)
                End Select
            Next x
            If worksheetCount < 0 Then
                strMessage = "No Earthwork Detail Worksheets found in Microsoft Excel spreadsheet file: " & xlFileName
                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                appXL.CloseFile(False)
                appXL.AppStop()
                Exit Function
            End If
            ' The array is trimmed to the detail sheets found; worksheetCount + 1 is their number.
            ReDim Preserve arrEarthworkWorksheets(0 To worksheetCount)

            Dim xSheet As Integer
            Dim xSheet_Lb As Integer
            Dim xSheet_Ub As Integer
            Dim r As Integer
            Dim lastRow As Integer

            '************************
            If AllToOne = True Then
                ewkDivisions.Count = 1
                ewkDivisions.xlSheetName = SHEET_SUMMARY
                ReDim ewkDivisions.Division(0 To 0)
                With ewkDivisions.Division(0)
                    .Count = worksheetCount + 1
                    ReDim .Details(0 To worksheetCount)
                    xSheet_Lb = 0
                    xSheet_Ub = worksheetCount
                    For xSheet = xSheet_Lb To xSheet_Ub

                        With .Details(xSheet)
                            .AllStations = True
                            .xlSheetName = arrEarthworkWorksheets(xSheet)
                            .StartingRow = DATA_ROW_START_DETAIL
                            If appXL.SetWorksheet(arrEarthworkWorksheets(xSheet)) = False Then
                                strMessage = "Cannot activate worksheet: " & arrEarthworkWorksheets(xSheet) & " in file: " & xlFileName
                                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                                appXL.CloseFile(False)
                                appXL.AppStop()
                                Exit Function
                            End If
                            ' The starting station is the station cell in the first data row of
                            ' the detail sheet.
                            .StartingStation = appXL.GetCellValue(colDetail.cStation & .StartingRow.ToString)
                            ' The last data row is the row above the one FindValueInColumn returns
                            ' when searching column B for an empty value from StartingRow, with r
                            ' from LastCellsWithData as the other bound; EndingStation is read
                            ' from that row.
                            appXL.LastCellsWithData(r, lastRow)
                            lastRow = appXL.FindValueInColumn("", "B", .StartingRow, r)
                            .EndingRow = lastRow - 1
                            .EndingStation = appXL.GetCellValue(colDetail.cStation & .EndingRow.ToString)
                        End With
                    Next xSheet
                End With
            Else
                '************************

                ewkDivisions.Count = worksheetCount + 1
                ewkDivisions.xlSheetName = SHEET_SUMMARY
                ReDim ewkDivisions.Division(0 To worksheetCount)
                xSheet_Lb = 0
                xSheet_Ub = worksheetCount
                For xSheet = xSheet_Lb To xSheet_Ub
                    With ewkDivisions.Division(xSheet)
                        .Count = 1
                        ReDim .Details(0 To 0)
                        With .Details(0)
                            .AllStations = True
                            .xlSheetName = arrEarthworkWorksheets(xSheet)
                            .StartingRow = DATA_ROW_START_DETAIL
                            If appXL.SetWorksheet(arrEarthworkWorksheets(xSheet)) = False Then
                                strMessage = "Cannot activate worksheet: " & arrEarthworkWorksheets(xSheet) & " in file: " & xlFileName
                                MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                                myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                                appXL.CloseFile(False)
                                appXL.AppStop()
                                Exit Function
                            End If
                            .StartingStation = appXL.GetCellValue(colDetail.cStation & .StartingRow.ToString)
                            appXL.LastCellsWithData(r, lastRow)
                            lastRow = appXL.FindValueInColumn("", "B", .StartingRow, r)
                            .EndingRow = lastRow - 1
                            .EndingStation = appXL.GetCellValue(colDetail.cStation & .EndingRow.ToString)
                        End With
                    End With
                Next xSheet
            End If
            '************************
            With appXL
                ' The workbook is only read here, so it is closed with False before Excel is
                ' stopped.
                .CloseFile(False)
                .AppStop()
            End With
            GetEarthworkDivisions_Express = True

        Catch ex As Exception
            With appXL
                .CloseFile(False)
                .AppStop()
            End With
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(ex.Message, MY_MOD_NAME, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function

    ''' <summary>
    ''' Writes the summary sheet from ewkDivisions. It copies the summary template and writes the
    ''' factor row, then adds or removes row blocks so that there is one block per division. Next it
    ''' resizes each block to the division's detail count and records the row numbers back into
    ''' ewkDivisions. Finally it writes per-detail formulas that sum detail sheet columns, subtotal
    ''' rows per division and a grand total row. ewkDivisions is passed ByVal, so any row numbers
    ''' set here are not seen by the caller's copy of the structure.
    ''' </summary>
    Public Function Earthwork_Process_Summary(ByVal xlFileName As String, ByVal ewkDivisions As SummaryDivisions) As Boolean
        Earthwork_Process_Summary = False
        myName = "Earthwork_Process_Summary" 'get Excel file, insert/add worksheet, save data to worksheet
        myLog.CallStackPush(myName)
        If My.Computer.FileSystem.FileExists(xlFileName) = False Then
            strMessage = "Excel file not found: " & xlFileName
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        If appXL Is Nothing Then
            strMessage = "Microsoft Excel object has not been initialized"
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        If ewkDivisions.Count < 1 Then
            strMessage = "No Summary Divisions extracted from Detail sheets"
            MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(strMessage, MY_MOD_NAME, myName)
            myLog.CallStackPop()
            Exit Function
        End If
        ' An empty sheet name falls back to SHEET_SUMMARY, the same name
        ' GetEarthworkDivisions_Express sets.
        If Len(ewkDivisions.xlSheetName) = 0 Then
            ewkDivisions.xlSheetName = SHEET_SUMMARY
        End If
        Try
            With appXL
                If .IsRunning(False, True) = False Then
                    If .AppStart = False Then
                        strMessage = "Cannot start Microsoft Excel"
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                        myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                        Exit Function
                    End If
                End If
                ' The book is written and saved, so it is opened for writing.
                If .OpenFile(xlFileName, False) = False Then
                    strMessage = "Cannot open Microsoft Excel spreadsheet file: " & xlFileName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                    myLog.WriteError(strMessage, MY_MOD_NAME, myName)
                    .AppStop()
                    Exit Function
                End If
                ' A missing summary sheet is inserted first, and then the summary template is
                ' copied into it.
                If .WorksheetExists(ewkDivisions.xlSheetName) = False Then
                    .WorksheetInsert(ewkDivisions.xlSheetName, TEMPLATE_DETAIL)
                End If
                .WorksheetCopy(TEMPLATE_SUMMARY, ewkDivisions.xlSheetName)
                ' These factor cells at EXPANSION_FACTOR_ROW_SUMMARY are the cells that the
                ' per-row formulas below multiply by, so they must be written before those
                ' formulas.
                .UpdateCell(ewkDivisions.xlSheetName, colSummary.cReducedMarshInFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efReducedMarshInFill)
                .UpdateCell(colSummary.cReducedEBSInFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efReducedEBSInFill)
                .UpdateCell(colSummary.cExpandedMarshBackFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efExpandedMarshBackfill)
                .UpdateCell(colSummary.cExpandedEBSBackfill & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efExpandedEBSBackfill)
                .UpdateCell(colSummary.cExpandedRock & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efExpandedRock)
                .UpdateCell(colSummary.cExpandedFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString, efSummary.efExpandedFill)

            End With

            Dim ewkDivMax As Integer
            Dim d As Integer
            Dim r As Integer
            Dim r1 As Integer
            Dim r2 As Integer
            Dim lastRow As Integer
            ' Count was already checked to be at least 1 above, so ewkDivMax takes Count here.
            If ewkDivisions.Count < 0 Then
                ewkDivMax = UBound(ewkDivisions.Division) - LBound(ewkDivisions.Division) + 1
            Else
                ewkDivMax = ewkDivisions.Count
            End If
            ' The template layout serves two divisions as it stands. A single division deletes the
            ' rows from DIVISION_TEMPLATE_ROW_START to DIVISION_TEMPLATE_ROW_END, and each
            ' division after the second gets a copy of that block.
            Select Case ewkDivMax
                Case 1
                    '************************
                    'one summary division
                    appXL.RowsDelete(DIVISION_TEMPLATE_ROW_START, DIVISION_TEMPLATE_ROW_END)
                Case 2
                    '************************
                    'two summary Divisions
                Case Else
                    '************************
                    '3 + divisions
                    lastRow = 15
                    For d = 3 To ewkDivMax
                        r1 = lastRow
                        r2 = r1 + DIVISION_TEMPLATE_ROWS - 1
                        With appXL
                            .RowsInsert(r1, r2)
                            .RowsCopy(DIVISION_TEMPLATE_ROW_START, DIVISION_TEMPLATE_ROW_END, r1)
                            ' The title goes in the first row of the copied block and the subtotal
                            ' label in its second-to-last row (r1 + DIVISION_TEMPLATE_ROWS - 2).
                            r2 -= 1
                            .UpdateCell("A" & r1.ToString, "Division " & d.ToString)
                            .UpdateCell("A" & r2.ToString, "Division " & d.ToString & " Subtotal")
                        End With
                        lastRow += DIVISION_TEMPLATE_ROWS
                    Next d
                    '************************
            End Select

            ' Each block reserves three detail rows starting at lastRow, with the division title
            ' one row above. Blocks with fewer or more detail rows are shrunk or grown here, and
            ' lastRow is shifted so that it still points to the first detail row of the next
            ' block.
            lastRow = DATA_ROW_START_SUMMARY
            ewkDivMax = UBound(ewkDivisions.Division)
            For r = 0 To ewkDivMax
                r2 = 1
                r1 = ewkDivisions.Division(r).Count

                Select Case r1
                    ' For example, with Count 1 and lastRow L, rows L+1 to L+1 (one spare row) are
                    ' deleted. The single detail row is L, the subtotal is L+1 and EndingRow is
                    ' L+2. lastRow then moves back by the one deleted row, to L-1, before the
                    ' block height is added.
                    Case Is < 3
                        r2 = lastRow + (3 - r1) - 1 'need to move up
                        appXL.RowsDelete(lastRow, r2)
                        With ewkDivisions.Division(r)
                            .StartingRow = lastRow - 1
                            .StartingRow_Details = lastRow
                            .EndingRow_Details = .StartingRow_Details + r1 - 1
                            .EndingRow = .EndingRow_Details + 2
                        End With
                        lastRow = lastRow - ((r2 - lastRow) + 1)
                    ' For example, with Count 5 and lastRow L, two rows are inserted at L+1 and
                    ' L+2. The details fill rows L to L+4, and EndingRow becomes L+6. lastRow then
                    ' ends at L+2, so the next block is shifted by the two inserted rows.
                    Case Is > 3
                        lastRow += 1
                        d = r1 - 3
                        r2 = lastRow + d - 1
                        appXL.RowsInsert(lastRow, r2)
                        With ewkDivisions.Division(r)
                            .StartingRow = lastRow - 2
                            .StartingRow_Details = lastRow - 1
                            .EndingRow_Details = .StartingRow_Details + r1 - 1
                            .EndingRow = .EndingRow_Details + 2
                        End With
                        lastRow += d - 1
                    Case Else
                        With ewkDivisions.Division(r)
                            .StartingRow = lastRow - 1
                            .StartingRow_Details = lastRow
                            .EndingRow_Details = .StartingRow_Details + r1 - 1
                            .EndingRow = .EndingRow_Details + 2
                        End With
                End Select
                ' Moves to the first detail row of the next block; the template blocks are
                ' DIVISION_TEMPLATE_ROWS apart.
                lastRow += DIVISION_TEMPLATE_ROWS
            Next r

            Dim details As String
            Dim d2 As String
            Dim i1 As String
            Dim i2 As String
            Dim xlSheet As String
            Dim xlSheetDetails As String
            Dim strFormula As String
            ' Collects one range per division with the placeholder ZZ in place of the column
            ' letter, for use in the grand total.
            details = ""
            r1 = 0
            For r = 0 To ewkDivMax
                r2 = ewkDivisions.Division(r).Count - 1
                lastRow = ewkDivisions.Division(r).StartingRow_Details
                ' For example, detail rows 10 to 12 and 20 to 20 build "ZZ10:ZZ12,ZZ20:ZZ20,".
                details = details & "ZZ" & ewkDivisions.Division(r).StartingRow_Details.ToString & ":ZZ" & ewkDivisions.Division(r).EndingRow_Details.ToString & ","
                ' Walks the detail entries of the division. The row check stops writing once the
                ' block's detail rows are used up, even if Details holds more entries.
                For d = r1 To r2
                    If lastRow > ewkDivisions.Division(r).EndingRow_Details Then
                        Exit For
                    End If
                    d2 = lastRow.ToString
                    i1 = ewkDivisions.Division(r).Details(d).StartingRow.ToString
                    i2 = ewkDivisions.Division(r).Details(d).EndingRow.ToString
                    xlSheet = ewkDivisions.Division(r).Details(d).xlSheetName
                    ' The sheet name is quoted so that references to sheets with spaces in their
                    ' names stay valid Excel syntax.
                    xlSheetDetails = "'" & xlSheet & "'"

                    With appXL
                        .UpdateCell(colSummary.cDivision & d2, xlSheet)
                        ' The station cell holds the detail sheet's start and end station as text,
                        ' such as "100/250".
                        strFormula = ewkDivisions.Division(r).Details(d).StartingStation & "/" & ewkDivisions.Division(r).Details(d).EndingStation
                        .UpdateCell(colSummary.cStation & d2, strFormula)
                        .UpdateCell(colSummary.cLocation & d2, "")

                        ' Each SumColumn call puts the sum of a detail sheet column, over the
                        ' sheet's data rows i1 to i2, into row d2 of the given summary column.
                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolCut, i1, i2, d2, colSummary.cVolCut)
                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolEBS, i1, i2, d2, colSummary.cVolEBS)
                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolSalvaged, i1, i2, d2, colSummary.cVolSalvaged)

                        ' Material equals cut minus salvaged volume in the same row.
                        strFormula = "=(" & colSummary.cVolCut & d2 & "-" & colSummary.cVolSalvaged & d2 & ")"
                        .UpdateCell(colSummary.cVolMaterial & d2, strFormula)

                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolMarshExc, i1, i2, d2, colSummary.cVolMarshExc)
                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolRockExc, i1, i2, d2, colSummary.cVolRockExc)

                        ' Each reduced or expanded volume is the row volume multiplied by the
                        ' factor cell in the summary expansion factor row.
                        strFormula = "=(" & colSummary.cVolMarshExc & d2 & "*" & colSummary.cReducedMarshInFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cReducedMarshInFill & d2, strFormula)
                        strFormula = "=(" & colSummary.cVolEBS & d2 & "*" & colSummary.cReducedEBSInFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cReducedEBSInFill & d2, strFormula)
                        strFormula = "=(" & colSummary.cVolMarshExc & d2 & "*" & colSummary.cExpandedMarshBackFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cExpandedMarshBackFill & d2, strFormula)
                        strFormula = "=(" & colSummary.cVolEBS & d2 & "*" & colSummary.cExpandedEBSBackfill & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cExpandedEBSBackfill & d2, strFormula)
                        strFormula = "=(" & colSummary.cVolRockExc & d2 & "*" & colSummary.cExpandedRock & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cExpandedRock & d2, strFormula)

                        .SumColumn(xlSheetDetails & "!" & colDetail.cVolFill, i1, i2, d2, colSummary.cUnexpandedFill)
                        ' Expanded fill is unexpanded fill minus expanded rock, times the fill
                        ' factor. For example, fill 100 with rock 20 and factor 1.2 gives 96.
                        strFormula = "=((" & colSummary.cUnexpandedFill & d2 & "-" & colSummary.cExpandedRock & d2 & ")*" & colSummary.cExpandedFill & EXPANSION_FACTOR_ROW_SUMMARY.ToString & ")"
                        .UpdateCell(colSummary.cExpandedFill & d2, strFormula)

                        ' The formula takes the form
                        ' =(Material-(ExpandedFill[-MarshBackfill][-EBSBackfill])[-ReducedMarsh][-ReducedEBS]).
                        ' Because the backfill terms sit inside the inner parentheses, they offset
                        ' the expanded fill. For example, with UseMarsh, material 100, fill 60 and
                        ' marsh backfill 10 give 100-(60-10)=50.
                        strFormula = "=(" & colSummary.cVolMaterial & d2 & "-(" & colSummary.cExpandedFill & d2
                        If moSummary.UseMarsh Then
                            strFormula &= "-" & colSummary.cExpandedMarshBackFill & d2
                        End If
                        If moSummary.UseEBS Then
                            strFormula &= "-" & colSummary.cExpandedEBSBackfill & d2
                        End If
                        strFormula &= ")"
                        If moSummary.BackfillMarsh Then
                            strFormula &= "-" & colSummary.cReducedMarshInFill & d2
                        End If
                        If moSummary.BackfillEBS Then
                            strFormula &= "-" & colSummary.cReducedEBSInFill & d2
                        End If
                        strFormula &= ")"
                        .UpdateCell(colSummary.cMassOrd & d2, strFormula)

                        ' A positive mass ordinate is shown as waste and a negative one as borrow;
                        ' the other cell shows 0.
                        strFormula = "=IF(" & colSummary.cMassOrd & d2 & ">0," & colSummary.cMassOrd & d2 & ",0)"
                        .UpdateCell(colSummary.cWaste & d2, strFormula)
                        strFormula = "=IF(" & colSummary.cMassOrd & d2 & "<0," & colSummary.cMassOrd & d2 & ",0)"
                        .UpdateCell(colSummary.cBorrow & d2, strFormula)

                        .UpdateCell(colSummary.cComment & d2, "")

                    End With
                    lastRow += 1
                Next d 'each detail row
                ' The subtotal row is directly below the last detail row and sums each summary
                ' column over the division's detail rows.
                lastRow = ewkDivisions.Division(r).EndingRow_Details + 1
                d2 = lastRow.ToString
                i1 = ewkDivisions.Division(r).StartingRow_Details.ToString
                i2 = ewkDivisions.Division(r).EndingRow_Details.ToString

                With appXL
                    .SumColumn(colSummary.cVolCut, i1, i2, d2)
                    .SumColumn(colSummary.cVolEBS, i1, i2, d2)
                    .SumColumn(colSummary.cVolSalvaged, i1, i2, d2)
                    .SumColumn(colSummary.cVolMaterial, i1, i2, d2)
                    .SumColumn(colSummary.cVolMarshExc, i1, i2, d2)
                    .SumColumn(colSummary.cVolRockExc, i1, i2, d2)
                    .SumColumn(colSummary.cReducedMarshInFill, i1, i2, d2)
                    .SumColumn(colSummary.cReducedEBSInFill, i1, i2, d2)
                    .SumColumn(colSummary.cExpandedMarshBackFill, i1, i2, d2)
                    .SumColumn(colSummary.cExpandedEBSBackfill, i1, i2, d2)
                    .SumColumn(colSummary.cExpandedRock, i1, i2, d2)
                    .SumColumn(colSummary.cUnexpandedFill, i1, i2, d2)
                    .SumColumn(colSummary.cExpandedFill, i1, i2, d2)
                    .SumColumn(colSummary.cMassOrd, i1, i2, d2)
                    .SumColumn(colSummary.cWaste, i1, i2, d2)
                    .SumColumn(colSummary.cBorrow, i1, i2, d2)
                End With
            Next r
            ' The grand total row is two rows below the last division's EndingRow.
            lastRow = ewkDivisions.Division(ewkDivMax).EndingRow + 2
            d2 = lastRow.ToString
            ' The trailing comma is dropped and the list is closed. For example,
            ' "=SUM(ZZ10:ZZ12,ZZ20:ZZ20)" then has ZZ replaced by each column, so the grand totals
            ' add detail rows only and never subtotal rows.
            details = "=SUM(" & details
            d = Len(details)
            details = Mid(details, 1, d - 1) & ")"

            With appXL
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolCut)
                .UpdateCell(colSummary.cVolCut & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolEBS)
                .UpdateCell(colSummary.cVolEBS & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolSalvaged)
                .UpdateCell(colSummary.cVolSalvaged & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolMaterial)
                .UpdateCell(colSummary.cVolMaterial & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolMarshExc)
                .UpdateCell(colSummary.cVolMarshExc & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cVolRockExc)
                .UpdateCell(colSummary.cVolRockExc & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cReducedMarshInFill)
                .UpdateCell(colSummary.cReducedMarshInFill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cReducedEBSInFill)
                .UpdateCell(colSummary.cReducedEBSInFill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cExpandedMarshBackFill)
                .UpdateCell(colSummary.cExpandedMarshBackFill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cExpandedEBSBackfill)
                .UpdateCell(colSummary.cExpandedEBSBackfill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cExpandedRock)
                .UpdateCell(colSummary.cExpandedRock & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cUnexpandedFill)
                .UpdateCell(colSummary.cUnexpandedFill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cExpandedFill)
                .UpdateCell(colSummary.cExpandedFill & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cMassOrd)
                .UpdateCell(colSummary.cMassOrd & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cWaste)
                .UpdateCell(colSummary.cWaste & d2, xlSheetDetails)
                xlSheetDetails = Replace(details, "ZZ", colSummary.cBorrow)
                .UpdateCell(colSummary.cBorrow & d2, xlSheetDetails)

                ' The row below the grand total gets cut plus EBS, placed in the EBS column.
                d = lastRow + 1
                xlSheetDetails = "=(" & colSummary.cVolCut & d2 & "+" & colSummary.cVolEBS & d2 & ")"
                .UpdateCell(colSummary.cVolEBS & d.ToString, xlSheetDetails)

                .CloseFile(True)
                .AppStop()
            End With
            Earthwork_Process_Summary = True
        Catch ex As Exception
            With appXL
                .CloseFile()
                .AppStop()
            End With
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, myName)
            myLog.WriteError(ex.Message, MY_MOD_NAME, myName)
        Finally
            myLog.CallStackPop()
        End Try
    End Function

End Module
