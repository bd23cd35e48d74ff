using ClosedXML.Excel;
public static class Probe { public static void Main() {
  using (var wb = new XLWorkbook()) {
    var a = wb.AddWorksheet("S 1"); a.Cell("K6").Value = 2; a.Cell("K7").Value = 3; a.Cell("D6").Value=10; a.Cell("D7").Value=20; a.Cell("C7").FormulaA1 = "50";
    a.Cell("J7").FormulaA1 = "AVERAGE(D6:D7)*(C7)/27";
    var s = wb.AddWorksheet("Sum"); s.Cell("B2").FormulaA1 = "SUM('S 1'!K6:'S 1'!K7)"; s.Cell("B3").FormulaA1="IF(B2>0,B2,0)";
    s.Cell("B4").FormulaA1 = "SUM(B2:B3,B2:B2)";
    System.Console.WriteLine(s.Cell("B2").Value + " " + s.Cell("B3").Value + " " + a.Cell("J7").Value+" "+s.Cell("B4").Value);
    s.Row(1).InsertRowsAbove(2); System.Console.WriteLine(s.Cell("B6").FormulaA1);
    s.Range(4,1,6,20).CopyTo(s.Cell(10,1)); System.Console.WriteLine(s.Cell("B11").FormulaA1 + " / " + s.Cell("B12").FormulaA1);
    s.Rows(1,2).Delete(); System.Console.WriteLine(s.Cell("B4").FormulaA1);
    a.Columns(1, 256).AdjustToContents();
    wb.SaveAs("/tmp/probe.xlsx"); }
  using (var wb = new XLWorkbook("/tmp/probe.xlsx")) System.Console.WriteLine(wb.Worksheet("Sum").Cell("B4").Value);
}}
