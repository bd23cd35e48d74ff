<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEarthworkSummary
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
	Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
	Me.grpInputExpress = New System.Windows.Forms.GroupBox
	Me.txtDivisions = New System.Windows.Forms.TextBox
	Me.lblDivisions = New System.Windows.Forms.Label
	Me.radSeparate = New System.Windows.Forms.RadioButton
	Me.radAllToOne = New System.Windows.Forms.RadioButton
	Me.grpMassOrdinate = New System.Windows.Forms.GroupBox
	Me.ckUseEBS = New System.Windows.Forms.CheckBox
	Me.ckUseMarsh = New System.Windows.Forms.CheckBox
	Me.ckBackfillEBS = New System.Windows.Forms.CheckBox
	Me.ckBackfillMarsh = New System.Windows.Forms.CheckBox
	Me.grpMaterial = New System.Windows.Forms.GroupBox
	Me.txtReducedEBSFill = New System.Windows.Forms.TextBox
	Me.txtReducedMarshFill = New System.Windows.Forms.TextBox
	Me.txtEBSBackfill = New System.Windows.Forms.TextBox
	Me.txtMarshBackfill = New System.Windows.Forms.TextBox
	Me.txtCut = New System.Windows.Forms.TextBox
	Me.txtRock = New System.Windows.Forms.TextBox
	Me.txtFill = New System.Windows.Forms.TextBox
	Me.lblReducedEBSFill = New System.Windows.Forms.Label
	Me.lblReducedMarshFill = New System.Windows.Forms.Label
	Me.lblEBSBackfill = New System.Windows.Forms.Label
	Me.lblMarshBackfill = New System.Windows.Forms.Label
	Me.lblCut = New System.Windows.Forms.Label
	Me.lblRock = New System.Windows.Forms.Label
	Me.lblFill = New System.Windows.Forms.Label
	Me.grpOutput = New System.Windows.Forms.GroupBox
	Me.ckAutoOpen = New System.Windows.Forms.CheckBox
	Me.txtReportFileName = New System.Windows.Forms.TextBox
	Me.btnBrowse = New System.Windows.Forms.Button
	Me.lblReportFilename = New System.Windows.Forms.Label
	Me.btnCancel = New System.Windows.Forms.Button
	Me.btnCreate = New System.Windows.Forms.Button
	Me.GroupBox2 = New System.Windows.Forms.GroupBox
	Me.radCustom = New System.Windows.Forms.RadioButton
	Me.radExpress = New System.Windows.Forms.RadioButton
	Me.grpInputExpress.SuspendLayout()
	Me.grpMassOrdinate.SuspendLayout()
	Me.grpMaterial.SuspendLayout()
	Me.grpOutput.SuspendLayout()
	Me.GroupBox2.SuspendLayout()
	Me.SuspendLayout()
	'
	'OpenFileDialog1
	'
	Me.OpenFileDialog1.FileName = "OpenFileDialog1"
	'
	'grpInputExpress
	'
	Me.grpInputExpress.Controls.Add(Me.txtDivisions)
	Me.grpInputExpress.Controls.Add(Me.lblDivisions)
	Me.grpInputExpress.Controls.Add(Me.radSeparate)
	Me.grpInputExpress.Controls.Add(Me.radAllToOne)
	Me.grpInputExpress.Location = New System.Drawing.Point(33, 77)
	Me.grpInputExpress.Name = "grpInputExpress"
	Me.grpInputExpress.Size = New System.Drawing.Size(452, 46)
	Me.grpInputExpress.TabIndex = 53
	Me.grpInputExpress.TabStop = False
	Me.grpInputExpress.Text = "Summary Sheet Divisions"
	'
	'txtDivisions
	'
	Me.txtDivisions.Location = New System.Drawing.Point(283, 18)
	Me.txtDivisions.Name = "txtDivisions"
	Me.txtDivisions.Size = New System.Drawing.Size(35, 20)
	Me.txtDivisions.TabIndex = 3
	'
	'lblDivisions
	'
	Me.lblDivisions.AutoSize = True
	Me.lblDivisions.Location = New System.Drawing.Point(135, 21)
	Me.lblDivisions.Name = "lblDivisions"
	Me.lblDivisions.Size = New System.Drawing.Size(142, 13)
	Me.lblDivisions.TabIndex = 2
	Me.lblDivisions.Text = "Number of Divisions (6 Max):"
	'
	'radSeparate
	'
	Me.radSeparate.AutoSize = True
	Me.radSeparate.Location = New System.Drawing.Point(248, 19)
	Me.radSeparate.Name = "radSeparate"
	Me.radSeparate.Size = New System.Drawing.Size(165, 17)
	Me.radSeparate.TabIndex = 1
	Me.radSeparate.TabStop = True
	Me.radSeparate.Text = "Each Detail in its own division"
	Me.radSeparate.UseVisualStyleBackColor = True
	'
	'radAllToOne
	'
	Me.radAllToOne.AutoSize = True
	Me.radAllToOne.Location = New System.Drawing.Point(29, 19)
	Me.radAllToOne.Name = "radAllToOne"
	Me.radAllToOne.Size = New System.Drawing.Size(142, 17)
	Me.radAllToOne.TabIndex = 0
	Me.radAllToOne.TabStop = True
	Me.radAllToOne.Text = "All Details to one division"
	Me.radAllToOne.UseVisualStyleBackColor = True
	'
	'grpMassOrdinate
	'
	Me.grpMassOrdinate.Controls.Add(Me.ckUseEBS)
	Me.grpMassOrdinate.Controls.Add(Me.ckUseMarsh)
	Me.grpMassOrdinate.Controls.Add(Me.ckBackfillEBS)
	Me.grpMassOrdinate.Controls.Add(Me.ckBackfillMarsh)
	Me.grpMassOrdinate.Location = New System.Drawing.Point(62, 279)
	Me.grpMassOrdinate.Name = "grpMassOrdinate"
	Me.grpMassOrdinate.Size = New System.Drawing.Size(393, 72)
	Me.grpMassOrdinate.TabIndex = 52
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
	Me.grpMaterial.Location = New System.Drawing.Point(62, 129)
	Me.grpMaterial.Name = "grpMaterial"
	Me.grpMaterial.Size = New System.Drawing.Size(393, 144)
	Me.grpMaterial.TabIndex = 51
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
	Me.grpOutput.Controls.Add(Me.ckAutoOpen)
	Me.grpOutput.Controls.Add(Me.txtReportFileName)
	Me.grpOutput.Controls.Add(Me.btnBrowse)
	Me.grpOutput.Controls.Add(Me.lblReportFilename)
	Me.grpOutput.Location = New System.Drawing.Point(33, 357)
	Me.grpOutput.Name = "grpOutput"
	Me.grpOutput.Size = New System.Drawing.Size(452, 81)
	Me.grpOutput.TabIndex = 50
	Me.grpOutput.TabStop = False
	Me.grpOutput.Text = "Earthwork Spreadsheet"
	'
	'ckAutoOpen
	'
	Me.ckAutoOpen.AutoSize = True
	Me.ckAutoOpen.Location = New System.Drawing.Point(65, 42)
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
	Me.btnCancel.Location = New System.Drawing.Point(264, 444)
	Me.btnCancel.Name = "btnCancel"
	Me.btnCancel.Size = New System.Drawing.Size(95, 23)
	Me.btnCancel.TabIndex = 49
	Me.btnCancel.Text = "Cancel"
	Me.btnCancel.UseVisualStyleBackColor = True
	'
	'btnCreate
	'
	Me.btnCreate.Location = New System.Drawing.Point(163, 444)
	Me.btnCreate.Name = "btnCreate"
	Me.btnCreate.Size = New System.Drawing.Size(95, 23)
	Me.btnCreate.TabIndex = 48
	Me.btnCreate.Text = "Create Report"
	Me.btnCreate.UseVisualStyleBackColor = True
	'
	'GroupBox2
	'
	Me.GroupBox2.Controls.Add(Me.radCustom)
	Me.GroupBox2.Controls.Add(Me.radExpress)
	Me.GroupBox2.Location = New System.Drawing.Point(163, 12)
	Me.GroupBox2.Name = "GroupBox2"
	Me.GroupBox2.Size = New System.Drawing.Size(196, 46)
	Me.GroupBox2.TabIndex = 54
	Me.GroupBox2.TabStop = False
	Me.GroupBox2.Text = "Summary Sheet Options"
	'
	'radCustom
	'
	Me.radCustom.AutoSize = True
	Me.radCustom.Location = New System.Drawing.Point(118, 19)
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
	Me.radExpress.Location = New System.Drawing.Point(21, 19)
	Me.radExpress.Name = "radExpress"
	Me.radExpress.Size = New System.Drawing.Size(65, 17)
	Me.radExpress.TabIndex = 0
	Me.radExpress.TabStop = True
	Me.radExpress.Text = "Express "
	Me.radExpress.UseVisualStyleBackColor = True
	'
	'frmEarthworkSummary
	'
	Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
	Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
	Me.ClientSize = New System.Drawing.Size(519, 480)
	Me.Controls.Add(Me.GroupBox2)
	Me.Controls.Add(Me.grpInputExpress)
	Me.Controls.Add(Me.grpMassOrdinate)
	Me.Controls.Add(Me.grpMaterial)
	Me.Controls.Add(Me.grpOutput)
	Me.Controls.Add(Me.btnCancel)
	Me.Controls.Add(Me.btnCreate)
	Me.Name = "frmEarthworkSummary"
	Me.Text = "frmEarthworkSummary"
	Me.grpInputExpress.ResumeLayout(False)
	Me.grpInputExpress.PerformLayout
	Me.grpMassOrdinate.ResumeLayout(False)
	Me.grpMassOrdinate.PerformLayout
	Me.grpMaterial.ResumeLayout(False)
	Me.grpMaterial.PerformLayout
	Me.grpOutput.ResumeLayout(False)
	Me.grpOutput.PerformLayout
	Me.GroupBox2.ResumeLayout(False)
	Me.GroupBox2.PerformLayout
	Me.ResumeLayout(False)

End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents grpInputExpress As System.Windows.Forms.GroupBox
    Friend WithEvents radSeparate As System.Windows.Forms.RadioButton
    Friend WithEvents radAllToOne As System.Windows.Forms.RadioButton
    Friend WithEvents grpMassOrdinate As System.Windows.Forms.GroupBox
    Friend WithEvents ckUseEBS As System.Windows.Forms.CheckBox
    Friend WithEvents ckUseMarsh As System.Windows.Forms.CheckBox
    Friend WithEvents ckBackfillEBS As System.Windows.Forms.CheckBox
    Friend WithEvents ckBackfillMarsh As System.Windows.Forms.CheckBox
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
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents radCustom As System.Windows.Forms.RadioButton
    Friend WithEvents radExpress As System.Windows.Forms.RadioButton
    Friend WithEvents txtDivisions As System.Windows.Forms.TextBox
    Friend WithEvents lblDivisions As System.Windows.Forms.Label
End Class
