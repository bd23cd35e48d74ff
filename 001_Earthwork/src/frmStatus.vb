''' <summary>
''' Status dialog for a long-running job that runs on the UI thread. SetBar sizes the progress bar
''' and clears the labels and the cancel flag. Each UpdateBar call advances the bar one step, writes
''' a status block to myLog and pumps Windows messages. Pumping messages lets a Cancel click set
''' CancelProcess, which the running loop has to check itself.
''' </summary>
Public Class frmStatus

  Public CancelProcess As Boolean

  Private Sub frmStatus_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    pBar.Value = 0
    CancelProcess = False
    lblMajor.Text = ""
    lblMinor.Text = ""

  End Sub

  Public Sub SetBar(ByVal barInc As Integer, ByVal barMax As Integer)

    With pBar
      .Minimum = 0
      .Maximum = barMax
      .Value = 0
      .Step = barInc
    End With

    lblMajor.Text = ""
    lblMinor.Text = ""

    CancelProcess = False

  End Sub

  Public Sub UpdateBar(ByVal strMajor As String, ByVal strMinor As String)

    lblMajor.Text = strMajor
    lblMinor.Text = strMinor

    ' Any exception from stepping is swallowed, so the log entry, repaint and message pump still
    ' run.
    Try
      pBar.PerformStep()
    Catch
    Finally
      With myLog
        .WriteLine("")
        .WriteLine("-----------------------------------------------------------------------------------------------------------")
        .WriteLine("Status Update")
        .WriteLine("" & vbTab & strMajor & " - " & strMinor & " - " & GetPercentComplete().ToString & "%")
        .WriteLine("-----------------------------------------------------------------------------------------------------------")
        .WriteLine("")
      End With
      Me.Refresh()
      Application.DoEvents()
    End Try
  End Sub

  Private Function GetPercentComplete() As Integer

    ' The / operator divides as Double before rounding: Value 3 with Maximum 8 gives 37.5, which
    ' CInt rounds to the even 38.
    GetPercentComplete = CInt(pBar.Value / pBar.Maximum * 100)

  End Function

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click

    CancelProcess = True

  End Sub

End Class
