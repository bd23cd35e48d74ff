<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatus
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
    Me.pBar = New System.Windows.Forms.ProgressBar()
    Me.lblMajor = New System.Windows.Forms.Label()
    Me.lblMinor = New System.Windows.Forms.Label()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'pBar
    '
    Me.pBar.Location = New System.Drawing.Point(12, 60)
    Me.pBar.Name = "pBar"
    Me.pBar.Size = New System.Drawing.Size(314, 19)
    Me.pBar.TabIndex = 0
    '
    'lblMajor
    '
    Me.lblMajor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMajor.Location = New System.Drawing.Point(12, 9)
    Me.lblMajor.Name = "lblMajor"
    Me.lblMajor.Size = New System.Drawing.Size(314, 15)
    Me.lblMajor.TabIndex = 1
    Me.lblMajor.Text = "lblMajor"
    Me.lblMajor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'lblMinor
    '
    Me.lblMinor.Location = New System.Drawing.Point(12, 35)
    Me.lblMinor.Name = "lblMinor"
    Me.lblMinor.Size = New System.Drawing.Size(314, 13)
    Me.lblMinor.TabIndex = 2
    Me.lblMinor.Text = "lblMinor"
    Me.lblMinor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'btnCancel
    '
    Me.btnCancel.Location = New System.Drawing.Point(126, 85)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(89, 20)
    Me.btnCancel.TabIndex = 3
    Me.btnCancel.Text = "Cancel"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'frmStatus
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(338, 117)
    Me.Controls.Add(Me.pBar)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.lblMinor)
    Me.Controls.Add(Me.lblMajor)
    Me.Name = "frmStatus"
    Me.Text = "Processing Status"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pBar As System.Windows.Forms.ProgressBar
  Friend WithEvents lblMajor As System.Windows.Forms.Label
  Friend WithEvents lblMinor As System.Windows.Forms.Label
  Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
