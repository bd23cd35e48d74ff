''' <summary>
''' A Windows Forms dialog that collects expansion factors, material options, an output workbook
''' path and a list of quantity report XML files, then builds an Excel earthwork report from them.
''' Load fills the controls from saved settings and the module-level efDetail and moDetail values.
''' The browse buttons fill in the report path and the XML list. Create calls FormCollect to
''' validate the form and copy it back into those module values, passes each XML file to
''' Earthwork_Process_Detail, then parses divisions and writes the summary into the same workbook.
''' If any step fails, the status window is hidden and the form is shown again so the user can
''' retry.
''' </summary>
Public Class frmEarthworkExpress

    Private Const AS_C3D_DLL As Boolean = True
    ''' <summary>
    ''' Read from ckAutoOpen in FormCollect; after a successful run it decides whether the finished
    ''' workbook is opened.
    ''' </summary>
    Private AutoOpen As Boolean
    ''' <summary>
    ''' xmlFileArray is rebuilt from listXML in FormCollect, so at Create time it matches the list
    ''' box. strFolder is the initial directory for both file dialogs and is saved between sessions.
    ''' </summary>
    Private xmlFileArray() As String, xlFileName As String, strFolder As String
    ''' <summary>
    ''' isClosing is set just before EarthworkExpress_End is called, on both the Create and the
    ''' Cancel path.
    ''' </summary>
    Private allToOne, isClosing As Boolean

    Private Sub frmEarthworkExpress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'This workaround for dialog topmost to keep parent AutoCAD comming to front requires intervention to close
        Me.TopMost = False
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'This workaround for dialog topmost to keep parent AutoCAD comming to front requires intervention to close
        Me.TopMost = True

        With Me
            ' If no folder has been saved yet, the dialogs start in the user's My Documents
            ' folder.
            strFolder = GetSetting("EarthworkExpress", "Settings", "FolderName", _
                                               Environment.GetEnvironmentVariable("USERPROFILE") + "\My Documents")
            ' The setting is stored as "True"/"False" text by FormCollect, so CBool restores it;
            ' the default is "False", which selects the separate option.
            allToOne = CBool(GetSetting("EarthworkExpress", "Settings", "AllToOne", "False"))

            .txtReportFileName.Text = ""
            ' Auto-open is turned back on each time the form loads; the previous choice is not
            ' stored.
            .ckAutoOpen.Checked = True
            .listXML.Items.Clear()

            'Display materials data
            .txtCut.Text = modEarthworkXML.efDetail.efCut.ToString
            .txtEBSBackfill.Text = modEarthworkXML.efDetail.efExpandedEBSBackfill.ToString
            .txtFill.Text = modEarthworkXML.efDetail.efExpandedFill.ToString
            .txtMarshBackfill.Text = modEarthworkXML.efDetail.efExpandedMarshBackfill.ToString
            .txtReducedEBSFill.Text = modEarthworkXML.efDetail.efReducedEBSInFill.ToString
            .txtReducedMarshFill.Text = modEarthworkXML.efDetail.efReducedMarshInFill.ToString
            .txtRock.Text = modEarthworkXML.efDetail.efExpandedRock.ToString

            .ckBackfillEBS.Checked = moDetail.BackfillEBS
            .ckBackfillMarsh.Checked = moDetail.BackfillMarsh
            .ckUseEBS.Checked = moDetail.UseEBS
            .ckUseMarsh.Checked = moDetail.UseMarsh

            ' The two radio buttons are set to opposite values, so exactly one of them starts
            ' checked.
            .radAllToOne.Checked = allToOne
            .radSeparate.Checked = Not allToOne

        End With
        ' This leaves a single empty element until a browse or FormCollect replaces the array.
        ReDim Me.xmlFileArray(0)
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        ' Divisions are initialized before validation and filled later by
        ' GetEarthworkDivisions_Express.
        Dim divisions As SummaryDivisions = InitDivisions()
        Dim i, lb, ub As Integer
        Dim filename As String = ""

        If FormCollect() Then
            Me.Hide()

            lb = LBound(Me.xmlFileArray)
            ub = UBound(Me.xmlFileArray)

            With myStatus
                ' The bar maximum is the file count plus three steps: initializing, parsing
                ' divisions and creating the summary. For example, two files give lb=0 and ub=1,
                ' so 1-0+4=5.
                .SetBar(1, ub - lb + 4)
                .UpdateBar("Earthwork Report", "Initializing")
                .Show()
            End With

            ' If Excel is already running, the user can cancel here and go back to the form
            ' without any file being touched.
            If appXL.IsRunning(False, False) Then
                myStatus.Hide()
                If MsgBox("This application functions best if you exit out of all sessions of Microsoft Excel before continuing" + vbNewLine + vbNewLine + _
                          "Do you want to continue?", vbOKCancel, "Microsoft Excel is running") = MsgBoxResult.Cancel Then
                    Me.Show()
                    Exit Sub
                End If
            End If

            myStatus.UpdateBar("Earthwork Report", "Initializing")
            Try
                ' An existing workbook is deleted so the detail pass starts from a new file. If
                ' the delete fails, for example because the file is open, the run stops before any
                ' processing.
                If My.Computer.FileSystem.FileExists(xlFileName) Then
                    My.Computer.FileSystem.DeleteFile(xlFileName)
                End If
            Catch ex As System.Exception
                MsgBox("Cannot replace existing Excel File: " + xlFileName, MsgBoxStyle.Exclamation, Me.Text)
                myStatus.Hide()
                Me.Show()
                Exit Sub
            End Try

            ' Every input file writes its detail into the same xlFileName. The bare file name is
            ' passed as well as the full path, and the loop stops at the first file that fails.
            For i = lb To ub
                filename = My.Computer.FileSystem.GetName(Me.xmlFileArray(i))
                myStatus.UpdateBar("Earthwork Report", filename)
                If Not Earthwork_Process_Detail(Me.xmlFileArray(i), xlFileName, filename, "", "", True) Then       'Add this to our report
                    myStatus.Hide()
                    Me.Show()
                    Exit Sub
                End If
            Next
            myStatus.UpdateBar("Earthwork Report", "Parsing Divisions")
            ' Divisions are read back from the workbook only after all detail has been written,
            ' and allToOne is passed through to this step.
            If Not GetEarthworkDivisions_Express(xlFileName, divisions, allToOne) Then
                myStatus.Hide()
                Me.Show()
                Exit Sub
            End If
            myStatus.UpdateBar("Earthwork Report", "Creating Summary")
            ' The summary is written into the same workbook, using the divisions parsed in the
            ' step before.
            If Not Earthwork_Process_Summary(xlFileName, divisions) Then          'Add this to our report
                myStatus.Hide()
                Me.Show()
                Exit Sub
            End If
            myStatus.Hide()
            If AutoOpen Then
                OpenDefaultApplication(xlFileName) 'Open it - the user can close it when they are done
            End If

            isClosing = True

            EarthworkExpress_End()
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when every check passes and every form value has been copied into the
    ''' module state. Each failed check shows its own message and returns False, and checks run in
    ''' the order shown, so only the first problem is reported.
    ''' </summary>
    Private Function FormCollect() As Boolean
        Dim i As Integer
        FormCollect = False
        Try
            If Len(txtReportFileName.Text) = 0 Then
                MsgBox("No Output Earthwork Spreadsheet file name entered", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If
            If (listXML.Items.Count = 0) Then
                MsgBox("No Input Quantity Report files selected", MsgBoxStyle.Exclamation, Me.Text)
                Exit Function
            End If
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

            ' The report's parent folder becomes the saved folder, so the next session's dialogs
            ' open there.
            xlFileName = txtReportFileName.Text
            strFolder = My.Computer.FileSystem.GetParentPath(xlFileName)
            AutoOpen = ckAutoOpen.Checked
            allToOne = radAllToOne.Checked

            SaveSetting("EarthworkExpress", "Settings", "FolderName", strFolder)
            SaveSetting("EarthworkExpress", "Settings", "AllToOne", allToOne.ToString)

            moDetail.BackfillEBS = ckBackfillEBS.Checked
            moDetail.BackfillMarsh = ckBackfillMarsh.Checked
            moDetail.UseEBS = ckUseEBS.Checked
            moDetail.UseMarsh = ckUseMarsh.Checked
            ' The summary options start from the same values as the detail options.
            moSummary = moDetail        'Set the summary defaults

            efDetail.efCut = CDbl(txtCut.Text)
            efDetail.efExpandedEBSBackfill = CDbl(txtEBSBackfill.Text)
            efDetail.efExpandedFill = CDbl(txtFill.Text)
            efDetail.efExpandedMarshBackfill = CDbl(txtMarshBackfill.Text)
            efDetail.efExpandedRock = CDbl(txtRock.Text)
            efDetail.efReducedEBSInFill = CDbl(txtReducedEBSFill.Text)
            efDetail.efReducedMarshInFill = CDbl(txtReducedMarshFill.Text)
            efSummary = efDetail        'Set the summary defaults

            ' The array is sized to the list box, so with three items it runs from 0 to 2.
            ReDim xmlFileArray(0 To listXML.Items.Count - 1)
            i = 0
            ' Each item is selected in turn after the previous one is cleared, so listXML.Text
            ' returns the path of item i only. The last item is left selected afterwards.
            For i = 0 To (listXML.Items.Count - 1)
                If i > 0 Then
                    listXML.SetSelected(i - 1, False)
                End If
                listXML.SetSelected(i, True)
                xmlFileArray(i) = listXML.Text
            Next
            FormCollect = True
        Catch ex As System.Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        isClosing = True
        EarthworkExpress_End()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            With Me.SaveFileDialog1
                ' UseExcel07 chooses between the xlsx and xls format and default name.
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
                .OverwritePrompt = True        'Prompts user if file exists
                If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    txtReportFileName.Text = Me.SaveFileDialog1.FileName
                    ' strFolder is updated right away, so the XML browse dialog opens in the same
                    ' folder, even if Create is never pressed.
                    strFolder = My.Computer.FileSystem.GetParentPath(txtReportFileName.Text)
                End If
            End With
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub btnBrowseXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseXML.Click
        Dim i, ub, lb As Integer

        With Me.OpenFileDialog1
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
            If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                ' The array is replaced by this selection only, but FormCollect rebuilds it from
                ' the whole list box before any processing.
                Me.xmlFileArray = OpenFileDialog1.FileNames

                If IsArrayDimensioned(xmlFileArray) Then
                    ' The folder is taken from the first selected file, and only when that path is
                    ' not empty.
                    If Len(xmlFileArray(0)) > 0 Then
                        strFolder = My.Computer.FileSystem.GetParentPath(xmlFileArray(0))
                        lb = LBound(xmlFileArray)
                        ub = UBound(xmlFileArray)
                        For i = lb To ub
                            ' Items are appended without clearing the list, so repeated browsing
                            ' adds to the files already listed, including duplicates.
                            listXML.Items.Add(xmlFileArray(i))
                        Next
                    End If
                End If
            End If
        End With
    End Sub

End Class
