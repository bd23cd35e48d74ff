''' <summary>
''' Each command, started the way the host example starts it on the sample drawing, opens its
''' own dialog.
''' </summary>
Public Class CommandTests

    <Theory>
    <InlineData("EarthworkExpress", "frmEarthworkExpress")>
    <InlineData("EarthworkDetail", "frmEarthworkDetail")>
    <InlineData("EarthworkSummary", "frmEarthworkSummary")>
    Public Sub CommandOpensItsDialog(command As String, formName As String)
        Dim dlg = Drawing.RunCommand(command)
        Try
            Assert.Equal(formName, dlg.Name)
            Assert.True(dlg.Visible)
        Finally
            dlg.Close()
        End Try
    End Sub

End Class
