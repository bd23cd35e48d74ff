<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEarthworkDetail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpMaterial = New System.Windows.Forms.GroupBox()
        Me.txtReducedEBSFill = New System.Windows.Forms.TextBox()
        Me.txtReducedMarshFill = New System.Windows.Forms.TextBox()
        Me.txtEBSBackfill = New System.Windows.Forms.TextBox()
        Me.txtMarshBackfill = New System.Windows.Forms.TextBox()
        Me.txtCut = New System.Windows.Forms.TextBox()
        Me.txtRock = New System.Windows.Forms.TextBox()
        Me.txtFill = New System.Windows.Forms.TextBox()
        Me.lblReducedEBSFill = New System.Windows.Forms.Label()
        Me.lblReducedMarshFill = New System.Windows.Forms.Label()
        Me.lblEBSBackfill = New System.Windows.Forms.Label()
        Me.lblMarshBackfill = New System.Windows.Forms.Label()
        Me.lblCut = New System.Windows.Forms.Label()
        Me.lblRock = New System.Windows.Forms.Label()
        Me.lblFill = New System.Windows.Forms.Label()
        Me.grpOutput = New System.Windows.Forms.GroupBox()
        Me.txtWorksheet = New System.Windows.Forms.TextBox()
        Me.lblWorksheet = New System.Windows.Forms.Label()
        Me.ckAutoOpen = New System.Windows.Forms.CheckBox()
        Me.txtReportFileName = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.lblReportFilename = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.grpInputExpress = New System.Windows.Forms.GroupBox()
        Me.listXML = New System.Windows.Forms.ListBox()
        Me.btnBrowseXML = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ckKeepOpen = New System.Windows.Forms.CheckBox()
        Me.radCustom = New System.Windows.Forms.RadioButton()
        Me.radExpress = New System.Windows.Forms.RadioButton()
        Me.grpInputCustom = New System.Windows.Forms.GroupBox()
        Me.grpAlignment = New System.Windows.Forms.GroupBox()
        Me.lblAlignment = New System.Windows.Forms.Label()
        Me.txtEnding = New System.Windows.Forms.TextBox()
        Me.txtStarting = New System.Windows.Forms.TextBox()
        Me.lblEnding = New System.Windows.Forms.Label()
        Me.lblStarting = New System.Windows.Forms.Label()
        Me.txtXML = New System.Windows.Forms.TextBox()
        Me.btnBrowseXML_Single = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpMassOrdinate = New System.Windows.Forms.GroupBox()
        Me.ckUseEBS = New System.Windows.Forms.CheckBox()
        Me.ckUseMarsh = New System.Windows.Forms.CheckBox()
        Me.ckBackfillEBS = New System.Windows.Forms.CheckBox()
        Me.ckBackfillMarsh = New System.Windows.Forms.CheckBox()
        Me.grpMaterial.SuspendLayout()
        Me.grpOutput.SuspendLayout()
        Me.grpInputExpress.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpInputCustom.SuspendLayout()
        Me.grpAlignment.SuspendLayout()
        Me.grpMassOrdinate.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMaterial
        '
        Me.grpMaterial.Controls.Add(Me.txtReducedEBSFill)
        Me.grpMaterial.Controls.Add(Me.txtReducedMarshFill)
        Me.grpMaterial.Controls.Add(Me.txtEBSBackfill)
        Me.grpMaterial.Controls.Add(Me.txtMarshBackfill)
        Me.grpMaterial.Controls.Add(Me.txtCut)
        Me.grpMaterial.Controls.Add(Me.txtRock)
        Me.grpMaterial.Controls.Add(Me.txtFill)
        Me.grpMaterial.Controls.Add(Me.lblReducedEBSFill)
        Me.grpMaterial.Controls.Add(Me.lblReducedMarshFill)
        Me.grpMaterial.Controls.Add(Me.lblEBSBackfill)
        Me.grpMaterial.Controls.Add(Me.lblMarshBackfill)
        Me.grpMaterial.Controls.Add(Me.lblCut)
        Me.grpMaterial.Controls.Add(Me.lblRock)
        Me.grpMaterial.Controls.Add(Me.lblFill)
        Me.grpMaterial.Location = New System.Drawing.Point(43, 245)
        Me.grpMaterial.Name = "grpMaterial"
        Me.grpMaterial.Size = New System.Drawing.Size(393, 144)
        Me.grpMaterial.TabIndex = 44
        Me.grpMaterial.TabStop = False
        Me.grpMaterial.Text = "Expansion Factors by Material Type"
        '
        'txtReducedEBSFill
        '
        Me.txtReducedEBSFill.Location = New System.Drawing.Point(219, 109)
        Me.txtReducedEBSFill.Name = "txtReducedEBSFill"
        Me.txtReducedEBSFill.Size = New System.Drawing.Size(70, 20)
        Me.txtReducedEBSFill.TabIndex = 8
        '
        'txtReducedMarshFill
        '
        Me.txtReducedMarshFill.Location = New System.Drawing.Point(294, 70)
        Me.txtReducedMarshFill.Name = "txtReducedMarshFill"
        Me.txtReducedMarshFill.Size = New System.Drawing.Size(70, 20)
        Me.txtReducedMarshFill.TabIndex = 7
        '
        'txtEBSBackfill
        '
        Me.txtEBSBackfill.Location = New System.Drawing.Point(294, 44)
        Me.txtEBSBackfill.Name = "txtEBSBackfill"
        Me.txtEBSBackfill.Size = New System.Drawing.Size(70, 20)
        Me.txtEBSBackfill.TabIndex = 6
        '
        'txtMarshBackfill
        '
        Me.txtMarshBackfill.Location = New System.Drawing.Point(294, 16)
        Me.txtMarshBackfill.Name = "txtMarshBackfill"
        Me.txtMarshBackfill.Size = New System.Drawing.Size(70, 20)
        Me.txtMarshBackfill.TabIndex = 5
        '
        'txtCut
        '
        Me.txtCut.Location = New System.Drawing.Point(61, 77)
        Me.txtCut.Name = "txtCut"
        Me.txtCut.Size = New System.Drawing.Size(70, 20)
        Me.txtCut.TabIndex = 4
        '
        'txtRock
        '
        Me.txtRock.Location = New System.Drawing.Point(61, 47)
        Me.txtRock.Name = "txtRock"
        Me.txtRock.Size = New System.Drawing.Size(70, 20)
        Me.txtRock.TabIndex = 3
        '
        'txtFill
        '
        Me.txtFill.Location = New System.Drawing.Point(61, 19)
        Me.txtFill.Name = "txtFill"
        Me.txtFill.Size = New System.Drawing.Size(70, 20)
        Me.txtFill.TabIndex = 2
        '
        'lblReducedEBSFill
        '
        Me.lblReducedEBSFill.AutoSize = True
        Me.lblReducedEBSFill.Location = New System.Drawing.Point(109, 112)
        Me.lblReducedEBSFill.Name = "lblReducedEBSFill"
        Me.lblReducedEBSFill.Size = New System.Drawing.Size(104, 13)
        Me.lblReducedEBSFill.TabIndex = 6
        Me.lblReducedEBSFill.Text = "Reduced EBS in Fill:"
        '
        'lblReducedMarshFill
        '
        Me.lblReducedMarshFill.AutoSize = True
        Me.lblReducedMarshFill.Location = New System.Drawing.Point(187, 73)
        Me.lblReducedMarshFill.Name = "lblReducedMarshFill"
        Me.lblReducedMarshFill.Size = New System.Drawing.Size(101, 13)
        Me.lblReducedMarshFill.TabIndex = 5
        Me.lblReducedMarshFill.Text = "Reduced Marsh Fill:"
        '
        'lblEBSBackfill
        '
        Me.lblEBSBackfill.AutoSize = True
        Me.lblEBSBackfill.Location = New System.Drawing.Point(187, 47)
        Me.lblEBSBackfill.Name = "lblEBSBackfill"
        Me.lblEBSBackfill.Size = New System.Drawing.Size(68, 13)
        Me.lblEBSBackfill.TabIndex = 4
        Me.lblEBSBackfill.Text = "EBS Backfill:"
        '
        'lblMarshBackfill
        '
        Me.lblMarshBackfill.AutoSize = True
        Me.lblMarshBackfill.Location = New System.Drawing.Point(187, 19)
        Me.lblMarshBackfill.Name = "lblMarshBackfill"
        Me.lblMarshBackfill.Size = New System.Drawing.Size(76, 13)
        Me.lblMarshBackfill.TabIndex = 3
        Me.lblMarshBackfill.Text = "Marsh Backfill:"
        '
        'lblCut
        '
        Me.lblCut.AutoSize = True
        Me.lblCut.Location = New System.Drawing.Point(19, 80)
        Me.lblCut.Name = "lblCut"
        Me.lblCut.Size = New System.Drawing.Size(26, 13)
        Me.lblCut.TabIndex = 2
        Me.lblCut.Text = "Cut:"
        '
        'lblRock
        '
        Me.lblRock.AutoSize = True
        Me.lblRock.Location = New System.Drawing.Point(19, 50)
        Me.lblRock.Name = "lblRock"
        Me.lblRock.Size = New System.Drawing.Size(36, 13)
        Me.lblRock.TabIndex = 1
        Me.lblRock.Text = "Rock:"
        '
        'lblFill
        '
        Me.lblFill.AutoSize = True
        Me.lblFill.Location = New System.Drawing.Point(19, 22)
        Me.lblFill.Name = "lblFill"
        Me.lblFill.Size = New System.Drawing.Size(22, 13)
        Me.lblFill.TabIndex = 0
        Me.lblFill.Text = "Fill:"
        '
        'grpOutput
        '
        Me.grpOutput.Controls.Add(Me.txtWorksheet)
        Me.grpOutput.Controls.Add(Me.lblWorksheet)
        Me.grpOutput.Controls.Add(Me.ckAutoOpen)
        Me.grpOutput.Controls.Add(Me.txtReportFileName)
        Me.grpOutput.Controls.Add(Me.btnBrowse)
        Me.grpOutput.Controls.Add(Me.lblReportFilename)
        Me.grpOutput.Location = New System.Drawing.Point(15, 473)
        Me.grpOutput.Name = "grpOutput"
        Me.grpOutput.Size = New System.Drawing.Size(452, 81)
        Me.grpOutput.TabIndex = 41
        Me.grpOutput.TabStop = False
        Me.grpOutput.Text = "Output Earthwork Spreadsheet"
        '
        'txtWorksheet
        '
        Me.txtWorksheet.Location = New System.Drawing.Point(103, 39)
        Me.txtWorksheet.Name = "txtWorksheet"
        Me.txtWorksheet.Size = New System.Drawing.Size(223, 20)
        Me.txtWorksheet.TabIndex = 17
        '
        'lblWorksheet
        '
        Me.lblWorksheet.AutoSize = True
        Me.lblWorksheet.Location = New System.Drawing.Point(6, 42)
        Me.lblWorksheet.Name = "lblWorksheet"
        Me.lblWorksheet.Size = New System.Drawing.Size(93, 13)
        Me.lblWorksheet.TabIndex = 16
        Me.lblWorksheet.Text = "Worksheet Name:"
        '
        'ckAutoOpen
        '
        Me.ckAutoOpen.AutoSize = True
        Me.ckAutoOpen.Location = New System.Drawing.Point(65, 58)
        Me.ckAutoOpen.Name = "ckAutoOpen"
        Me.ckAutoOpen.Size = New System.Drawing.Size(186, 17)
        Me.ckAutoOpen.TabIndex = 14
        Me.ckAutoOpen.Text = "Auto open report upon completion"
        Me.ckAutoOpen.UseVisualStyleBackColor = True
        '
        'txtReportFileName
        '
        Me.txtReportFileName.Location = New System.Drawing.Point(65, 16)
        Me.txtReportFileName.Name = "txtReportFileName"
        Me.txtReportFileName.Size = New System.Drawing.Size(369, 20)
        Me.txtReportFileName.TabIndex = 13
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(357, 42)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(77, 23)
        Me.btnBrowse.TabIndex = 15
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'lblReportFilename
        '
        Me.lblReportFilename.AutoSize = True
        Me.lblReportFilename.Location = New System.Drawing.Point(6, 16)
        Me.lblReportFilename.Name = "lblReportFilename"
        Me.lblReportFilename.Size = New System.Drawing.Size(52, 13)
        Me.lblReportFilename.TabIndex = 12
        Me.lblReportFilename.Text = "Filename:"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(245, 568)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 23)
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(144, 568)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(95, 23)
        Me.btnCreate.TabIndex = 16
        Me.btnCreate.Text = "Create Report"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'grpInputExpress
        '
        Me.grpInputExpress.Controls.Add(Me.listXML)
        Me.grpInputExpress.Controls.Add(Me.btnBrowseXML)
        Me.grpInputExpress.Location = New System.Drawing.Point(15, 75)
        Me.grpInputExpress.Name = "grpInputExpress"
        Me.grpInputExpress.Size = New System.Drawing.Size(451, 164)
        Me.grpInputExpress.TabIndex = 46
        Me.grpInputExpress.TabStop = False
        Me.grpInputExpress.Text = "Input Quantities Report(s)"
        '
        'listXML
        '
        Me.listXML.FormattingEnabled = True
        Me.listXML.Location = New System.Drawing.Point(9, 19)
        Me.listXML.Name = "listXML"
        Me.listXML.Size = New System.Drawing.Size(424, 108)
        Me.listXML.Sorted = True
        Me.listXML.TabIndex = 0
        '
        'btnBrowseXML
        '
        Me.btnBrowseXML.Location = New System.Drawing.Point(184, 133)
        Me.btnBrowseXML.Name = "btnBrowseXML"
        Me.btnBrowseXML.Size = New System.Drawing.Size(77, 23)
        Me.btnBrowseXML.TabIndex = 1
        Me.btnBrowseXML.Text = "Browse..."
        Me.btnBrowseXML.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ckKeepOpen)
        Me.GroupBox1.Controls.Add(Me.radCustom)
        Me.GroupBox1.Controls.Add(Me.radExpress)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(451, 46)
        Me.GroupBox1.TabIndex = 47
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Detail Import Options"
        '
        'ckKeepOpen
        '
        Me.ckKeepOpen.AutoSize = True
        Me.ckKeepOpen.Location = New System.Drawing.Point(232, 19)
        Me.ckKeepOpen.Name = "ckKeepOpen"
        Me.ckKeepOpen.Size = New System.Drawing.Size(182, 17)
        Me.ckKeepOpen.TabIndex = 2
        Me.ckKeepOpen.Text = "Return to dialog upon completion"
        Me.ckKeepOpen.UseVisualStyleBackColor = True
        '
        'radCustom
        '
        Me.radCustom.AutoSize = True
        Me.radCustom.Location = New System.Drawing.Point(140, 19)
        Me.radCustom.Name = "radCustom"
        Me.radCustom.Size = New System.Drawing.Size(60, 17)
        Me.radCustom.TabIndex = 1
        Me.radCustom.TabStop = True
        Me.radCustom.Text = "Custom"
        Me.radCustom.UseVisualStyleBackColor = True
        '
        'radExpress
        '
        Me.radExpress.AutoSize = True
        Me.radExpress.Location = New System.Drawing.Point(48, 19)
        Me.radExpress.Name = "radExpress"
        Me.radExpress.Size = New System.Drawing.Size(62, 17)
        Me.radExpress.TabIndex = 0
        Me.radExpress.TabStop = True
        Me.radExpress.Text = "Express"
        Me.radExpress.UseVisualStyleBackColor = True
        '
        'grpInputCustom
        '
        Me.grpInputCustom.Controls.Add(Me.grpAlignment)
        Me.grpInputCustom.Controls.Add(Me.txtXML)
        Me.grpInputCustom.Controls.Add(Me.btnBrowseXML_Single)
        Me.grpInputCustom.Controls.Add(Me.Label1)
        Me.grpInputCustom.Location = New System.Drawing.Point(15, 64)
        Me.grpInputCustom.Name = "grpInputCustom"
        Me.grpInputCustom.Size = New System.Drawing.Size(451, 164)
        Me.grpInputCustom.TabIndex = 48
        Me.grpInputCustom.TabStop = False
        Me.grpInputCustom.Text = "Input Quantity Report"
        '
        'grpAlignment
        '
        Me.grpAlignment.Controls.Add(Me.lblAlignment)
        Me.grpAlignment.Controls.Add(Me.txtEnding)
        Me.grpAlignment.Controls.Add(Me.txtStarting)
        Me.grpAlignment.Controls.Add(Me.lblEnding)
        Me.grpAlignment.Controls.Add(Me.lblStarting)
        Me.grpAlignment.Location = New System.Drawing.Point(32, 69)
        Me.grpAlignment.Name = "grpAlignment"
        Me.grpAlignment.Size = New System.Drawing.Size(393, 85)
        Me.grpAlignment.TabIndex = 50
        Me.grpAlignment.TabStop = False
        Me.grpAlignment.Text = "Report Alignment"
        '
        'lblAlignment
        '
        Me.lblAlignment.AutoSize = True
        Me.lblAlignment.Location = New System.Drawing.Point(32, 25)
        Me.lblAlignment.Name = "lblAlignment"
        Me.lblAlignment.Size = New System.Drawing.Size(122, 13)
        Me.lblAlignment.TabIndex = 23
        Me.lblAlignment.Text = "Report Alignment Name:"
        '
        'txtEnding
        '
        Me.txtEnding.Location = New System.Drawing.Point(285, 56)
        Me.txtEnding.Name = "txtEnding"
        Me.txtEnding.Size = New System.Drawing.Size(80, 20)
        Me.txtEnding.TabIndex = 20
        '
        'txtStarting
        '
        Me.txtStarting.Location = New System.Drawing.Point(114, 56)
        Me.txtStarting.Name = "txtStarting"
        Me.txtStarting.Size = New System.Drawing.Size(80, 20)
        Me.txtStarting.TabIndex = 19
        '
        'lblEnding
        '
        Me.lblEnding.AutoSize = True
        Me.lblEnding.Location = New System.Drawing.Point(200, 56)
        Me.lblEnding.Name = "lblEnding"
        Me.lblEnding.Size = New System.Drawing.Size(79, 13)
        Me.lblEnding.TabIndex = 22
        Me.lblEnding.Text = "Ending Station:"
        '
        'lblStarting
        '
        Me.lblStarting.AutoSize = True
        Me.lblStarting.Location = New System.Drawing.Point(29, 56)
        Me.lblStarting.Name = "lblStarting"
        Me.lblStarting.Size = New System.Drawing.Size(82, 13)
        Me.lblStarting.TabIndex = 21
        Me.lblStarting.Text = "Starting Station:"
        '
        'txtXML
        '
        Me.txtXML.Location = New System.Drawing.Point(73, 14)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(369, 20)
        Me.txtXML.TabIndex = 17
        '
        'btnBrowseXML_Single
        '
        Me.btnBrowseXML_Single.Location = New System.Drawing.Point(365, 40)
        Me.btnBrowseXML_Single.Name = "btnBrowseXML_Single"
        Me.btnBrowseXML_Single.Size = New System.Drawing.Size(77, 23)
        Me.btnBrowseXML_Single.TabIndex = 18
        Me.btnBrowseXML_Single.Text = "Browse..."
        Me.btnBrowseXML_Single.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Filename:"
        '
        'grpMassOrdinate
        '
        Me.grpMassOrdinate.Controls.Add(Me.ckUseEBS)
        Me.grpMassOrdinate.Controls.Add(Me.ckUseMarsh)
        Me.grpMassOrdinate.Controls.Add(Me.ckBackfillEBS)
        Me.grpMassOrdinate.Controls.Add(Me.ckBackfillMarsh)
        Me.grpMassOrdinate.Location = New System.Drawing.Point(43, 395)
        Me.grpMassOrdinate.Name = "grpMassOrdinate"
        Me.grpMassOrdinate.Size = New System.Drawing.Size(393, 72)
        Me.grpMassOrdinate.TabIndex = 49
        Me.grpMassOrdinate.TabStop = False
        Me.grpMassOrdinate.Text = "Mass Ordinate Equation Considerations"
        '
        'ckUseEBS
        '
        Me.ckUseEBS.AutoSize = True
        Me.ckUseEBS.Location = New System.Drawing.Point(231, 45)
        Me.ckUseEBS.Name = "ckUseEBS"
        Me.ckUseEBS.Size = New System.Drawing.Size(95, 17)
        Me.ckUseEBS.TabIndex = 12
        Me.ckUseEBS.Text = "Use EBS in Fill"
        Me.ckUseEBS.UseVisualStyleBackColor = True
        '
        'ckUseMarsh
        '
        Me.ckUseMarsh.AutoSize = True
        Me.ckUseMarsh.Location = New System.Drawing.Point(231, 22)
        Me.ckUseMarsh.Name = "ckUseMarsh"
        Me.ckUseMarsh.Size = New System.Drawing.Size(103, 17)
        Me.ckUseMarsh.TabIndex = 11
        Me.ckUseMarsh.Text = "Use Marsh in Fill"
        Me.ckUseMarsh.UseVisualStyleBackColor = True
        '
        'ckBackfillEBS
        '
        Me.ckBackfillEBS.AutoSize = True
        Me.ckBackfillEBS.Location = New System.Drawing.Point(29, 45)
        Me.ckBackfillEBS.Name = "ckBackfillEBS"
        Me.ckBackfillEBS.Size = New System.Drawing.Size(150, 17)
        Me.ckBackfillEBS.TabIndex = 10
        Me.ckBackfillEBS.Text = "Backfill EBS with Common"
        Me.ckBackfillEBS.UseVisualStyleBackColor = True
        '
        'ckBackfillMarsh
        '
        Me.ckBackfillMarsh.AutoSize = True
        Me.ckBackfillMarsh.Location = New System.Drawing.Point(29, 22)
        Me.ckBackfillMarsh.Name = "ckBackfillMarsh"
        Me.ckBackfillMarsh.Size = New System.Drawing.Size(158, 17)
        Me.ckBackfillMarsh.TabIndex = 9
        Me.ckBackfillMarsh.Text = "Backfill Marsh with Common"
        Me.ckBackfillMarsh.UseVisualStyleBackColor = True
        '
        'frmEarthworkDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 603)
        Me.Controls.Add(Me.grpMassOrdinate)
        Me.Controls.Add(Me.grpInputCustom)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpInputExpress)
        Me.Controls.Add(Me.grpMaterial)
        Me.Controls.Add(Me.grpOutput)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreate)
        Me.Name = "frmEarthworkDetail"
        Me.Text = "Earthwork Details"
        Me.grpMaterial.ResumeLayout(False)
        Me.grpMaterial.PerformLayout()
        Me.grpOutput.ResumeLayout(False)
        Me.grpOutput.PerformLayout()
        Me.grpInputExpress.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpInputCustom.ResumeLayout(False)
        Me.grpInputCustom.PerformLayout()
        Me.grpAlignment.ResumeLayout(False)
        Me.grpAlignment.PerformLayout()
        Me.grpMassOrdinate.ResumeLayout(False)
        Me.grpMassOrdinate.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpMaterial As System.Windows.Forms.GroupBox
    Friend WithEvents txtReducedEBSFill As System.Windows.Forms.TextBox
    Friend WithEvents txtReducedMarshFill As System.Windows.Forms.TextBox
    Friend WithEvents txtEBSBackfill As System.Windows.Forms.TextBox
    Friend WithEvents txtMarshBackfill As System.Windows.Forms.TextBox
    Friend WithEvents txtCut As System.Windows.Forms.TextBox
    Friend WithEvents txtRock As System.Windows.Forms.TextBox
    Friend WithEvents txtFill As System.Windows.Forms.TextBox
    Friend WithEvents lblReducedEBSFill As System.Windows.Forms.Label
    Friend WithEvents lblReducedMarshFill As System.Windows.Forms.Label
    Friend WithEvents lblEBSBackfill As System.Windows.Forms.Label
    Friend WithEvents lblMarshBackfill As System.Windows.Forms.Label
    Friend WithEvents lblCut As System.Windows.Forms.Label
    Friend WithEvents lblRock As System.Windows.Forms.Label
    Friend WithEvents lblFill As System.Windows.Forms.Label
    Friend WithEvents grpOutput As System.Windows.Forms.GroupBox
    Friend WithEvents ckAutoOpen As System.Windows.Forms.CheckBox
    Friend WithEvents txtReportFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblReportFilename As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents grpInputExpress As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowseXML As System.Windows.Forms.Button
    Friend WithEvents listXML As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radCustom As System.Windows.Forms.RadioButton
    Friend WithEvents radExpress As System.Windows.Forms.RadioButton
    Friend WithEvents grpInputCustom As System.Windows.Forms.GroupBox
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseXML_Single As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpAlignment As System.Windows.Forms.GroupBox
    Friend WithEvents txtEnding As System.Windows.Forms.TextBox
    Friend WithEvents txtStarting As System.Windows.Forms.TextBox
    Friend WithEvents lblEnding As System.Windows.Forms.Label
    Friend WithEvents lblStarting As System.Windows.Forms.Label
    Friend WithEvents lblAlignment As System.Windows.Forms.Label
    Friend WithEvents txtWorksheet As System.Windows.Forms.TextBox
    Friend WithEvents lblWorksheet As System.Windows.Forms.Label
    Friend WithEvents ckKeepOpen As System.Windows.Forms.CheckBox
    Friend WithEvents grpMassOrdinate As System.Windows.Forms.GroupBox
    Friend WithEvents ckUseEBS As System.Windows.Forms.CheckBox
    Friend WithEvents ckUseMarsh As System.Windows.Forms.CheckBox
    Friend WithEvents ckBackfillEBS As System.Windows.Forms.CheckBox
    Friend WithEvents ckBackfillMarsh As System.Windows.Forms.CheckBox
End Class
