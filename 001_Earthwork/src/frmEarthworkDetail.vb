''' <summary>
''' Builds an earthwork spreadsheet report from one or more quantity report XML files, with settings
''' gathered on this form. Load fills the controls from saved registry settings and from the shared
''' efDetail and moDetail values. btnCreate_Click calls FormCollect, which validates the inputs,
''' writes them back to those shared values and to the settings, and builds xmlFileArray; each file
''' in it is then passed to Earthwork_Process_Detail. In express mode every listed file becomes a
''' sheet named after that file, in a workbook deleted first if it already exists. In custom mode
''' one file goes to a named worksheet, with start and end stations taken from the form.
''' </summary>
Public Class frmEarthworkDetail
    'set this true before compiling for Civil 3D DLL Version
    Private Const AS_C3D_DLL As Boolean = True

    ''' <summary>
    ''' Returns True only when a report path is entered; GetAlignmentInfo does nothing when the path
    ''' is empty, so an empty box leaves the alignment fields as they were.
    ''' </summary>
    Public Function UpdateFromActiveFile() As Boolean
        ' The report's alignment is looked up again in the drawing that is now active, whose
        ' alignment of that name may have other stations.
        UpdateFromActiveFile = Len(txtXML.Text) > 0
        GetAlignmentInfo()
    End Function

    'Private declarations
    Private expressImport As Boolean
    Private AutoOpen As Boolean
    Private ReturnToDialog As Boolean
    ''' <summary>
    ''' Input report paths in processing order, rebuilt by FormCollect on every Create: one entry
    ''' per list item in express mode, exactly one entry in custom mode.
    ''' </summary>
    Private xmlFileArray() As String
    Private xlFileName As String
    Private xlSheetName As String
    Private strFolder As String
    Private allToOne As Boolean
    Private isClosing As Boolean
    Private algName As String
    ''' <summary>
    ''' Both stations stay empty strings in express mode and are passed that way to
    ''' Earthwork_Process_Detail.
    ''' </summary>
    Private StartingStation As String
    Private EndingStation As String

    '---------------------------------------------------
    Private Sub frmEarthworkDetail_Disposed(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub

    ''' <summary>
    ''' Dropping TopMost first lets other windows come forward while the form closes; the flag
    ''' records that closing has begun.
    ''' </summary>
    Private Sub frmEarthworkDetail_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.TopMost = False
        isClosing = True
    End Sub
    ''' <summary>
    ''' TopMost keeps the dialog above the host application's window while it is open.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
        isClosing = False
        'Get last used settings
        With Me
            ' GetSetting returns the given default when no value has been saved yet, so a first
            ' run starts in the user's My Documents folder, in express mode, returning to the
            ' dialog afterwards.
            strFolder = GetSetting("EarthworkExpress", "Settings", "FolderName", _
                                   System.Environment.GetEnvironmentVariable("USERPROFILE") & _
                                   "\My Documents")
            allToOne = CBool(GetSetting("EarthworkExpress", "Settings", "AllToOne", "False"))
            expressImport = CBool(GetSetting("EarthworkExpress", "Settings", "ExpressImport", "True"))
            ReturnToDialog = CBool(GetSetting("EarthworkExpress", "Settings", "ReturnToDialog", "True"))
            .txtReportFileName.Text = ""
            .ckAutoOpen.Checked = True
            .listXML.Items.Clear()
            .txtXML.Text = ""
            .txtWorksheet.Text = ""
            ' The expansion factors and the EBS/marsh options are read from the shared efDetail
            ' and moDetail objects, so values accepted in an earlier run reappear here.
            .txtCut.Text = efDetail.efCut.ToString
            .txtEBSBackfill.Text = efDetail.efExpandedEBSBackfill.ToString
            .txtFill.Text = efDetail.efExpandedFill.ToString
            .txtMarshBackfill.Text = efDetail.efExpandedMarshBackfill.ToString
            .txtReducedEBSFill.Text = efDetail.efReducedEBSInFill.ToString
            .txtReducedMarshFill.Text = efDetail.efReducedMarshInFill.ToString
            .txtRock.Text = efDetail.efExpandedRock.ToString
            .ckBackfillEBS.Checked = moDetail.BackfillEBS
            .ckBackfillMarsh.Checked = moDetail.BackfillMarsh
            .ckUseEBS.Checked = moDetail.UseEBS
            .ckUseMarsh.Checked = moDetail.UseMarsh
            .radExpress.Checked = expressImport
            .radCustom.Checked = Not expressImport
            .ckKeepOpen.Checked = ReturnToDialog
            ' Called explicitly because setting the radio buttons above may not raise
            ' CheckedChanged when the state is unchanged, and the group panels must still match
            ' the mode.
            UpdateExpress(.radExpress.Checked)
        End With
        ' Starts with a single empty slot; FormCollect replaces it before any processing.
        ReDim xmlFileArray(0)
    End Sub
    Private Sub btnCreate_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim SummaryDivisions As SummaryDivisions
        Dim i As Integer
        Dim j As Integer

        SummaryDivisions = Earthwork.InitDivisions
        Dim sReportName As String = ""

        ' Nothing is hidden or processed unless every input passes validation.
        If FormCollect() Then
            Me.Hide()
            j = LBound(xmlFileArray)
            i = UBound(xmlFileArray)
            With myStatus
                ' The bar maximum is the file count plus three; for example, three files with
                ' bounds 0 to 2 give (2 - 0) + 4 = 6.
                .SetBar(1, (i - j) + 4)
                .UpdateBar("Earthwork Report", "Initializing")
                .Show()
            End With
            ' Cancelling here brings the dialog back with all inputs kept, so the user can close
            ' Excel and press Create again.
            If Earthwork.appXL.IsRunning(False, False) Then
                myStatus.Hide()
                If MsgBox("This application functions best if you exit out of all sessions of Microsoft Excel before continuing" & vbNewLine & vbNewLine & "Do you want to continue?", _
                MsgBoxStyle.OkCancel, _
                "Microsoft Excel is running") = MsgBoxResult.Cancel Then
                    Me.Show()
                    Exit Sub
                End If
            End If
            myStatus.UpdateBar("Earthwork Report", "Initializing")
            ' Only express mode deletes the workbook, so each express run starts a new file.
            ' Custom mode keeps any existing workbook, which matches the save dialog's prompt
            ' setting in btnBrowse_Click.
            If expressImport Then
                Try
                    If My.Computer.FileSystem.FileExists(xlFileName) Then _
                            My.Computer.FileSystem.DeleteFile(xlFileName)
                Catch ex As Exception
                    MsgBox("Cannot replace existing Excel File: " & xlFileName, _
                           MsgBoxStyle.Exclamation, Me.Text)
                    myStatus.Hide()
                    Me.Show()
                    Exit Sub
                End Try
            End If
            ' The upper bound is read from i once, before the loop starts reusing i as its
            ' counter.
            For i = j To i
                If expressImport Then
                    sReportName = My.Computer.FileSystem.GetName(xmlFileArray(i))
                Else
                    sReportName = xlSheetName
                End If
                myStatus.UpdateBar("Earthwork Report", sReportName)
                ' The first file that fails ends the run. Files after it are not processed, and
                ' the workbook is not opened.
                If Not Earthwork_Process_Detail(xmlFileArray(i), xlFileName, sReportName, _
                                          StartingStation, EndingStation, True) Then
                    myStatus.Hide()
                    Me.Show()
                    Exit Sub
                End If
            Next i
            myStatus.Hide()
            ' Reached only when every file succeeded.
            If Me.AutoOpen Then Earthwork.OpenDefaultApplication(xlFileName)

            If Me.ReturnToDialog Then
                Me.Show()
            Else
                Me.isClosing = True
                ' With Keep Open cleared, a successful run ends the dialog the same way Cancel
                ' does.
                EarthworkDetail_End()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only after every check passes and all values have been stored. Each failed
    ''' check shows its message and uses Exit Try, so the function leaves with False and nothing
    ''' after that check is saved.
    ''' </summary>
    Private Function FormCollect() As Boolean
        FormCollect = False
        Try
            ' The mode is read first because the input checks below depend on it.
            expressImport = Me.radExpress.Checked
            If Len(txtReportFileName.Text) = 0 Then
                MsgBox("No Output Earthwork Spreadsheet file name entered", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If expressImport Then
                If listXML.Items.Count = 0 Then
                    MsgBox("No Input Quantity Report file(s) selected", _
                           MsgBoxStyle.Exclamation, Me.Text)
                    Exit Try
                End If
            Else
                If Len(txtXML.Text) = 0 Then
                    MsgBox("No Input Quantity Report file selected", _
                           MsgBoxStyle.Exclamation, Me.Text)
                    Exit Try
                End If
                If Len(txtWorksheet.Text) = 0 Then
                    MsgBox("No Output Spreadsheet Worksheet name entered", _
                           MsgBoxStyle.Exclamation, Me.Text)
                    Exit Try
                End If
            End If
            ' Each factor must pass IsNumeric before the CDbl calls below, so those conversions
            ' only see numeric text.
            If Not IsNumeric(txtCut.Text) Then
                MsgBox("Cut expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtRock.Text) Then
                MsgBox("Rock expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtFill.Text) Then
                MsgBox("Fill expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtMarshBackfill.Text) Then
                MsgBox("Marsh Backfill expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtEBSBackfill.Text) Then
                MsgBox("EBS Backfill expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtReducedMarshFill.Text) Then
                MsgBox("Reduced Marsh expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            If Not IsNumeric(txtReducedEBSFill.Text) Then
                MsgBox("Reduced EBS expansion factor must be a number", _
                       MsgBoxStyle.Exclamation, Me.Text)
                Exit Try
            End If
            xlFileName = txtReportFileName.Text
            ' The folder of the chosen workbook becomes the starting folder for later browse
            ' dialogs.
            strFolder = My.Computer.FileSystem.GetParentPath(xlFileName)
            Me.AutoOpen = Me.ckAutoOpen.Checked
            Me.ReturnToDialog = Me.ckKeepOpen.Checked

            ' Settings are saved only once validation has passed, so rejected input never becomes
            ' the next default.
            SaveSetting("EarthworkExpress", "Settings", "FolderName", strFolder)
            SaveSetting("EarthworkExpress", "Settings", "AllToOne", Me.allToOne.ToString)
            SaveSetting("EarthworkExpress", "Settings", "ExpressImport", expressImport.ToString)
            SaveSetting("EarthworkExpress", "Settings", "ReturnToDialog", Me.ReturnToDialog.ToString)


            moDetail.BackfillEBS = ckBackfillEBS.Checked
            moDetail.BackfillMarsh = ckBackfillMarsh.Checked
            moDetail.UseEBS = ckUseEBS.Checked
            moDetail.UseMarsh = ckUseMarsh.Checked

            ' The shared factor values are replaced only here, after all seven have been checked.
            efDetail.efCut = CDbl(txtCut.Text)
            efDetail.efExpandedEBSBackfill = CDbl(txtEBSBackfill.Text)
            efDetail.efExpandedFill = CDbl(txtFill.Text)
            efDetail.efExpandedMarshBackfill = CDbl(txtMarshBackfill.Text)
            efDetail.efExpandedRock = CDbl(txtRock.Text)
            efDetail.efReducedEBSInFill = CDbl(txtReducedEBSFill.Text)
            efDetail.efReducedMarshInFill = CDbl(txtReducedMarshFill.Text)

            If expressImport Then
                StartingStation = ""
                EndingStation = ""
                algName = ""
                xlSheetName = ""
                ' The array is sized to the list, so a list of four files gives bounds 0 to 3.
                ReDim xmlFileArray(listXML.Items.Count() - 1)
                Dim i As Integer = 0
                For i = 0 To listXML.Items.Count() - 1
                    ' Each item is selected in turn and the previous one deselected, so the list's
                    ' Text gives that item's path.
                    If i > 0 Then listXML.SetSelected(i - 1, False)
                    listXML.SetSelected(i, True)
                    xmlFileArray(i) = listXML.Text
                Next
            Else
                ' Custom mode takes the stations and worksheet name as they stand in the boxes,
                ' including any edits made after GetAlignmentInfo filled them.
                StartingStation = txtStarting.Text
                EndingStation = txtEnding.Text
                algName = lblAlignment.Text
                xlSheetName = txtWorksheet.Text
                ReDim xmlFileArray(0)
                xmlFileArray(0) = txtXML.Text
            End If
            FormCollect = True
        Catch ex As Exception
            ' Any unexpected error is reported and leaves the result False, so Create does nothing
            ' more.
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        isClosing = True
        EarthworkDetail_End()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles btnBrowse.Click
        '---------------------------------------------------
        'Allow the user to select the location and name of the report file
        '---------------------------------------------------
        Try
            ' The file type follows UseExcel07: a .xlsx workbook when it is set, otherwise .xls.
            With SaveFileDialog1
                If UseExcel07 Then
                    .Filter = "Excel 2007 Workbook (*.xlsx)|*.xlsx"
                    .DefaultExt = ".xlsx"
                    .FileName = "Earthwork.xlsx"
                Else
                    .Filter = "Excel Workbook (*.xls)|*.xls"
                    .DefaultExt = ".xls"
                    .FileName = "Earthwork.xls"
                End If
                .Title = "Save Report File As..."
                .FilterIndex = 1
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .SupportMultiDottedExtensions = False
                .InitialDirectory = strFolder
                ' Express mode asks before overwriting because Create will delete the existing
                ' workbook. Custom mode skips the prompt because the existing file is kept.
                If radExpress.Checked Then
                    .OverwritePrompt = True
                Else
                    .OverwritePrompt = False
                End If
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    Me.txtReportFileName.Text = SaveFileDialog1.FileName
                    strFolder = My.Computer.FileSystem.GetParentPath( _
                            txtReportFileName.Text)
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Picked files are added to the end of the list, so repeated browsing adds to the files
    ''' already chosen.
    ''' </summary>
    Private Sub btnBrowseXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseXML.Click

        Dim i As Integer
        Dim j As Integer
        Dim arrayFirst As Integer
        'select the quantity report file(s)
        With OpenFileDialog1
            .Filter = "Civil 3D 2010 Quantities Report (*.xml)|*.xml|All Files (*.*)|*.*"
            .Title = "Select Quantity Report File(s)..."
            .DefaultExt = ".xml"
            .FilterIndex = 1
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .SupportMultiDottedExtensions = False
            .InitialDirectory = strFolder
            .FileName = ""
            .Multiselect = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The dialog's file names replace the array for now; FormCollect rebuilds it from
                ' the list before processing.
                xmlFileArray = OpenFileDialog1.FileNames
                ' The folder is updated only when at least one non-empty path came back.
                If IsArrayDimensioned(xmlFileArray) AndAlso Len(xmlFileArray(0)) > 0 Then
                    strFolder = My.Computer.FileSystem.GetParentPath(xmlFileArray(0))
                    arrayFirst = LBound(xmlFileArray)
                    j = UBound(xmlFileArray)
                    For i = arrayFirst To j
                        Me.listXML.Items.Add(xmlFileArray(i))
                    Next i
                End If
            End If
        End With
    End Sub

    Private Sub radExpress_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radExpress.CheckedChanged
        UpdateExpress(radExpress.Checked)
    End Sub

    Private Sub radCustom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radCustom.CheckedChanged
        UpdateExpress(radExpress.Checked)
    End Sub

    ''' <summary>
    ''' True shows the multi-file express group. False shows the single-file custom group and
    ''' enables the worksheet name, which only custom mode uses.
    ''' </summary>
    Private Sub UpdateExpress(ByVal bValue As Boolean)
        Me.grpInputExpress.Visible = bValue
        Me.grpInputCustom.Visible = Not bValue
        Me.lblWorksheet.Enabled = Not bValue
        Me.txtWorksheet.Enabled = Not bValue
    End Sub

    Private Sub btnBrowseXML_Single_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseXML_Single.Click
        'select the quantity report file
        With OpenFileDialog1
            .Filter = "Civil 3D 2010 Quantities Report (*.xml)|*.xml|All Files (*.*)|*.*"
            .Title = "Select Quantity Report File(s)..."
            .DefaultExt = ".xml"
            .FilterIndex = 1
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .SupportMultiDottedExtensions = False
            .InitialDirectory = strFolder
            .FileName = ""
            .Multiselect = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Only FileName, the first selected file, is used, and the alignment fields are
                ' refreshed from it at once.
                txtXML.Text = OpenFileDialog1.FileName
                GetAlignmentInfo()
            End If
        End With

    End Sub


    ''' <summary>
    ''' Refreshing when focus leaves the box also covers paths that were typed or pasted in.
    ''' </summary>
    Private Sub txtXML_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtXML.LostFocus
        GetAlignmentInfo()

    End Sub
    ''' <summary>
    ''' Shared by the browse button, the LostFocus handler and UpdateFromActiveFile, so the fields
    ''' refresh the same way from each.
    ''' </summary>
    Private Sub GetAlignmentInfo()
        If Len(txtXML.Text) > 0 Then
            Dim bReturn As Boolean
            Dim sStarting As String = ""
            Dim sEnding As String = ""
            Dim sAlign As String = ""
            ' When the lookup succeeds, the label and both station boxes take the name and
            ' stations returned through the three string arguments. When it fails they keep their
            ' previous values.
            bReturn = GetEarthworkAlignment(txtXML.Text, sAlign, sStarting, sEnding, True)
            If bReturn Then
                lblAlignment.Text = "Report Alignment Name: " & sAlign
                txtStarting.Text = sStarting
                txtEnding.Text = sEnding
            End If
            ' The worksheet name is reset to the report's file name even when the alignment lookup
            ' fails, which overwrites any name the user typed earlier.
            txtWorksheet.Text = My.Computer.FileSystem.GetName(txtXML.Text)
        End If
    End Sub
End Class
