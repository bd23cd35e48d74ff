<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDivisions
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnPrevious = New System.Windows.Forms.Button()
        Me.grpDivision1 = New System.Windows.Forms.GroupBox()
        Me.grpWorksheets = New System.Windows.Forms.GroupBox()
        Me.listWorksheets1 = New System.Windows.Forms.ListBox()
        Me.grpDivision2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.listWorksheets2 = New System.Windows.Forms.ListBox()
        Me.grpDivision4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.listWorksheets4 = New System.Windows.Forms.ListBox()
        Me.grpDivision5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.listWorksheets5 = New System.Windows.Forms.ListBox()
        Me.grpDivision3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.listWorksheets3 = New System.Windows.Forms.ListBox()
        Me.grpDivision6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.listWorksheets6 = New System.Windows.Forms.ListBox()
        Me.grpDivision1.SuspendLayout()
        Me.grpWorksheets.SuspendLayout()
        Me.grpDivision2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpDivision4.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.grpDivision5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.grpDivision3.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.grpDivision6.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(209, 515)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 23)
        Me.btnCancel.TabIndex = 52
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(310, 515)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(95, 23)
        Me.btnCreate.TabIndex = 51
        Me.btnCreate.Text = "Create Report"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'btnPrevious
        '
        Me.btnPrevious.Location = New System.Drawing.Point(108, 515)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(95, 23)
        Me.btnPrevious.TabIndex = 53
        Me.btnPrevious.Text = "< Previous"
        Me.btnPrevious.UseVisualStyleBackColor = True
        '
        'grpDivision1
        '
        Me.grpDivision1.Controls.Add(Me.grpWorksheets)
        Me.grpDivision1.Location = New System.Drawing.Point(12, 12)
        Me.grpDivision1.Name = "grpDivision1"
        Me.grpDivision1.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision1.TabIndex = 54
        Me.grpDivision1.TabStop = False
        Me.grpDivision1.Text = "Division 1"
        '
        'grpWorksheets
        '
        Me.grpWorksheets.Controls.Add(Me.listWorksheets1)
        Me.grpWorksheets.Location = New System.Drawing.Point(15, 19)
        Me.grpWorksheets.Name = "grpWorksheets"
        Me.grpWorksheets.Size = New System.Drawing.Size(220, 124)
        Me.grpWorksheets.TabIndex = 2
        Me.grpWorksheets.TabStop = False
        Me.grpWorksheets.Text = "Select Worksheet(s)"
        '
        'listWorksheets1
        '
        Me.listWorksheets1.FormattingEnabled = True
        Me.listWorksheets1.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets1.Name = "listWorksheets1"
        Me.listWorksheets1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets1.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets1.TabIndex = 1
        '
        'grpDivision2
        '
        Me.grpDivision2.Controls.Add(Me.GroupBox2)
        Me.grpDivision2.Location = New System.Drawing.Point(263, 12)
        Me.grpDivision2.Name = "grpDivision2"
        Me.grpDivision2.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision2.TabIndex = 55
        Me.grpDivision2.TabStop = False
        Me.grpDivision2.Text = "Division 2"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.listWorksheets2)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(216, 124)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select Worksheet(s)"
        '
        'listWorksheets2
        '
        Me.listWorksheets2.FormattingEnabled = True
        Me.listWorksheets2.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets2.Name = "listWorksheets2"
        Me.listWorksheets2.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets2.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets2.TabIndex = 1
        '
        'grpDivision4
        '
        Me.grpDivision4.Controls.Add(Me.GroupBox4)
        Me.grpDivision4.Location = New System.Drawing.Point(263, 176)
        Me.grpDivision4.Name = "grpDivision4"
        Me.grpDivision4.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision4.TabIndex = 56
        Me.grpDivision4.TabStop = False
        Me.grpDivision4.Text = "Division 4"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.listWorksheets4)
        Me.GroupBox4.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(216, 124)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Select Worksheet(s)"
        '
        'listWorksheets4
        '
        Me.listWorksheets4.FormattingEnabled = True
        Me.listWorksheets4.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets4.Name = "listWorksheets4"
        Me.listWorksheets4.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets4.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets4.TabIndex = 1
        '
        'grpDivision5
        '
        Me.grpDivision5.Controls.Add(Me.GroupBox6)
        Me.grpDivision5.Location = New System.Drawing.Point(12, 340)
        Me.grpDivision5.Name = "grpDivision5"
        Me.grpDivision5.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision5.TabIndex = 57
        Me.grpDivision5.TabStop = False
        Me.grpDivision5.Text = "Division 5"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.listWorksheets5)
        Me.GroupBox6.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(216, 124)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Select Worksheet(s)"
        '
        'listWorksheets5
        '
        Me.listWorksheets5.FormattingEnabled = True
        Me.listWorksheets5.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets5.Name = "listWorksheets5"
        Me.listWorksheets5.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets5.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets5.TabIndex = 1
        '
        'grpDivision3
        '
        Me.grpDivision3.Controls.Add(Me.GroupBox8)
        Me.grpDivision3.Location = New System.Drawing.Point(12, 176)
        Me.grpDivision3.Name = "grpDivision3"
        Me.grpDivision3.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision3.TabIndex = 58
        Me.grpDivision3.TabStop = False
        Me.grpDivision3.Text = "Division 3"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.listWorksheets3)
        Me.GroupBox8.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(216, 124)
        Me.GroupBox8.TabIndex = 2
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Select Worksheet(s)"
        '
        'listWorksheets3
        '
        Me.listWorksheets3.FormattingEnabled = True
        Me.listWorksheets3.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets3.Name = "listWorksheets3"
        Me.listWorksheets3.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets3.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets3.TabIndex = 1
        '
        'grpDivision6
        '
        Me.grpDivision6.Controls.Add(Me.GroupBox10)
        Me.grpDivision6.Location = New System.Drawing.Point(263, 340)
        Me.grpDivision6.Name = "grpDivision6"
        Me.grpDivision6.Size = New System.Drawing.Size(245, 158)
        Me.grpDivision6.TabIndex = 59
        Me.grpDivision6.TabStop = False
        Me.grpDivision6.Text = "Division 6"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.listWorksheets6)
        Me.GroupBox10.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(216, 124)
        Me.GroupBox10.TabIndex = 2
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Select Worksheet(s)"
        '
        'listWorksheets6
        '
        Me.listWorksheets6.FormattingEnabled = True
        Me.listWorksheets6.Location = New System.Drawing.Point(6, 19)
        Me.listWorksheets6.Name = "listWorksheets6"
        Me.listWorksheets6.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listWorksheets6.Size = New System.Drawing.Size(200, 95)
        Me.listWorksheets6.TabIndex = 1
        '
        'frmDivisions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(522, 558)
        Me.Controls.Add(Me.grpDivision6)
        Me.Controls.Add(Me.grpDivision3)
        Me.Controls.Add(Me.grpDivision5)
        Me.Controls.Add(Me.grpDivision4)
        Me.Controls.Add(Me.grpDivision2)
        Me.Controls.Add(Me.grpDivision1)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreate)
        Me.Name = "frmDivisions"
        Me.Text = "frmDivisions"
        Me.grpDivision1.ResumeLayout(False)
        Me.grpWorksheets.ResumeLayout(False)
        Me.grpDivision2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.grpDivision4.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.grpDivision5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.grpDivision3.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.grpDivision6.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents grpDivision1 As System.Windows.Forms.GroupBox
    Friend WithEvents grpWorksheets As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets1 As System.Windows.Forms.ListBox
    Friend WithEvents grpDivision2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets2 As System.Windows.Forms.ListBox
    Friend WithEvents grpDivision4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets4 As System.Windows.Forms.ListBox
    Friend WithEvents grpDivision5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets5 As System.Windows.Forms.ListBox
    Friend WithEvents grpDivision3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets3 As System.Windows.Forms.ListBox
    Friend WithEvents grpDivision6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents listWorksheets6 As System.Windows.Forms.ListBox
End Class
