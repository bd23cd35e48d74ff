Imports ClosedXML.Excel
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' EarthworkDetail (E2) in custom and express mode, the station conversions across the sample
''' alignment's equation (raw 5+00 is station 10+00 of section 2), and the drawing events (E4),
''' which refresh the detail dialog and leave the other dialogs alone.
''' </summary>
Public Class DetailTests

    ''' <summary>
    ''' The report box's focus loss is raised through reflection, because OnLostFocus is protected.
    ''' It is looked up through the form's type, but it is declared on Control, so invoking it on
    ''' the text box runs the box's own handlers.
    ''' </summary>
    Private Shared Sub ReadReport(dlg As Form, report As String)
        Find(Of RadioButton)(dlg, "radCustom").Checked = True
        Dim xml = Find(Of TextBox)(dlg, "txtXML")
        xml.Text = report
        ' Leaving the report box reads the report's alignment, as when the user tabs out of it.
        dlg.GetType().GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(xml, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub CustomModeWritesOnlyTheTypedStationRange()
        Dim folder = NewFolder()
        Dim dlg = Drawing.RunCommand("EarthworkDetail")
        Try
            ReadReport(dlg, DataFile("ReportC.xml"))
            ' Reading ReportC fills the alignment label and the full station range of the report.
            ' That range runs from section 1 across the equation into section 2.
            Assert.Equal("Report Alignment Name: Centerline", Find(Of Label)(dlg, "lblAlignment").Text)
            Assert.Equal("04+00(1)", Find(Of TextBox)(dlg, "txtStarting").Text)
            Assert.Equal("16+00(2)", Find(Of TextBox)(dlg, "txtEnding").Text)

            ' The typed range crosses the equation. 04+50(1) is raw 450, and 10+50(2) is raw 550,
            ' since raw 500 is 10+00(2).
            Find(Of TextBox)(dlg, "txtStarting").Text = "04+50(1)"
            Find(Of TextBox)(dlg, "txtEnding").Text = "10+50(2)"
            Find(Of TextBox)(dlg, "txtWorksheet").Text = "Custom"
            Find(Of TextBox)(dlg, "txtReportFileName").Text = Path.Combine(folder, "Detail.xlsx")
            Find(Of CheckBox)(dlg, "ckAutoOpen").Checked = False
            Find(Of CheckBox)(dlg, "ckKeepOpen").Checked = True
            Assert.Empty(Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick()))
            Assert.True(dlg.Visible, "keep dialog open brings the dialog back")

            Using wb As New XLWorkbook(Path.Combine(folder, "Detail.xlsx"))
                Dim ws = wb.Worksheet("Custom")
                ' The rows are the typed start, the equation station, then the typed end, followed
                ' by an empty row. Sections outside the range are not written.
                Assert.Equal({"04+50(1)", "10+00(2)", "10+50(2)", ""}, {6, 7, 8, 9}.Select(Function(r) ws.Cell(r, 1).GetString()))
                ' Cut is split over the two intervals, 10+00(2) and 10+50(2). Only their sum is
                ' pinned.
                Assert.Equal(4000 / 27, ws.Cell("J7").GetDouble() + ws.Cell("J8").GetDouble(), 6)
                Assert.Equal(6000 / 27, ws.Cell("L7").GetDouble() + ws.Cell("L8").GetDouble(), 6)
            End Using

            ' An empty worksheet name is refused.
            Find(Of TextBox)(dlg, "txtWorksheet").Text = ""
            Assert.Equal({"No Output Spreadsheet Worksheet name entered"}, Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick()))
        Finally
            ' Cancelling in the Finally ends the command even when an assertion fails, so the next
            ' test starts without a stray dialog.
            Cancel(dlg)
        End Try
    End Sub

    <Fact>
    Public Sub ExpressModeWritesASheetPerReport()
        Dim folder = NewFolder()
        Dim dlg = Drawing.RunCommand("EarthworkDetail")
        Try
            ' In express mode, every report in the list gets its own worksheet, named after the
            ' report file.
            Find(Of RadioButton)(dlg, "radExpress").Checked = True
            Find(Of ListBox)(dlg, "listXML").Items.AddRange({DataFile("ReportA.xml"), DataFile("ReportB.xml")})
            Find(Of TextBox)(dlg, "txtReportFileName").Text = Path.Combine(folder, "Express.xlsx")
            Find(Of CheckBox)(dlg, "ckAutoOpen").Checked = False
            Find(Of CheckBox)(dlg, "ckKeepOpen").Checked = False
            Assert.Empty(Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick()))
            ' With keep-open cleared, Create closes and disposes the dialog.
            Assert.True(dlg.IsDisposed, "without keep dialog open the command ends")
            Using wb As New XLWorkbook(Path.Combine(folder, "Express.xlsx"))
                ' The names are sorted on both sides because only the set of sheets is pinned. The
                ' two template sheets remain beside the report sheets.
                Assert.Equal({"Template-Detail", "ReportA.xml", "ReportB.xml", "Template-Summary"}.OrderBy(Function(n) n),
                             wb.Worksheets.Select(Function(w) w.Name).OrderBy(Function(n) n))
                ' The first interval of ReportB holds its whole cut, 5000 cubic feet, which is
                ' 5000/27 cubic yards.
                Assert.Equal(5000 / 27, wb.Worksheet("ReportB.xml").Cell("J7").GetDouble(), 6)
            End Using
        Finally
            Cancel(dlg)
        End Try
    End Sub

    <Fact>
    Public Sub StationsConvertBothWaysAcrossTheEquation()
        Dim cAlign As New clsAlign
        Dim alg = cAlign.GetAlignmentByName("CENTERLINE", CivilDocument())
        Assert.NotNull(alg)
        ' Raw 499.5 is still before the equation, so it stays in section 1 with the same number.
        ' Raw 500 is the equation point and already reads 10+00(2).
        Assert.Equal("04+99.5(1)", cAlign.GetStationString(alg, 499.5, True))
        Assert.Equal("10+00(2)", cAlign.GetStationString(alg, 500, True))
        ' A raw station past the end is held at the alignment's end, which is 16+00(2).
        Assert.Equal("16+00(2)", cAlign.GetStationString(alg, 5000, True))      ' past the end it stops at the end
        ' In section 2, raw = 500 + (1050 − 1000) = 550. In section 1, the number is taken as the
        ' raw station.
        Assert.Equal(550.0, cAlign.GetRawStation(alg, "10+50(2)", , True))
        Assert.Equal(450.0, cAlign.GetRawStation(alg, "04+50(1)", , True))
        Assert.Equal(1050.0, cAlign.GetRawStation(alg, "10+50", , True))                ' no section: taken as raw
        ' A station that cannot be parsed gives 0.
        Assert.Equal(0.0, cAlign.GetRawStation(alg, "1x+50(2)", , True))
        Dim site = cAlign.GetAlignmentByName("Ramp A", CivilDocument())
        ' Raw 0 reads 01+00 on this alignment, and no section suffix is added because it has no
        ' equations.
        Assert.Equal("01+00", cAlign.GetStationString(site, 0, True))          ' an alignment in a site, without equations
        Assert.Null(cAlign.GetAlignmentByName("Nowhere", CivilDocument()))
    End Sub

    <Fact>
    Public Sub ANewDrawingRefreshesTheStationsAndQuitMarksClosing()
        Dim dlg = Drawing.RunCommand("EarthworkDetail")
        Dim second As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        ' The first drawing is remembered so the Finally can make it active again for the tests
        ' that follow.
        Dim first = Acad.DocumentManager.MdiActiveDocument
        Try
            ReadReport(dlg, DataFile("ReportA.xml"))
            Assert.Equal("16+00(2)", Find(Of TextBox)(dlg, "txtEnding").Text)
            ' Opening the second drawing makes it active. The detail dialog refreshes its station
            ' boxes to 02+00 and 10+00 from that drawing.
            second = Acad.DocumentManager.Open(DataFile("Second.dwg.xml"))
            Assert.Equal("02+00", Find(Of TextBox)(dlg, "txtStarting").Text)
            Assert.Equal("10+00", Find(Of TextBox)(dlg, "txtEnding").Text)
            ' Switching back refreshes the boxes again, to the sample alignment's end.
            Acad.DocumentManager.MdiActiveDocument = first
            Assert.Equal("16+00(2)", Find(Of TextBox)(dlg, "txtEnding").Text)
            second.SendCommand("QUIT")
            ' QUIT in any drawing sets the shared closing flag. The Finally clears it so that
            ' later tests are not treated as closing.
            Assert.True(IsClosing)
        Finally
            If second IsNot Nothing Then Acad.DocumentManager.Close(second)
            Acad.DocumentManager.MdiActiveDocument = first
            IsClosing = False
            Cancel(dlg)
        End Try
    End Sub

    <Fact>
    Public Sub ANewDrawingLeavesTheExpressDialogAlone()
        myForm = Nothing    ' as in a session that has shown no detail dialog
        Dim dlg = Drawing.RunCommand("EarthworkExpress")
        Dim first = Acad.DocumentManager.MdiActiveDocument
        Try
            ' The second drawing is opened and closed again. That raises the document events while
            ' the express dialog is the one shown.
            Acad.DocumentManager.Close(Acad.DocumentManager.Open(DataFile("Second.dwg.xml")))
            Assert.True(dlg.Visible)
        Finally
            Acad.DocumentManager.MdiActiveDocument = first
            Cancel(dlg)
        End Try
    End Sub

End Class
