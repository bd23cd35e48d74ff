' Collects an earthwork detail spreadsheet path, expansion factors, backfill options and a
' division setting, then builds a summary report in one of two ways. Load fills the controls from
' settings saved under "EarthworkExpress\Settings", from efDetail and from moSummary.
' btnCreate_Click must get True from FormCollect first, because FormCollect validates the input,
' saves the settings and writes the flags and factors into moSummary and efSummary. Express mode
' parses divisions and writes the summary straight away, while custom mode reads the worksheet
' names and hands off to myDivision. The two mode radio buttons use UpdateExpress to switch which
' controls are visible.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
Imports autocad = Autodesk.AutoCAD.ApplicationServices.Application

Public Class frmEarthworkSummary

    '++
    'Class Name:	frmEarthworkSummary
    '--

    Private Const AS_C3D_DLL As Boolean = True

    ''' <summary>
    ''' Taken from ckAutoOpen in FormCollect and used after the report is built, either to open the
    ''' file directly or to pass to myDivision.
    ''' </summary>
    Private AutoOpen As Boolean
    Private xlFileName As String
    Private allToOne As Boolean
    Private isClosing As Boolean
    ''' <summary>
    ''' Start folder for the browse dialog; browsing changes it, but it is saved to the settings
    ''' only when FormCollect succeeds.
    ''' </summary>
    Private strFolder As String
    Private expressImport As Boolean
    ''' <summary>
    ''' Checked by FormCollect to be between 1 and DIVISIONS_MAX; only custom mode passes it on, to
    ''' myDivision.
    ''' </summary>
    Private NumDivisions As Integer
    Private strMessage As String
    ''' <summary>
    ''' Name of the running handler, passed to myLog.WriteError so logged errors show where they
    ''' came from.
    ''' </summary>
    Private myName As String

    Private Sub frmEarthworkSummary_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Undoes the TopMost set in Load.
        Me.TopMost = False
    End Sub

    Private Sub frmEarthworkSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True

        With Me
            ' If nothing is saved yet, the folder defaults to the user's profile path followed by
            ' "\My Documents".
            strFolder = GetSetting("EarthworkExpress", "Settings", "FolderName", System.Environment.GetEnvironmentVariable("USERPROFILE") & "\My Documents")
            ' SaveSetting stores Boolean.ToString, which gives "True" or "False", and CBool parses
            ' that text back here.
            allToOne = CBool(GetSetting("EarthworkExpress", "Settings", "AllToOne", "False"))
            expressImport = CBool(GetSetting("EarthworkExpress", "Settings", "ExpressImport", "True"))
            NumDivisions = CInt(GetSetting("EarthworkExpress", "Settings", "NumDivisions", "1"))

            ' The path always starts empty, so the user must browse or type it; FormCollect
            ' rejects an empty path.
            .txtReportFileName.Text = ""
            .ckAutoOpen.Checked = True

            .txtDivisions.Text = NumDivisions.ToString

            ' The factors shown come from efDetail, but FormCollect stores the edited values into
            ' efSummary, so efDetail is only read here.
            .txtCut.Text = efDetail.efCut.ToString
            .txtEBSBackfill.Text = efDetail.efExpandedEBSBackfill.ToString
            .txtFill.Text = efDetail.efExpandedFill.ToString
            .txtMarshBackfill.Text = efDetail.efExpandedMarshBackfill.ToString
            .txtReducedEBSFill.Text = efDetail.efReducedEBSInFill.ToString
            .txtReducedMarshFill.Text = efDetail.efReducedMarshInFill.ToString
            .txtRock.Text = efDetail.efExpandedRock.ToString

            .ckBackfillEBS.Checked = moSummary.BackfillEBS
            .ckBackfillMarsh.Checked = moSummary.BackfillMarsh
            .ckUseEBS.Checked = moSummary.UseEBS
            .ckUseMarsh.Checked = moSummary.UseMarsh

            ' Each radio pair is set explicitly. Setting radExpress or radCustom raises
            ' CheckedChanged, which runs UpdateExpress so the visible controls match the saved
            ' mode.
            .radAllToOne.Checked = allToOne
            .radSeparate.Checked = Not allToOne
            .radExpress.Checked = expressImport
            .radCustom.Checked = Not expressImport
        End With

    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim bRet As Boolean
        Dim bSuccess As Boolean
        Dim NumSheets As Integer

        myName = "btnCreate_Click"

        ' Starts each attempt from a freshly initialised division set, so data from an earlier
        ' click is not reused.
        myEwkDivisions = InitDivisions()

        bSuccess = False
        bRet = FormCollect()
        If (bRet = True) Then
            ' Express mode finishes the report here; custom mode only gathers worksheet names and
            ' moves on to another form.
            If expressImport = True Then
                Try
                    Me.Hide()
                    With myStatus
                        .SetBar(1, 3)
                        .UpdateBar("Earthwork Report", "Initializing")
                        .Show()
                    End With

                    With myStatus
                        .UpdateBar("Earthwork Report", "Parsing Divisions")
                    End With

                    ' allToOne comes from the radio choice, so the divisions are either combined
                    ' or kept separate.
                    bRet = GetEarthworkDivisions_Express(xlFileName, myEwkDivisions, allToOne)
                    ' On failure the progress display is hidden and this form is shown again so
                    ' the user can change the input and retry; no message is shown in this
                    ' handler.
                    If (bRet <> True) Then
                        myStatus.Hide()
                        Me.Show()
                        Exit Sub
                    End If

                    With myStatus
                        .UpdateBar("Earthwork Report", "Creating Summary")
                    End With

                    bRet = Earthwork_Process_Summary(xlFileName, myEwkDivisions)
                    If (bRet <> True) Then
                        myStatus.Hide()
                        Me.Show()
                        Exit Sub
                    End If

                    myStatus.Hide()

                    ' With AutoOpen set, the finished file is opened in its default application
                    ' before the form ends.
                    If AutoOpen = True Then
                        Call OpenDefaultApplication(xlFileName)
                    End If

                    ' Flag is set before EarthworkSummary_End closes the form.
                    isClosing = True

                    'Close the form
                    bSuccess = EarthworkSummary_End()

                Catch ex As System.Exception
                    MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                    myStatus.Hide()
                    Me.Show()
                End Try
            Else
                Try
                    Me.Hide()
                    With myStatus
                        .SetBar(1, 6)
                        .UpdateBar("Earthwork Report", "Finding Detail Worksheets")
                        .Show()
                    End With

                    ' If the spreadsheet application is already running, the user is asked first;
                    ' Cancel returns to the form before anything is closed.
                    If appXL.IsRunning = True Then
                        myStatus.Hide()
                        If (MsgBox("This application functions best if you exit out of all sessions of Microsoft Excel before continuing" & vbCrLf & vbCrLf & _
                                   "Do you want to continue?", MsgBoxStyle.OkCancel, "Microsoft Excel is running") = MsgBoxResult.Cancel) Then
                            Me.Show()
                            Exit Sub
                        End If
                    End If

                    With myStatus
                        .UpdateBar("Earthwork Report", "Finding Detail Worksheets")
                    End With

                    ' Any running instance closes its file and is stopped, so the workbook is
                    ' always opened in a freshly started instance.
                    With appXL
                        If appXL.IsRunning = True Then
                            .CloseFile(True)
                            .AppStop()
                        End If

                        If appXL.IsRunning <> True Then
                            ' If the application cannot start, the error is shown, logged under
                            ' myName, and the form is shown again.
                            If .AppStart <> True Then
                                strMessage = "Cannot start Microsoft Excel"
                                MsgBox(strMessage, MsgBoxStyle.Exclamation, Me.Text)
                                myLog.WriteError(strMessage, Me.Text, myName)
                                myStatus.Hide()
                                Me.Show()
                                Exit Sub
                            End If
                        End If

                        With myStatus
                            .UpdateBar("Earthwork Report", "Finding Detail Worksheets")
                        End With

                        ' If the file cannot be opened, the started instance is stopped before
                        ' returning, so no instance is left running.
                        bRet = .OpenFile(xlFileName, True)
                        If (bRet = False) Then
                            strMessage = "Cannot open Microsoft Excel spreadsheet file: " & xlFileName
                            MsgBox(strMessage, MsgBoxStyle.Exclamation, Me.Text)
                            myLog.WriteError(strMessage, Me.Text, myName)
                            .AppStop()
                            myStatus.Hide()
                            Me.Show()
                            Exit Sub
                        End If

                        With myStatus
                            .UpdateBar("Earthwork Report", "Finding Detail Worksheets")
                        End With
                        ' Resets the array to one element before GetWorksheetNames fills it with
                        ' the workbook's sheet names.
                        ReDim mySheetArray(0)
                        NumSheets = .GetWorksheetNames(mySheetArray)

                        With myStatus
                            .UpdateBar("Earthwork Report", "Finding Detail Worksheets")
                        End With

                        ' The workbook is closed and the application stopped before the next form
                        ' is shown.
                        Call .CloseFile(False)
                        Call .AppStop()
                    End With

                    ' Control passes to myDivision, which receives the file path, the auto-open
                    ' choice and the division count; this form stays hidden and is not closed
                    ' here.
                    With myDivision
                        Call .DisplaySheets(xlFileName, AutoOpen)
                        Call .DisplayDivisionNumber(NumDivisions)
                        Call .Show()
                    End With

                    myStatus.Hide()

                Catch ex As System.Exception
                    MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                    myStatus.Hide()
                    Me.Show()
                End Try
            End If
       End If

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure with a message. Settings and factors are
    ''' saved only after every numeric check passes and the division count is 1 to 6. An
    ''' exception is shown and returns False.
    ''' </summary>
    Private Function FormCollect() As Boolean
        Dim bSuccess As Boolean

        FormCollect = False
        bSuccess = False

        Try

            ' The checks run in a fixed order, and only the first failure is reported.
            If Len(txtReportFileName.Text) = 0 Then
                MsgBox("No Earthwork Spreadsheet file name entered", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            ' IsNumeric accepts text such as "1.25" or " 3 ", which CDbl converts later in this
            ' function.
            If Not IsNumeric(txtCut.Text) Then
                MsgBox("Cut expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtRock.Text) Then
                MsgBox("Rock expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtFill.Text) Then
                MsgBox("Fill expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtMarshBackfill.Text) Then
                MsgBox("Marsh Backfill expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtEBSBackfill.Text) Then
                MsgBox("EBS Backfill expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtReducedMarshFill.Text) Then
                MsgBox("Reduced Marsh expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            If Not IsNumeric(txtReducedEBSFill.Text) Then
                MsgBox("Reduced EBS expansion factor must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            ' A decimal count passes this check; CInt then rounds half to even, so "2.5" becomes 2
            ' and "3.5" becomes 4.
            If Not IsNumeric(txtDivisions.Text) Then
                MsgBox("Number of Divisions must be a number", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            ' expressImport changes here even if a later range check fails, but it is saved only
            ' when all checks pass.
            expressImport = radExpress.Checked

            'Maximum of 6 Divisons.
            NumDivisions = CInt(txtDivisions.Text)
            ' The message gives the first value that is not allowed; for example, with a maximum
            ' of 6 it says "less than 7".
            If NumDivisions > DIVISIONS_MAX Then
                MsgBox("Number of Divisions must less than " & (DIVISIONS_MAX + 1).ToString, MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If
            If NumDivisions < 1 Then
                MsgBox("Number of Divisions must be at least " & 1.ToString, MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If

            xlFileName = txtReportFileName.Text
            ' The folder is the file's parent path; for example, C:\Jobs\Earthwork.xls gives
            ' C:\Jobs, and that becomes the next browse start.
            strFolder = My.Computer.FileSystem.GetParentPath(xlFileName)
            AutoOpen = ckAutoOpen.Checked
            allToOne = radAllToOne.Checked

            ' Settings are written only after all checks pass, so a rejected entry never replaces
            ' the saved values.
            SaveSetting("EarthworkExpress", "Settings", "FolderName", strFolder)
            SaveSetting("EarthworkExpress", "Settings", "AllToOne", allToOne.ToString)
            SaveSetting("EarthworkExpress", "Settings", "ExpressImport", expressImport.ToString)
            SaveSetting("EarthworkExpress", "Settings", "NumDivisions", NumDivisions.ToString)

            ' These flags are written into moSummary, the same object Load reads from, so they
            ' carry over to the next time the form opens.
            moSummary.BackfillEBS = ckBackfillEBS.Checked
            moSummary.BackfillMarsh = ckBackfillMarsh.Checked
            moSummary.UseEBS = ckUseEBS.Checked
            moSummary.UseMarsh = ckUseMarsh.Checked

            'Parse the expansion factors
            efSummary.efCut = CDbl(txtCut.Text)
            ' Each CDbl follows an IsNumeric check above; a conversion exception goes to the
            ' Catch, which leaves the result False.
            efSummary.efExpandedEBSBackfill = CDbl(txtEBSBackfill.Text)
            efSummary.efExpandedFill = CDbl(txtFill.Text)
            efSummary.efExpandedMarshBackfill = CDbl(txtMarshBackfill.Text)
            efSummary.efExpandedRock = CDbl(txtRock.Text)
            efSummary.efReducedEBSInFill = CDbl(txtReducedEBSFill.Text)
            efSummary.efReducedMarshInFill = CDbl(txtReducedMarshFill.Text)

            If expressImport = False Then
                If Not IsNumeric(txtDivisions.Text) Then
                    MsgBox("Number of Divisions must be a number", MsgBoxStyle.Exclamation, Me.Text)
                    Exit Function
                End If
            End If

            ' Reached only when every check and conversion succeeded.
            bSuccess = True

        Catch ex As System.Exception
            ' After an exception bSuccess stays False, so the caller shows the form again and does
            ' nothing else.
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

fcErrorHandler:
        Return (bSuccess)

    End Function

    ''' <summary>
    ''' Closes the form through the same EarthworkSummary_End call used after a successful express
    ''' report.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim bRet As Boolean

        isClosing = True

        'Close the form
        bRet = EarthworkSummary_End()

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        Try

            With OpenFileDialog1
                ' UseExcel07 selects .xlsx or .xls, and that choice sets the dialog's filter,
                ' default extension and suggested file name.
                If UseExcel07 = True Then
                    .Filter = "Excel 2007 Workbook (*.xlsx)|*.xlsx"
                    .DefaultExt = ".xlsx"
                    .FileName = "Earthwork.xlsx"
                Else
                    .Filter = "Excel Workbook (*.xls)|*.xls"
                    .DefaultExt = ".xls"
                    .FileName = "Earthwork.xls"
                End If
                .Title = "Open Earthwork Detail Spreadsheet..."
                .FilterIndex = 1
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .SupportMultiDottedExtensions = False
                ' Starts in the folder from the last successful run or the last browse.
                .InitialDirectory = strFolder
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    txtReportFileName.Text = OpenFileDialog1.FileName
                    ' The new folder is kept in memory only; it is saved to the settings when
                    ' FormCollect succeeds.
                    strFolder = My.Computer.FileSystem.GetParentPath(txtReportFileName.Text)

                End If
            End With
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Express mode shows the combine-or-separate choice and hides the division count; custom mode
    ''' does the reverse and shows "Next &gt;" because another form follows.
    ''' </summary>
    Private Sub UpdateExpress(ByVal bValue As Boolean)

        radAllToOne.Visible = bValue                'Set the Detail Divison Format
        radSeparate.Visible = bValue

        txtDivisions.Visible = Not bValue
        lblDivisions.Visible = Not bValue

        If bValue Then
            btnCreate.Text = "Create Report"
        Else
            btnCreate.Text = "Next >"
        End If

    End Sub

    Private Sub radExpress_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radExpress.CheckedChanged
        ' Both handlers pass radExpress.Checked, so the express radio decides the layout whichever
        ' button raised the event.
        Call UpdateExpress(radExpress.Checked)
    End Sub

    Private Sub radCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radCustom.CheckedChanged
        Call UpdateExpress(radExpress.Checked)
    End Sub

End Class
