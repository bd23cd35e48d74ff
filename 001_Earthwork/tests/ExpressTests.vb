Imports ClosedXML.Excel

''' <summary>
''' EarthworkExpress (E1): two quantity reports on the sample drawing's alignment give a workbook
''' with a detail sheet per report and the summary, checked against volumes worked out by hand
''' (average-end areas times distance / 27, with the default factors).
''' </summary>
Public Class ExpressTests

    <Fact>
    Public Sub CreateWritesDetailSheetsAndSummary()
        Dim folder = NewFolder()
        ' The helper selects separate divisions and a cut factor of 1, then cancels any dialog
        ' still open.
        Dim shown = Express(Path.Combine(folder, "Earthwork.xlsx"), {"ReportA.xml", "ReportB.xml"})
        Assert.Empty(shown)
        ' No forms remain open: the command closed its dialog, and no message box is left.
        Assert.True(Application.OpenForms.Count = 0, "the command ends")

        Using wb As New XLWorkbook(Path.Combine(folder, "Earthwork.xlsx"))
            Dim a = wb.Worksheet("ReportA.xml")
            ' Data rows start at row 6. The section is appended because the sample alignment has
            ' an equation.
            Assert.Equal("00+00(1)", a.Cell("A6").GetString())
            ' P4 carries the factor typed into the cut box.
            Assert.Equal(1.0, a.Cell("P4").GetDouble())
            Assert.Equal(25000 / 27, a.Cell("J12").GetDouble(), 6)   ' total cut, three rows below the data
            ' The mass ordinate in W is cumulative, so row 8 already includes the two intervals
            ' before it.
            Assert.Equal(9875 / 27, a.Cell("W8").GetDouble(), 6)     ' mass ordinate, cumulative
            Dim b = wb.Worksheet("ReportB.xml")
            Assert.Equal("11+00(2)", b.Cell("A6").GetString())
            Assert.Equal("12+00(2)", b.Cell("A7").GetString())

            Dim s = wb.Worksheet("EarthworkSummary")
            Assert.Equal("ReportA.xml", s.Cell("A4").GetString())
            ' B shows the report's first and last stations, joined by a slash.
            Assert.Equal("00+00(1)/02+00(1)", s.Cell("B4").GetString())
            Assert.Equal(25000 / 27, s.Cell("D4").GetDouble(), 6)
            Assert.Equal(2500 / 27, s.Cell("E4").GetDouble(), 6)
            Assert.Equal(13125 / 27, s.Cell("P4").GetDouble(), 6)
            Assert.Equal(15125 / 27, s.Cell("Q4").GetDouble(), 6)
            ' With separate divisions, each report's subtotal sits on the row after it, and a new
            ' division heading follows.
            Assert.Equal("Division 1 Subtotal", s.Cell("A5").GetString())
            Assert.Equal("ReportB.xml", s.Cell("A8").GetString())
            Assert.Equal(1250 / 27, s.Cell("Q8").GetDouble(), 6)
            Assert.Equal("Division 2 Subtotal", s.Cell("A9").GetString())
            ' The totals begin three rows below the last subtotal. Q adds the mass ordinates,
            ' 15125 + 1250 = 16375.
            Assert.Equal(16375 / 27, s.Cell("Q12").GetDouble(), 6)
            Assert.Equal(16375 / 27, s.Cell("R12").GetDouble(), 6)
            Assert.Equal(30000 / 27 + 2500 / 27, s.Cell("E13").GetDouble(), 6)
        End Using
        ' A log file is left in the temp folder, whose path the helper also sets into TEMP.
        Assert.NotEmpty(Directory.GetFiles(Path.GetTempPath(), "Earthwork_*.log"))
    End Sub

    <Fact>
    Public Sub EmptyOutputNameAndNonNumericFactorAreRefused()
        Dim folder = NewFolder()
        Assert.Equal({"No Output Earthwork Spreadsheet file name entered"}, Express("", {"ReportA.xml"}))
        Assert.Equal({"Cut expansion factor must be a number"}, Express(Path.Combine(folder, "E.xlsx"), {"ReportA.xml"}, "x"))
        ' Both refusals happen before anything is written, so the folder stays empty.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

End Class
