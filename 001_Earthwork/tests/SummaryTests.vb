Imports ClosedXML.Excel

''' <summary>
''' EarthworkSummary (E3) on a workbook made by EarthworkExpress from reports A, B and C, whose
''' volumes worked out by hand are, in cubic yards times 27: cut 25000, 5000, 8000 and mass
''' ordinate 15125, 1250, -7000 (C is all fill, so its mass ordinate is borrow).
''' </summary>
Public Class SummaryTests

    ''' <summary>
    ''' Express gives each of the three reports its own detail sheet and division. The result serves
    ''' as the starting workbook.
    ''' </summary>
    Private Shared Function Workbook() As String
        Dim file = Path.Combine(NewFolder(), "Earthwork.xlsx")
        Assert.Empty(Express(file, {"ReportA.xml", "ReportB.xml", "ReportC.xml"}))
        Return file
    End Function

    ''' <summary>Starts EarthworkSummary on a workbook, in express or custom mode.</summary>
    Private Shared Function Summary(file As String, express As Boolean, Optional allToOne As Boolean = False, Optional divisions As String = "1") As Form
        ' Sets the summary dialog's fields but does not click Create. Callers do that through
        ' Create.
        Dim dlg = Drawing.RunCommand("EarthworkSummary")
        Find(Of TextBox)(dlg, "txtReportFileName").Text = file
        Find(Of CheckBox)(dlg, "ckAutoOpen").Checked = False
        Find(Of RadioButton)(dlg, If(express, "radExpress", "radCustom")).Checked = True
        Find(Of RadioButton)(dlg, If(allToOne, "radAllToOne", "radSeparate")).Checked = True
        Find(Of TextBox)(dlg, "txtDivisions").Text = divisions
        Return dlg
    End Function

    ''' <summary>
    ''' Clicks Create and gives back the texts of the message boxes shown, so an empty list means
    ''' success.
    ''' </summary>
    Private Shared Function Create(dlg As Form) As List(Of String)
        Return Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick())
    End Function

    ''' <summary>
    ''' String cells are compared as text. Numbers are compared to six decimal places.
    ''' </summary>
    Private Shared Sub AssertRows(file As String, expected As Dictionary(Of String, Object))
        Using wb As New XLWorkbook(file)
            Dim ws = wb.Worksheet("EarthworkSummary")
            For Each cell In expected
                If TypeOf cell.Value Is String Then
                    Assert.Equal(cell.Value, ws.Cell(cell.Key).GetString())
                Else
                    Assert.Equal(CDbl(cell.Value), ws.Cell(cell.Key).GetDouble(), 6)
                End If
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ExpressAllToOneAndSeparate()
        Dim file = Workbook()
        Dim dlg = Summary(file, True, allToOne:=True)
        Assert.Empty(Create(dlg))
        Assert.True(dlg.IsDisposed)
        ' With all reports in one division, they fill rows 4 to 6 and the subtotal is row 7.
        ' Worked numbers: Q7 is 15125 + 1250 − 7000 = 9375, and D10 is 25000 + 5000 + 8000 =
        ' 38000. R keeps the positive mass ordinates (16375), and S keeps the borrow (−7000).
        AssertRows(file, New Dictionary(Of String, Object) From {
            {"A3", "Division 1"}, {"A4", "ReportA.xml"}, {"A5", "ReportB.xml"}, {"A6", "ReportC.xml"},
            {"B5", "11+00(2)/12+00(2)"}, {"B6", "04+00(1)/11+00(2)"},
            {"A7", "Division 1 Subtotal"}, {"Q7", 9375 / 27}, {"D10", 38000 / 27},
            {"Q10", 9375 / 27}, {"R10", 16375 / 27}, {"S10", -7000 / 27}})

        ' The same workbook is rebuilt with separate divisions. Each division takes four rows, so
        ' headings fall on rows 3, 7 and 11, the last subtotal on row 13, and the totals three
        ' rows lower on row 16.
        dlg = Summary(file, True, allToOne:=False)
        Assert.Empty(Create(dlg))
        AssertRows(file, New Dictionary(Of String, Object) From {
            {"A4", "ReportA.xml"}, {"A5", "Division 1 Subtotal"}, {"Q5", 15125 / 27},
            {"A7", "Division 2"}, {"A8", "ReportB.xml"}, {"B8", "11+00(2)/12+00(2)"}, {"Q9", 1250 / 27},
            {"A11", "Division 3"}, {"A12", "ReportC.xml"}, {"A13", "Division 3 Subtotal"}, {"S13", -7000 / 27},
            {"Q16", 9375 / 27}, {"D16", 38000 / 27}})
    End Sub

    <Fact>
    Public Sub RebuiltSummaryKeepsNoRowsOfTheOldOne()
        ' Express gives each report a division of its own, so the first summary has four divisions.
        Dim folder = NewFolder()
        ' ReportC is copied under a new name so that a fourth report adds a fourth sheet with the
        ' same volumes.
        Dim file = Path.Combine(folder, "Earthwork.xlsx")
        Dim reportD = Path.Combine(folder, "ReportD.xml")
        IO.File.Copy(DataFile("ReportC.xml"), reportD)
        Assert.Empty(Express(file, {"ReportA.xml", "ReportB.xml", "ReportC.xml", reportD}))
        Assert.Empty(Create(Summary(file, True, allToOne:=True)))
        ' Four reports fit in rows 4 to 7, with the subtotal on row 8. D11 is 25000 + 5000 + 8000
        ' + 8000 = 46000.
        AssertRows(file, New Dictionary(Of String, Object) From {{"A8", "Division 1 Subtotal"}, {"D11", 46000 / 27}})
        Using wb As New XLWorkbook(file)
            ' The previous summary had four separate divisions, which ran to its totals on rows 20
            ' and 21. The last used row being 12 shows those rows were cleared.
            Assert.Equal(12, wb.Worksheet("EarthworkSummary").LastRowUsed(XLCellsUsedOptions.Contents).RowNumber())
        End Using
    End Sub

    <Fact>
    Public Sub CustomModeWithTwoDivisions()
        Dim file = Workbook()
        ' Custom mode with two divisions hands over to a second dialog for choosing sheets,
        ' instead of writing at once.
        Dim dlg = Summary(file, False, divisions:="2")
        Assert.Empty(Create(dlg))
        Dim divisions = Application.OpenForms.OfType(Of frmDivisions).Single()
        Try
            Assert.True(divisions.Visible)
            Assert.False(dlg.Visible)
            Dim list1 = Find(Of ListBox)(divisions, "listWorksheets1")
            Assert.Equal({"ReportA.xml", "ReportB.xml", "ReportC.xml"}, list1.Items.Cast(Of String).OrderBy(Function(n) n))
            ' Only as many division groups are shown as were requested.
            Assert.False(Find(Of GroupBox)(divisions, "grpDivision3").Visible)

            ' Previous goes back to the first dialog.
            Find(Of Button)(divisions, "btnPrevious").PerformClick()
            Assert.True(dlg.Visible)
            Assert.False(divisions.Visible)
            ' Create again brings the divisions dialog back without any message.
            Assert.Empty(Create(dlg))

            ' A division with no sheet selected is refused.
            list1.SetSelected(list1.Items.IndexOf("ReportA.xml"), True)
            Assert.Equal({"Division 2 has no detail sheets selected"}, Messages(Sub() Find(Of Button)(divisions, "btnCreate").PerformClick()))

            list1.SetSelected(list1.Items.IndexOf("ReportB.xml"), True)
            Dim list2 = Find(Of ListBox)(divisions, "listWorksheets2")
            list2.SetSelected(list2.Items.IndexOf("ReportC.xml"), True)
            Assert.Empty(Messages(Sub() Find(Of Button)(divisions, "btnCreate").PerformClick()))
            ' A successful Create disposes both dialogs.
            Assert.True(divisions.IsDisposed And dlg.IsDisposed)
        Finally
            Cancel(dlg)
        End Try
        ' Division 1 sums A and B: 15125 + 1250 = 16375. Division 2 holds only C's borrow.
        AssertRows(file, New Dictionary(Of String, Object) From {
            {"A4", "ReportA.xml"}, {"A5", "ReportB.xml"}, {"A6", "Division 1 Subtotal"}, {"Q6", 16375 / 27},
            {"A8", "Division 2"}, {"A9", "ReportC.xml"}, {"A10", "Division 2 Subtotal"}, {"Q10", -7000 / 27},
            {"Q13", 9375 / 27}, {"E14", 38000 / 27 + 2500 / 27}})
    End Sub

    <Fact>
    Public Sub SevenDivisionsAndAWorkbookWithoutDetailsAreRefused()
        Dim dlg = Summary(Workbook(), False, divisions:="7")
        Try
            ' The dialog stays open after this refusal, so the Finally must cancel it.
            Assert.Equal({"Number of Divisions must less than 7"}, Create(dlg))
            Assert.True(dlg.Visible)
        Finally
            Cancel(dlg)
        End Try

        Dim empty = Path.Combine(NewFolder(), "Empty.xlsx")
        ' A plain copy of the template has no detail sheets, so the summary is refused and the
        ' message names the file.
        File.Copy(xlTemplateName, empty)
        dlg = Summary(empty, True)
        Try
            Assert.Equal({"No Earthwork Detail Worksheets found in Microsoft Excel spreadsheet file: " & empty}, Create(dlg))
        Finally
            Cancel(dlg)
        End Try
    End Sub

End Class
