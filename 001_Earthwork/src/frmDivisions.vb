Option Strict On

Public Class frmDivisions

    ''' <summary>
    ''' Set to False on load and True just before the form ends the run from Cancel or a completed
    ''' report.
    ''' </summary>
    Dim isClosing As Boolean
    Dim AutoOpen As Boolean
    Dim myName As String
    Dim strMessage As String
    Dim NumDivisions As Integer
    Dim xlFileName As String

    ''' <summary>
    ''' Releases the topmost setting that Load applied, so the window no longer stays above other
    ''' windows once it closes.
    ''' </summary>
    Private Sub frmDivisions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.TopMost = False
    End Sub

    Private Sub frmDivisions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
        isClosing = False
    End Sub

    ''' <summary>
    ''' Fills all six worksheet list boxes with the same sheet names from mySheetArray, so each
    ''' division picks its detail sheets on its own. It also remembers the file name and whether to
    ''' open the file after the report is built.
    ''' </summary>
    Sub DisplaySheets(ByVal xlName As String, ByVal aOpen As Boolean)

        Dim intSheet As Integer
        Dim intLBound As Integer
        Dim intUBound As Integer

        ' An empty file name leaves the lists and the stored file name exactly as they were.
        If Len(xlName) = 0 Then Exit Sub

        'save for later
        AutoOpen = aOpen
        ' btnCreate_Click, FormCollect and GetEarthworkDivisions all use this name later to open
        ' the workbook and report errors.
        xlFileName = xlName

        'start with a clean listbox
        listWorksheets1.Items.Clear()
        listWorksheets2.Items.Clear()
        listWorksheets3.Items.Clear()
        listWorksheets4.Items.Clear()
        listWorksheets5.Items.Clear()
        listWorksheets6.Items.Clear()

        'load the listbox
        intLBound = LBound(mySheetArray)
        intUBound = UBound(mySheetArray)
        For intSheet = intLBound To intUBound
            ' Both comparisons are checked even when the first fails, since And does not
            ' short-circuit; with plain string comparisons that has no side effect.
            If mySheetArray(intSheet) <> SHEET_SUMMARY _
                And mySheetArray(intSheet) <> TEMPLATE_SUMMARY _
                And mySheetArray(intSheet) <> TEMPLATE_DETAIL Then
                listWorksheets1.Items.Add(mySheetArray(intSheet))
                listWorksheets2.Items.Add(mySheetArray(intSheet))
                listWorksheets3.Items.Add(mySheetArray(intSheet))
                listWorksheets4.Items.Add(mySheetArray(intSheet))
                listWorksheets5.Items.Add(mySheetArray(intSheet))
                listWorksheets6.Items.Add(mySheetArray(intSheet))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Records how many divisions the user asked for and shows that many group boxes. Zero or
    ''' negative input changes nothing, and a value above DIVISIONS_MAX is cut down to
    ''' DIVISIONS_MAX.
    ''' </summary>
    Sub DisplayDivisionNumber(ByVal iDivisions As Integer)

        If iDivisions <= 0 Then Exit Sub

        If iDivisions > DIVISIONS_MAX Then
            NumDivisions = DIVISIONS_MAX
        Else
            NumDivisions = iDivisions
        End If

        ' Every group is hidden first except the first, so a smaller count after a larger one
        ' hides the extra groups again. A count of 1 matches no case below and leaves only group 1
        ' visible.
        grpDivision1.Visible = True
        grpDivision2.Visible = False
        grpDivision3.Visible = False
        grpDivision4.Visible = False
        grpDivision5.Visible = False
        grpDivision6.Visible = False

        ' Each case turns on groups 2 through N. For example, 4 shows groups 1 to 4 and leaves 5
        ' and 6 hidden. A count that matches no case shows only group 1.
        Select Case NumDivisions
            Case 2
                grpDivision2.Visible = True

            Case 3
                grpDivision2.Visible = True
                grpDivision3.Visible = True

            Case 4
                grpDivision2.Visible = True
                grpDivision3.Visible = True
                grpDivision4.Visible = True

            Case 5
                grpDivision2.Visible = True
                grpDivision3.Visible = True
                grpDivision4.Visible = True
                grpDivision5.Visible = True

            Case 6
                grpDivision2.Visible = True
                grpDivision3.Visible = True
                grpDivision4.Visible = True
                grpDivision5.Visible = True
                grpDivision6.Visible = True

        End Select

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        isClosing = True
        EarthworkSummary_End()

    End Sub

    ''' <summary>
    ''' Goes back one step in the wizard: this form is hidden, not closed, so its selections are
    ''' kept if the user returns.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click

        'Hide this form and show the frmSummary form
        Me.Hide()
        mySummary.Show()

    End Sub

    ''' <summary>
    ''' Runs the whole report. It first gathers the division data from the workbook, then builds the
    ''' summary sheet, then optionally opens the file. If either stage fails, the status window is
    ''' hidden and this form is shown again so the user can change the selections.
    ''' </summary>
    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click

        Dim bRet As Boolean = False

        'start collecting the information
        'placed into a try block to catch errors
        Try

            ' The form is hidden while the status window is up. Every failure path below shows it
            ' again.
            Me.Hide()

            With myStatus
                .SetBar(1, 11)
                .UpdateBar("Earthwork Report", "Initializing")
                .Show()
            End With

            'define the worksheet to process
            'the user might change the selection
            'after it is no longer valid
            'so simply stop processing
            If Not FormCollect() Then
                myStatus.Hide()
                Me.Show()
                Exit Sub
            End If


            'That's it so process the data
            'Send the collected information
            '  to a function which will create the
            '  summary report worksheet
            myStatus.UpdateBar("Earthwork Report", "Creating Summary")
            ' Runs only after FormCollect has filled myEwkDivisions, since that structure is what
            ' the summary is built from.
            If Not Earthwork_Process_Summary(xlFileName, myEwkDivisions) Then
                myStatus.Hide()
                Me.Show()
                Exit Sub
            End If
            myStatus.Hide()

            'open the file
            If AutoOpen Then OpenDefaultApplication(xlFileName)

            'Close this form and end the mapping
            Me.isClosing = True
            bRet = EarthworkSummary_End()
            Exit Sub

        Catch ex As System.Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            myStatus.Hide()
            Me.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Fills myEwkDivisions from the list selections and the workbook. It returns True only when
    ''' every step succeeds; any early Exit Function returns False, because bRet is still False.
    ''' </summary>
    Private Function FormCollect() As Boolean

        Dim bRet As Boolean = False
        myName = "FormCollect"
        Dim idx As Integer
        Dim xlIdx As Integer
        Dim LBoundDivision As Integer
        Dim UBoundDivision As Integer
        Dim UBoundWorksheets As Integer
        Dim strWorksheets() As String

        ' The matching CallStackPop is in Finally, so it runs on every exit path, including each
        ' Exit Function.
        myLog.CallStackPush(myName)

        Try

            LBoundDivision = 0
            ' Divisions are zero-based; for example, 3 divisions give indices 0 to 2.
            UBoundDivision = NumDivisions - 1

            myEwkDivisions.Count = NumDivisions
            myEwkDivisions.xlSheetName = SHEET_SUMMARY
            ' ReDim without Preserve drops any Division data left from an earlier attempt.
            ReDim myEwkDivisions.Division(UBoundDivision)

            'get all of the sheets first
            For idx = LBoundDivision To UBoundDivision

                'how many detail sheets
                Select Case idx
                    Case 0
                        ' In this pass UBoundWorksheets holds a count, not an upper bound. For
                        ' example, 4 selected sheets give Count 4 and Details indexed 0 to 3.
                        UBoundWorksheets = listWorksheets1.SelectedItems.Count

                    Case 1
                        UBoundWorksheets = listWorksheets2.SelectedItems.Count

                    Case 2
                        UBoundWorksheets = listWorksheets3.SelectedItems.Count

                    Case 3
                        UBoundWorksheets = listWorksheets4.SelectedItems.Count

                    Case 4
                        UBoundWorksheets = listWorksheets5.SelectedItems.Count

                    Case 5
                        UBoundWorksheets = listWorksheets6.SelectedItems.Count

                End Select

                'all divisions need the worksheets
                If UBoundWorksheets <= 0 Then
                    ' Stops at the first division with no selection; the divisions after it are
                    ' not checked.
                    MsgBox("Division " & (idx + 1).ToString() & " has no detail sheets selected", MsgBoxStyle.Exclamation, Me.Text)
                    Exit Function
                End If

                With myEwkDivisions.Division(idx)
                    .Count = UBoundWorksheets
                    ReDim .Details(UBoundWorksheets - 1)
                End With

            Next

            'check if Excel is already running
            'appXL is declared in modEarthworkXML
            If appXL.IsRunning(False, False) Then

                'this app uses existing sessions, but only has a single
                'session open against a single workbook
                myStatus.Hide()

                ' If the user chooses OK, the running Excel is closed and stopped below before a
                ' new session starts.
                If MsgBox("This application functions best if you exit out of all sessions of " _
                                & "Microsoft Excel before continuing" & vbCrLf & vbCrLf & _
                                "Do you want to continue?", MsgBoxStyle.OkCancel, _
                                "Microsoft Excel is running") = MsgBoxResult.Cancel Then
                    Me.Show()
                    ' The form is shown here and shown again by btnCreate_Click after the False
                    ' return. Showing a form that is already visible has no further effect.
                    Exit Function
                End If

            End If

            'open Excel file and create a new worksheet
            myStatus.UpdateBar("Earthwork Report", "Initializing")

            With appXL

                'close any files open or applications that are running
                If .IsRunning(False, False) Then
                    .CloseFile(True)
                    .AppStop()
                End If

                'start application in background using any existing session
                '  if running
                If Not .IsRunning(False, True) Then
                    If Not .AppStart() Then
                        strMessage = "Cannot start Microsoft Excel"
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, Me.Text)
                        myLog.WriteError(strMessage, Me.Text, myName)
                        Exit Function
                    End If
                End If

                'get the summary reports
                myStatus.UpdateBar("Earthwork Report", "Initializing")
                ' Every later step reads this workbook, so if it cannot be opened, Excel is
                ' stopped and the function gives up.
                If Not .OpenFile(xlFileName, True) Then
                    strMessage = "Cannot open Microsoft Excel spreadsheet file: " & xlFileName
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, Me.Text)
                    myLog.WriteError(strMessage, Me.Text, myName)
                    .AppStop()
                    Exit Function
                End If

            End With

            'get the sheets for each division
            For xlIdx = LBoundDivision To UBoundDivision

                'Gather the Detail report information
                myStatus.UpdateBar("Earthwork Report", "Gathering Details for Division " & (xlIdx + 1).ToString())

                'get the worksheets for each division
                ReDim strWorksheets(0)
                Select Case xlIdx

                    Case 0
                        ' Here UBoundWorksheets is the real upper bound, count minus 1, which the
                        ' first pass made sure is at least 0.
                        UBoundWorksheets = listWorksheets1.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets1.SelectedItems(idx).ToString()
                        Next

                    Case 1
                        UBoundWorksheets = listWorksheets2.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets2.SelectedItems(idx).ToString()
                        Next

                    Case 2
                        UBoundWorksheets = listWorksheets3.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets3.SelectedItems(idx).ToString()
                        Next

                    Case 3
                        UBoundWorksheets = listWorksheets4.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets4.SelectedItems(idx).ToString()
                        Next

                    Case 4
                        UBoundWorksheets = listWorksheets5.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets5.SelectedItems(idx).ToString()
                        Next

                    Case 5
                        UBoundWorksheets = listWorksheets6.SelectedItems.Count - 1
                        ReDim strWorksheets(UBoundWorksheets)
                        For idx = 0 To UBoundWorksheets
                            strWorksheets(idx) = listWorksheets6.SelectedItems(idx).ToString()
                        Next
                End Select

                ' If any division fails, the workbook is closed, Excel is stopped, and no later
                ' divisions are read.
                If Not GetEarthworkDivisions(xlIdx, strWorksheets) Then
                    With appXL
                        .CloseFile(False)
                        .AppStop()
                    End With
                    Exit Function
                End If

            Next

            'begin the process
            'close excel as it is flagged
            'currently in use by windows
            With appXL
                ' Excel is shut down after all details are read, because the values needed later
                ' now live in myEwkDivisions.
                .CloseFile(False)
                .AppStop()
            End With

            'all looks good and we are ready to process
            bRet = True

        Catch ex As System.Exception

            'close excel as it is flagged
            'currently in use by windows
            With appXL
                .CloseFile(False)
                .AppStop()
            End With

            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            myLog.WriteError(ex.Message, Me.Text, myName)

        Finally
            myLog.CallStackPop()
        End Try

        FormCollect = bRet

    End Function

    ''' <summary>
    ''' Reads one division's detail sheets from the workbook that is already open. For each sheet it
    ''' records the name, the first and last data rows, and the station values on those rows, all in
    ''' myEwkDivisions.Division(idDivision).
    ''' </summary>
    Private Function GetEarthworkDivisions(ByVal idDivision As Integer, ByVal sheetArray As String()) As Boolean

        Dim idDetail As Integer
        Dim xlRow As Integer
        Dim xlCol As Integer
        Dim xlRow2 As Integer
        Dim UBoundDetails As Integer
        Dim bRet As Boolean = False

        ' myName is a shared field, so after this call it holds this function's name instead of
        ' the caller's.
        myName = "GetEarthworkDivisions"
        myLog.CallStackPush(myName)

        Try

            UBoundDetails = UBound(sheetArray)
            ' Resizes Details to the number of sheet names passed in, replacing the array
            ' FormCollect made, which has the same size.
            ReDim myEwkDivisions.Division(idDivision).Details(UBoundDetails)

            For idDetail = 0 To UBoundDetails
                With myEwkDivisions.Division(idDivision).Details(idDetail)

                    'initial assignments
                    .xlSheetName = sheetArray(idDetail)
                    .AllStations = True

                    '   Find first row with data
                    .StartingRow = DATA_ROW_START_DETAIL

                    'set worksheet
                    If Not appXL.SetWorksheet(sheetArray(idDetail)) Then
                        strMessage = "Cannot activate worksheet: " & sheetArray(idDetail) _
                                        & " in file: " & xlFileName
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, myName)
                        myLog.WriteError(strMessage, Me.Text, myName)
                        Exit Function
                    End If

                    'get starting station
                    .StartingStation = appXL.GetCellValue(colDetail.cStation & _
                                                        .StartingRow.ToString)

                    'Get starting and ending row
                    'this find actually finds the first empty cell
                    'so we need to subtract 1 from that to get the
                    'proper last row with data
                    appXL.LastCellsWithData(xlRow, xlCol)
                    ' Searches column B from StartingRow down to xlRow, the last used row, for the
                    ' first empty cell. For example, if data fills rows StartingRow to 40 and row
                    ' 41 is empty, the search returns 41 and EndingRow becomes 40.
                    xlRow2 = appXL.FindValueInColumn("", "B", .StartingRow, xlRow, False)
                    .EndingRow = xlRow2 - 1
                    ' The ending station is read from the same column as the starting station, but
                    ' on EndingRow.
                    .EndingStation = appXL.GetCellValue(colDetail.cStation & _
                                                        .EndingRow.ToString)

                End With
            Next

            'return
            bRet = True

        Catch ex As System.Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            myLog.WriteError(ex.Message, Me.Text, myName)
        Finally
            myLog.CallStackPop()
        End Try

        ' Returns False if a sheet could not be activated or an exception was caught, since bRet
        ' is still False in those cases.
        GetEarthworkDivisions = bRet

    End Function

End Class
