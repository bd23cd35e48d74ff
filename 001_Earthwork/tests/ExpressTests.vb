Imports ClosedXML.Excel

''' <summary>
''' EarthworkExpress (E1): two quantity reports on the sample drawing's alignment give a workbook
''' with a detail sheet per report and the summary, checked against volumes worked out by hand
''' (average-end areas times distance / 27, with the default factors).
''' </summary>
Public Class ExpressTests

    Private Function Express(folder As String, fileName As String, Optional factor As String = "1") As List(Of String)
        Dim dlg = Drawing.RunCommand("EarthworkExpress")
        Dim list = Find(Of ListBox)(dlg, "listXML")
        list.Items.Add(DataFile("ReportA.xml"))
        list.Items.Add(DataFile("ReportB.xml"))
        Find(Of TextBox)(dlg, "txtReportFileName").Text = If(fileName = "", "", Path.Combine(folder, fileName))
        Find(Of TextBox)(dlg, "txtCut").Text = factor
        Find(Of CheckBox)(dlg, "ckAutoOpen").Checked = False
        Find(Of RadioButton)(dlg, "radSeparate").Checked = True
        Dim shown = Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick())
        If Not dlg.IsDisposed Then Find(Of Button)(dlg, "btnCancel").PerformClick()
        Return shown
    End Function

    <Fact>
    Public Sub CreateWritesDetailSheetsAndSummary()
        Dim folder = NewFolder()
        Dim shown = Express(folder, "Earthwork.xlsx")
        Assert.Empty(shown)
        Assert.True(Application.OpenForms.Count = 0, "the command ends")

        Using wb As New XLWorkbook(Path.Combine(folder, "Earthwork.xlsx"))
            Dim a = wb.Worksheet("ReportA.xml")
            Assert.Equal("00+00(1)", a.Cell("A6").GetString())
            Assert.Equal(1.0, a.Cell("P4").GetDouble())
            Assert.Equal(25000 / 27, a.Cell("J12").GetDouble(), 6)   ' total cut, three rows below the data
            Assert.Equal(9875 / 27, a.Cell("W8").GetDouble(), 6)     ' mass ordinate, cumulative
            Dim b = wb.Worksheet("ReportB.xml")
            Assert.Equal("11+00(2)", b.Cell("A6").GetString())
            Assert.Equal("12+00(2)", b.Cell("A7").GetString())

            Dim s = wb.Worksheet("EarthworkSummary")
            Assert.Equal("ReportA.xml", s.Cell("A4").GetString())
            Assert.Equal("00+00(1)/02+00(1)", s.Cell("B4").GetString())
            Assert.Equal(25000 / 27, s.Cell("D4").GetDouble(), 6)
            Assert.Equal(2500 / 27, s.Cell("E4").GetDouble(), 6)
            Assert.Equal(13125 / 27, s.Cell("P4").GetDouble(), 6)
            Assert.Equal(15125 / 27, s.Cell("Q4").GetDouble(), 6)
            Assert.Equal("Division 1 Subtotal", s.Cell("A5").GetString())
            Assert.Equal("ReportB.xml", s.Cell("A8").GetString())
            Assert.Equal(1250 / 27, s.Cell("Q8").GetDouble(), 6)
            Assert.Equal("Division 2 Subtotal", s.Cell("A9").GetString())
            Assert.Equal(16375 / 27, s.Cell("Q12").GetDouble(), 6)
            Assert.Equal(16375 / 27, s.Cell("R12").GetDouble(), 6)
            Assert.Equal(30000 / 27 + 2500 / 27, s.Cell("E13").GetDouble(), 6)
        End Using
        Assert.NotEmpty(Directory.GetFiles(Path.GetTempPath(), "Earthwork_*.log"))
    End Sub

    <Fact>
    Public Sub EmptyOutputNameAndNonNumericFactorAreRefused()
        Dim folder = NewFolder()
        Assert.Equal({"No Output Earthwork Spreadsheet file name entered"}, Express(folder, ""))
        Assert.Equal({"Cut expansion factor must be a number"}, Express(folder, "E.xlsx", "x"))
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

End Class
