// Stand-in for Excel.Application: the members that the Earthwork plug-in calls late-bound, doing
// the work on real .xlsx files through the ClosedXML package. Not Excel.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ClosedXML.Excel;

namespace ExcelStandIn
{
    [ProgId("Excel.Application"), ComVisible(true)]
    public class ExcelApplication
    {
        public ExcelApplication() { Workbooks = new Workbooks(this); }

        /// <summary>
        /// A fixed version string in this stub; Excel reports the version of the copy that is
        /// installed.
        /// </summary>
        public string Version => "12.0";
        public Workbooks Workbooks { get; }
        public Workbook ActiveWorkbook { get; internal set; }
        public ExcelApplication Application => this;
        public Worksheet ActiveSheet => ActiveWorkbook?.ActiveSheet;
        public Sheets Worksheets => ActiveWorkbook.Worksheets;
        public Sheets Sheets => ActiveWorkbook.Worksheets;
        public Window ActiveWindow => new Window(this);
        public Range Selection { get; internal set; }
        public Range Cells => ActiveSheet.Cells;

        /// <summary>What Copy put on the clipboard; setting False empties it.</summary>
        internal Range Clipboard { get; set; }
        public object CutCopyMode
        {
            get => Clipboard != null;
            set { if (!Convert.ToBoolean(value)) Clipboard = null; }
        }

        public Range Range(string address) => ActiveSheet.Range(address);
        public Range Rows(string rows) => ActiveSheet.Rows(rows);
        public Range Columns(string columns) => ActiveSheet.Columns(columns);

        public void Quit()
        {
            foreach (var wb in Workbooks.Open_.ToList()) wb.Close(false);
        }
    }

    public class Workbooks : IEnumerable
    {
        private readonly ExcelApplication app;
        internal readonly List<Workbook> Open_ = new List<Workbook>();
        internal Workbooks(ExcelApplication app) { this.app = app; }

        public int Count => Open_.Count;

        /// <summary>
        /// UpdateLinks is ignored here, whereas Excel uses it to decide whether links to other
        /// workbooks are updated on opening.
        /// </summary>
        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null)
        {
            var wb = new Workbook(app, Path.GetFullPath(Filename), ReadOnly != null && Convert.ToBoolean(ReadOnly));
            Open_.Add(wb);
            app.ActiveWorkbook = wb;
            return wb;
        }

        public IEnumerator GetEnumerator() => Open_.GetEnumerator();
    }

    public class Workbook
    {
        private readonly ExcelApplication app;
        internal XLWorkbook Book { get; }
        internal Worksheet Active;

        internal Workbook(ExcelApplication app, string fullName, bool readOnly)
        {
            this.app = app;
            FullName = fullName;
            ReadOnly = readOnly;
            Book = new XLWorkbook(fullName);
            Worksheets = new Sheets(this);
            Active = Worksheets[1];
        }

        public string FullName { get; private set; }
        public string Name => Path.GetFileName(FullName);
        public bool ReadOnly { get; }
        public Sheets Worksheets { get; }
        public Worksheet ActiveSheet => Active;
        internal ExcelApplication App => app;

        /// <summary>Writes the file; a book opened read-only is refused, as in Excel.</summary>
        public void Save()
        {
            if (ReadOnly) throw new COMException(Name + " is read-only");
            Book.SaveAs(FullName);
        }

        /// <summary>Saves the workbook as a file; format 6 writes the active sheet as CSV.</summary>
        public void SaveAs(string Filename, object FileFormat = null)
        {
            // Only format 6 (xlCSV) is told apart, and any other FileFormat still writes an .xlsx
            // workbook, while Excel writes the format asked for; the CSV fields here are also
            // joined without quoting, while Excel quotes a field that holds a comma.
            if (FileFormat != null && Convert.ToInt32(FileFormat) == 6)
            {
                var ws = Active.Sheet;
                var used = ws.RangeUsed();
                var lines = used == null ? new string[0] : used.Rows().Select(r =>
                    string.Join(",", r.Cells().Select(c => Convert.ToString(Range.ValueOf(c), CultureInfo.CurrentCulture))));
                File.WriteAllLines(Filename, lines);
            }
            else
            {
                Book.SaveAs(Filename);
            }
            FullName = Path.GetFullPath(Filename);
        }

        public void Close(object SaveChanges = null)
        {
            // Without SaveChanges this stub closes without saving, whereas Excel asks the user
            // when the book has unsaved changes and alerts are on.
            if (SaveChanges != null && Convert.ToBoolean(SaveChanges)) Save();
            Book.Dispose();
            app.Workbooks.Open_.Remove(this);
            if (app.ActiveWorkbook == this) app.ActiveWorkbook = app.Workbooks.Open_.LastOrDefault();
        }
    }

    public class Sheets : IEnumerable
    {
        private readonly Workbook wb;
        private readonly Dictionary<IXLWorksheet, Worksheet> wrappers = new Dictionary<IXLWorksheet, Worksheet>();
        internal Sheets(Workbook wb) { this.wb = wb; }

        internal Worksheet Wrap(IXLWorksheet ws)
        {
            if (!wrappers.TryGetValue(ws, out var w)) wrappers[ws] = w = new Worksheet(wb, ws);
            return w;
        }

        public int Count => wb.Book.Worksheets.Count;

        /// <summary>A sheet by its name or its 1-based position; an unknown one throws, as in Excel.</summary>
        [IndexerName("Item")]
        public Worksheet this[object index]
        {
            get
            {
                if (index is string name)
                {
                    if (!wb.Book.Worksheets.TryGetWorksheet(name, out var ws))
                        throw new COMException("Subscript out of range: " + name);
                    return Wrap(ws);
                }
                return Wrap(wb.Book.Worksheet(Convert.ToInt32(index)));
            }
        }

        /// <summary>Adds a new sheet in front of the active sheet and makes it active.</summary>
        public Worksheet Add()
        {
            int n = 1;
            while (wb.Book.Worksheets.Contains("Sheet" + n)) n++;
            var ws = Wrap(wb.Book.Worksheets.Add("Sheet" + n, wb.Active.Sheet.Position));
            wb.Active = ws;
            return ws;
        }

        public IEnumerator GetEnumerator() => wb.Book.Worksheets.Select(Wrap).ToList().GetEnumerator();
    }

    public class Window
    {
        private readonly ExcelApplication app;
        internal Window(ExcelApplication app) { this.app = app; }
        public SelectedSheets SelectedSheets => new SelectedSheets(app.ActiveWorkbook);
    }

    public class SelectedSheets
    {
        private readonly Workbook wb;
        internal SelectedSheets(Workbook wb) { this.wb = wb; }

        public void Delete()
        {
            var ws = wb.Active.Sheet;
            int pos = ws.Position;
            ws.Delete();
            wb.Active = wb.Worksheets.Wrap(wb.Book.Worksheet(Math.Min(pos, wb.Book.Worksheets.Count)));
        }
    }

    public class Worksheet
    {
        private readonly Workbook wb;
        internal IXLWorksheet Sheet { get; }
        internal Worksheet(Workbook wb, IXLWorksheet sheet) { this.wb = wb; Sheet = sheet; }

        public string Name { get => Sheet.Name; set => Sheet.Name = value; }
        public QueryTables QueryTables => new QueryTables(this);
        public Range Cells => new Range(this, Sheet.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber), true);
        internal ExcelApplication App => wb.App;

        public void Select() { wb.Active = this; wb.App.ActiveWorkbook = wb; }

        public Range Range(string address) => new Range(this, Sheet.Range(address), false);

        public Range Rows(string rows)
        {
            var parts = rows.Split(':');
            return new Range(this, Sheet.Range(int.Parse(parts[0]), 1, int.Parse(parts[parts.Length - 1]), XLHelper.MaxColumnNumber), true);
        }

        public Range Columns(string columns) => new Range(this, Sheet.Range(columns.Contains(":") ? columns : columns + ":" + columns), false);

        /// <summary>Pastes what Copy put on the clipboard at the selected cell. The whole copied
        /// area is written: where the copy is empty the target ends up empty.</summary>
        public void Paste()
        {
            var source = App.Clipboard ?? throw new COMException("Nothing to paste");
            var target = App.Selection?.Area.FirstCell() ?? Sheet.Cell(1, 1);
            int row = target.Address.RowNumber, column = target.Address.ColumnNumber;
            Sheet.Range(row, column,
                Math.Min(XLHelper.MaxRowNumber, row + source.Area.RowCount() - 1),
                Math.Min(XLHelper.MaxColumnNumber, column + source.Area.ColumnCount() - 1)).Clear();
            var used = source.UsedPart();
            if (used == null) return;
            var from = source.Area.FirstCell().Address;
            int dr = used.FirstCell().Address.RowNumber - from.RowNumber;
            int dc = used.FirstCell().Address.ColumnNumber - from.ColumnNumber;
            used.CopyTo(Sheet.Cell(row + dr, column + dc));
        }
    }

    public class Range
    {
        private readonly Worksheet sheet;
        private readonly bool wholeRows;
        internal IXLRange Area { get; }
        internal Range(Worksheet sheet, IXLRange area, bool wholeRows) { this.sheet = sheet; Area = area; this.wholeRows = wholeRows; }

        public int Row => Area.FirstCell().Address.RowNumber;
        public int Column => Area.FirstCell().Address.ColumnNumber;
        /// <summary>
        /// Gives back this same range, not the entire columns it lies in as Excel does.
        /// </summary>
        public Range EntireColumn => this;

        /// <summary>The value of the first cell: a formula gives its computed value and an empty
        /// cell gives Nothing. Setting a text that starts with "=" enters a formula, and a
        /// number typed as text becomes a number, as Excel takes it.</summary>
        public object Value
        {
            // Reads the first cell only, while Excel gives a two-dimensional array for a range of
            // several cells.
            get => ValueOf(Area.FirstCell());
            set
            {
                foreach (var cell in Area.Cells())
                {
                    var text = value as string;
                    if (text != null && text.StartsWith("="))
                        cell.FormulaA1 = text.Substring(1);
                    else if (text != null && double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out var d))
                        cell.Value = d;
                    else if (value == null)
                        cell.Clear(XLClearOptions.Contents);
                    else
                        cell.Value = XLCellValue.FromObject(value, CultureInfo.CurrentCulture);
                }
            }
        }

        internal static object ValueOf(IXLCell cell)
        {
            var v = cell.Value;
            if (v.IsBlank) return null;
            if (v.IsNumber) return v.GetNumber();
            if (v.IsBoolean) return v.GetBoolean();
            if (v.IsText) return v.GetText();
            if (v.IsDateTime) return v.GetDateTime();
            return v.ToString();
        }

        internal IXLRange UsedPart()
        {
            var used = sheet.Sheet.RangeUsed(XLCellsUsedOptions.Contents);
            if (used == null) return null;
            int r1 = Math.Max(Area.FirstCell().Address.RowNumber, used.FirstCell().Address.RowNumber);
            int r2 = Math.Min(Area.LastCell().Address.RowNumber, used.LastCell().Address.RowNumber);
            int c1 = Math.Max(Area.FirstCell().Address.ColumnNumber, used.FirstCell().Address.ColumnNumber);
            int c2 = Math.Min(Area.LastCell().Address.ColumnNumber, used.LastCell().Address.ColumnNumber);
            return r1 > r2 || c1 > c2 ? null : sheet.Sheet.Range(r1, c1, r2, c2);
        }

        public void Select()
        {
            sheet.Select();
            sheet.App.Selection = this;
        }

        public void Copy() => sheet.App.Clipboard = this;

        /// <summary>Inserts as many rows as the range has, above it (Shift down).</summary>
        public void Insert(object Shift = null)
        {
            // Shift is ignored and whole sheet rows are always inserted, while Excel inserts cells
            // only within the range's columns, in the direction Shift names.
            int first = Row, count = Area.RowCount();
            sheet.Sheet.Row(first).InsertRowsAbove(count);
        }

        /// <summary>Deletes the range's rows (Shift up).</summary>
        public void Delete(object Shift = null)
        {
            // Shift is ignored and whole sheet rows are removed, while Excel deletes only the
            // range's own cells unless the range covers entire rows.
            sheet.Sheet.Rows(Row, Area.LastCell().Address.RowNumber).Delete();
        }

        /// <summary>The last used cell of the sheet (type 11, xlCellTypeLastCell).</summary>
        public Range SpecialCells(int type)
        {
            // The type argument is ignored, so every call returns the last cell, taken from the
            // last row and the last column that hold contents; Excel's last cell also counts
            // formatted cells, and other types select other cells.
            int row = sheet.Sheet.LastRowUsed(XLCellsUsedOptions.Contents)?.RowNumber() ?? 1;
            int col = sheet.Sheet.LastColumnUsed(XLCellsUsedOptions.Contents)?.ColumnNumber() ?? 1;
            return new Range(sheet, sheet.Sheet.Range(row, col, row, col), false);
        }

        public void AutoFit()
        {
            var used = sheet.Sheet.RangeUsed(XLCellsUsedOptions.Contents);
            if (used == null) return;
            int c1 = Math.Max(Column, used.FirstColumn().ColumnNumber());
            int c2 = Math.Min(Area.LastCell().Address.ColumnNumber, used.LastColumn().ColumnNumber());
            for (int c = c1; c <= c2; c++) sheet.Sheet.Column(c).AdjustToContents();
        }
    }

    public class QueryTables
    {
        private readonly Worksheet sheet;
        internal QueryTables(Worksheet sheet) { this.sheet = sheet; }

        public QueryTable Add(string Connection, Range Destination)
        {
            if (!Connection.StartsWith("TEXT;", StringComparison.OrdinalIgnoreCase))
                throw new COMException("Only text connections are supported: " + Connection);
            // Only "TEXT;" connections are accepted, unlike Excel, which also takes ODBC, OLE DB
            // and URL connections.
            return new QueryTable(Connection.Substring(5), Destination);
        }
    }

    /// <summary>A text import: Refresh reads the delimited file into the sheet from the
    /// destination cell down.</summary>
    public class QueryTable
    {
        private readonly string file;
        private readonly Range destination;
        internal QueryTable(string file, Range destination) { this.file = file; this.destination = destination; }

        public int TextFileParseType { get; set; } = 1;
        public bool TextFileCommaDelimiter { get; set; }

        public void Refresh()
        {
            int row = destination.Row;
            foreach (var line in File.ReadAllLines(file))
            {
                // TextFileParseType is never read, so a fixed-width setting (2) is not honoured as
                // it is in Excel.
                var fields = TextFileCommaDelimiter ? SplitCsv(line) : new List<string> { line };
                for (int i = 0; i < fields.Count; i++)
                {
                    if (fields[i].Length == 0) continue;
                    var cell = destination.Area.Worksheet.Cell(row, destination.Column + i);
                    new Range(null, cell.AsRange(), false).Value = fields[i];
                }
                row++;
            }
        }

        /// <summary>
        /// Does nothing in this stub, while Excel's QueryTable.Delete removes the query table from
        /// the sheet and keeps its imported data.
        /// </summary>
        public void Delete() { }

        private static List<string> SplitCsv(string line)
        {
            var fields = new List<string>();
            var field = new System.Text.StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char ch = line[i];
                if (quoted)
                {
                    if (ch == '"' && i + 1 < line.Length && line[i + 1] == '"') { field.Append('"'); i++; }
                    else if (ch == '"') quoted = false;
                    else field.Append(ch);
                }
                else if (ch == '"') quoted = true;
                else if (ch == ',') { fields.Add(field.ToString()); field.Clear(); }
                else field.Append(ch);
            }
            fields.Add(field.ToString());
            return fields;
        }
    }
}
