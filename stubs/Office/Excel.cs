// Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): the members the add-ins call,
// each doing its work in memory. Cells hold values and fonts, shapes hold text, Range.Copy puts
// the cells' text on the WinForms clipboard (tab-separated, each row ending in CR LF) and
// PasteSpecial takes it back. A workbook is kept in a plain XML file of this stand-in's own
// (see Workbooks.Open / Workbook.SaveAs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlSheetVisibility { xlSheetVisible = -1, xlSheetHidden = 0, xlSheetVeryHidden = 2 }
    public enum XlWindowState { xlMaximized = -4137, xlMinimized = -4140, xlNormal = -4143 }
    public enum XlCellType { xlCellTypeConstants = 2, xlCellTypeFormulas = -4123, xlCellTypeBlanks = 4, xlCellTypeLastCell = 11, xlCellTypeVisible = 12 }
    public enum Constants { xlAll = -4104, xlAutomatic = -4105, xlNone = -4142, xlNormal = -4143 }

    /// <summary>Holds Application.Application, which C# cannot declare on Application itself.</summary>
    public class _Application
    {
        public Application Application => (Application)this;
    }

    public class Application : _Application
    {
        internal readonly List<Workbook> books = new List<Workbook>();
        internal Workbook active;
        internal int bookCounter;
        public Application() { Workbooks = new Workbooks(this); }

        public string Name => "Microsoft Excel";
        /// <summary>
        /// Always "15.0" in this stub; Excel returns the version that is running.
        /// </summary>
        public string Version => "15.0";
        public bool DisplayAlerts { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public bool Visible { get; set; } = true;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public Workbooks Workbooks { get; }
        public Workbook ActiveWorkbook => active;
        public object ActiveSheet => active?.ActiveSheet;
        /// <summary>
        /// A new Window is made on each read, so a WindowState set on it is lost; Excel's
        /// ActiveWindow keeps it.
        /// </summary>
        public Window ActiveWindow => active == null ? null : new Window(active);
        public Sheets Worksheets => active?.Worksheets;
        public Sheets Sheets => active?.Worksheets;
        Worksheet Sheet => (Worksheet)active.ActiveSheet;
        public object Selection => Sheet.selection;
        public Range ActiveCell => Sheet.ActiveCell;
        public Range Cells => Sheet.Cells;
        public Range Rows => Sheet.Rows;
        public Range Columns => Sheet.Columns;
        public Range Range(object Cell1, object Cell2 = null) => Sheet.Range(Cell1, Cell2);
        /// <summary>
        /// Does nothing in this stub; Excel closes the application.
        /// </summary>
        public void Quit() { }
    }

    public class Window
    {
        readonly Workbook book;
        internal Window(Workbook book) { this.book = book; }
        public object ActiveSheet => book.ActiveSheet;
        public Range RangeSelection => ((Worksheet)book.ActiveSheet).selection as Range ?? ((Worksheet)book.ActiveSheet).ActiveCell;
        public object Selection => ((Worksheet)book.ActiveSheet).selection;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public void Activate() => book.Activate();
    }

    public class Workbooks : IEnumerable
    {
        readonly Application app;
        internal Workbooks(Application app) { this.app = app; }
        public int Count => app.books.Count;
        /// <summary>
        /// An unknown name throws InvalidOperationException here; Excel raises a COM "Subscript out
        /// of range" error.
        /// </summary>
        public Workbook this[object Index] => Index is string s
            ? app.books.First(b => string.Equals(b.Name, s, StringComparison.OrdinalIgnoreCase))
            : app.books[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => app.books.GetEnumerator();

        /// <summary>A new workbook with one empty sheet; it becomes the active one.</summary>
        public Workbook Add(object Template = null)
        {
            // Template is ignored; Excel builds the new workbook from the given template.
            var wb = new Workbook(app, "Book" + (++app.bookCounter));
            wb.AddSheet(null);
            return wb.Register();
        }

        public Workbook Open(string Filename) => Workbook.Load(app, Filename).Register();
    }

    public class Workbook
    {
        readonly Application app;
        internal readonly List<Worksheet> sheets = new List<Worksheet>();
        internal Worksheet activeSheet;
        internal Workbook(Application app, string name) { this.app = app; Name = name; Worksheets = new Sheets(this); }

        public Application Application => app;
        public string Name { get; private set; }
        public string FullName { get; private set; }
        /// <summary>
        /// Nothing here sets Saved to false, so it stays true after edits; in Excel a change makes
        /// it false.
        /// </summary>
        public bool Saved { get; set; } = true;
        public Sheets Worksheets { get; }
        public Sheets Sheets => Worksheets;
        public object ActiveSheet => activeSheet;
        public void Activate() => app.active = this;
        public void Close(object SaveChanges = null)
        {
            // SaveChanges is ignored and nothing is saved; Excel saves the workbook first when
            // SaveChanges is true.
            app.books.Remove(this);
            if (app.active == this) app.active = app.books.LastOrDefault();
        }

        internal Workbook Register() { app.books.Add(this); app.active = this; return this; }

        internal Worksheet AddSheet(string name, int position = -1)
        {
            int n = 1;
            while (name == null) { var c = "Sheet" + n++; if (sheets.All(s => s.Name != c)) name = c; }
            var ws = new Worksheet(this, name);
            sheets.Insert(position < 0 ? sheets.Count : position, ws);
            if (activeSheet == null) activeSheet = ws;
            return ws;
        }

        public void Save() { if (FullName != null) SaveAs(FullName); }

        public void SaveAs(object Filename)
        {
            FullName = System.IO.Path.GetFullPath((string)Filename);
            Name = System.IO.Path.GetFileName(FullName);
            var doc = new XElement("workbook", sheets.Select(s => s.ToXml()));
            if (activeSheet != null) doc.SetAttributeValue("active", activeSheet.Name);
            doc.Save(FullName);
            Saved = true;
        }

        internal static Workbook Load(Application app, string path)
        {
            var full = System.IO.Path.GetFullPath(path);
            var wb = new Workbook(app, System.IO.Path.GetFileName(full)) { FullName = full };
            var root = XElement.Load(full);
            foreach (var x in root.Elements("sheet")) wb.AddSheet((string)x.Attribute("name")).FromXml(x);
            if (wb.sheets.Count == 0) wb.AddSheet(null);
            var act = (string)root.Attribute("active");
            wb.activeSheet = wb.sheets.FirstOrDefault(s => s.Name == act) ?? wb.sheets[0];
            return wb;
        }
    }

    public class Sheets : IEnumerable
    {
        readonly Workbook book;
        internal Sheets(Workbook book) { this.book = book; }
        public int Count => book.sheets.Count;
        public object this[object Index] => Index is string s
            ? book.sheets.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Subscript out of range")
            : book.sheets[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => book.sheets.ToList().GetEnumerator();

        /// <summary>A new sheet before the active one, or after After; it becomes active.</summary>
        public object Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            // Count and Type are ignored, so one worksheet is always added; Excel adds Count
            // sheets of the given type.
            int pos = After is Worksheet a ? book.sheets.IndexOf(a) + 1
                : Before is Worksheet b ? book.sheets.IndexOf(b)
                : Math.Max(0, book.sheets.IndexOf(book.activeSheet));
            var ws = book.AddSheet(null, pos);
            ws.Activate();
            return ws;
        }

        /// <summary>With no destination: a new workbook holding copies of all these sheets.</summary>
        public void Copy(object Before = null, object After = null)
        {
            // Before and After are ignored and a new workbook is always made; Excel places the
            // copies before or after the given sheet instead.
            var app = book.Application;
            var wb = new Workbook(app, "Book" + (++app.bookCounter));
            foreach (var s in book.sheets) wb.AddSheet(s.Name).FromXml(s.ToXml());
            wb.activeSheet = wb.sheets.FirstOrDefault(s => s.Name == book.activeSheet?.Name) ?? wb.sheets[0];
            wb.Register();
        }
    }

    public interface _Worksheet
    {
        void Activate();
    }

    public class Cell
    {
        public object Value;
        public string FontName;
    }

    public class Worksheet : _Worksheet
    {
        public const int MaxRow = 1048576, MaxCol = 16384;
        readonly Workbook book;
        internal readonly SortedDictionary<long, Cell> cells = new SortedDictionary<long, Cell>();
        internal readonly HashSet<int> hiddenRows = new HashSet<int>(), hiddenCols = new HashSet<int>();
        internal object selection;
        internal Worksheet(Workbook book, string name)
        {
            this.book = book; Name = name;
            Shapes = new Shapes(); PageSetup = new PageSetup();
            selection = new Range(this, 1, 1, 1, 1);
        }

        public Application Application => book.Application;
        public Workbook Parent => book;
        public string Name { get; set; }
        public int Index => book.sheets.IndexOf(this) + 1;
        public XlSheetVisibility Visible { get; set; } = XlSheetVisibility.xlSheetVisible;
        public bool ProtectContents { get; set; }
        public Shapes Shapes { get; private set; }
        public PageSetup PageSetup { get; private set; }
        public Range Cells => new Range(this, 1, 1, MaxRow, MaxCol);
        public Range Rows => new Range(this, 1, 1, MaxRow, MaxCol, Excel.Range.RowsView);
        public Range Columns => new Range(this, 1, 1, MaxRow, MaxCol, Excel.Range.ColumnsView);
        internal Range ActiveCell { get { var r = selection as Range ?? new Range(this, 1, 1, 1, 1); return new Range(this, r.r1, r.c1, r.r1, r.c1); } }

        public Range Range(object Cell1, object Cell2 = null)
        {
            var a = Cell1 as Range ?? Excel.Range.Parse(this, (string)Cell1);
            if (Cell2 == null) return a;
            var b = Cell2 as Range ?? Excel.Range.Parse(this, (string)Cell2);
            return new Range(this, Math.Min(a.r1, b.r1), Math.Min(a.c1, b.c1), Math.Max(a.r2, b.r2), Math.Max(a.c2, b.c2));
        }

        public Range UsedRange
        {
            get
            {
                var used = cells.Where(kv => !Excel.Range.IsEmpty(kv.Value.Value)).Select(kv => kv.Key).ToList();
                if (used.Count == 0) return new Range(this, 1, 1, 1, 1);
                return new Range(this, used.Min(k => Row(k)), used.Min(k => Col(k)), used.Max(k => Row(k)), used.Max(k => Col(k)));
            }
        }

        public void Activate() { book.Activate(); book.activeSheet = this; }
        public void Select(object Replace = null) => Activate();

        /// <summary>A copy of the sheet, named "name (2)", placed before Before or after After; it becomes active.</summary>
        public void Copy(object Before = null, object After = null)
        {
            int n = 2;
            while (book.sheets.Any(s => s.Name == Name + " (" + n + ")")) n++;
            // With neither Before nor After, the copy goes at the end of this workbook; Excel puts
            // it in a new workbook.
            int pos = Before is Worksheet b ? book.sheets.IndexOf(b) : After is Worksheet a ? book.sheets.IndexOf(a) + 1 : book.sheets.Count;
            var copy = book.AddSheet(Name + " (" + n + ")", pos).FromXml(ToXml());
            copy.Activate();
        }
        /// <summary>
        /// The password is ignored, so Unprotect always succeeds; Excel requires the matching
        /// password.
        /// </summary>
        public void Protect(object Password = null) => ProtectContents = true;
        public void Unprotect(object Password = null) => ProtectContents = false;

        public void Delete()
        {
            // Any sheet can be removed, even the last one, with no prompt; Excel refuses to delete
            // the only visible sheet and asks first when DisplayAlerts is on.
            int i = book.sheets.IndexOf(this);
            book.sheets.Remove(this);
            if (book.activeSheet == this) book.activeSheet = book.sheets.Count == 0 ? null : book.sheets[Math.Min(i, book.sheets.Count - 1)];
        }

        internal static long Key(int row, int col) => (long)row * (MaxCol + 1) + col;
        internal static int Row(long key) => (int)(key / (MaxCol + 1));
        internal static int Col(long key) => (int)(key % (MaxCol + 1));
        internal Cell GetCell(int row, int col, bool create)
        {
            if (cells.TryGetValue(Key(row, col), out var c) || !create) return c;
            return cells[Key(row, col)] = new Cell();
        }

        internal XElement ToXml()
        {
            var x = new XElement("sheet", new XAttribute("name", Name));
            if (Visible != XlSheetVisibility.xlSheetVisible) x.SetAttributeValue("visible", Visible);
            if (ProtectContents) x.SetAttributeValue("protected", true);
            if (hiddenRows.Count > 0) x.SetAttributeValue("hiddenRows", string.Join(",", hiddenRows.OrderBy(n => n)));
            if (hiddenCols.Count > 0) x.SetAttributeValue("hiddenCols", string.Join(",", hiddenCols.OrderBy(n => n)));
            foreach (var kv in cells.Where(kv => kv.Value.Value != null || kv.Value.FontName != null))
            {
                var c = new XElement("cell", new XAttribute("r", Excel.Range.CellName(Row(kv.Key), Col(kv.Key))), Excel.Range.Format(kv.Value.Value));
                if (kv.Value.Value is double) c.SetAttributeValue("t", "n");
                if (kv.Value.FontName != null) c.SetAttributeValue("font", kv.Value.FontName);
                x.Add(c);
            }
            x.Add(PageSetup.ToXml());
            x.Add(Shapes.List.Select(s => s.ToXml()));
            return x;
        }

        internal Worksheet FromXml(XElement x)
        {
            Visible = x.Attribute("visible") == null ? XlSheetVisibility.xlSheetVisible : (XlSheetVisibility)Enum.Parse(typeof(XlSheetVisibility), (string)x.Attribute("visible"));
            ProtectContents = (bool?)x.Attribute("protected") ?? false;
            foreach (var n in ((string)x.Attribute("hiddenRows") ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) hiddenRows.Add(int.Parse(n));
            foreach (var n in ((string)x.Attribute("hiddenCols") ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) hiddenCols.Add(int.Parse(n));
            foreach (var c in x.Elements("cell"))
            {
                var r = Excel.Range.Parse(this, (string)c.Attribute("r"));
                var cell = GetCell(r.r1, r.c1, true);
                cell.Value = (string)c.Attribute("t") == "n" ? (object)double.Parse(c.Value, CultureInfo.InvariantCulture) : c.Value;
                cell.FontName = (string)c.Attribute("font");
            }
            PageSetup.FromXml(x);
            Shapes = Shapes.FromXml(x);
            return this;
        }
    }

    /// <summary>A rectangle of a sheet's cells, viewed as cells, rows or columns; or several areas, which
    /// are walked, counted and addressed whole while Row, Column, Rows, Columns and Cells answer for the first.</summary>
    public class Range : IEnumerable
    {
        internal const int CellsView = 0, RowsView = 1, ColumnsView = 2;
        internal readonly Worksheet sheet;
        internal readonly int r1, c1, r2, c2, view;
        internal List<Range> areas;
        internal Range(Worksheet sheet, int r1, int c1, int r2, int c2, int view = CellsView)
        {
            this.sheet = sheet; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; this.view = view;
        }

        public Application Application => sheet.Application;
        public Worksheet Worksheet => sheet;
        public object Parent => sheet;
        public int Row => r1;
        public int Column => c1;
        /// <summary>
        /// The count is capped at int.MaxValue here; in Excel, Count overflows on a whole sheet's
        /// cells, which is what CountLarge is for.
        /// </summary>
        public int Count => areas != null ? areas.Sum(a => a.Count) : (int)Math.Min(int.MaxValue, view == RowsView ? r2 - r1 + 1 : view == ColumnsView ? c2 - c1 + 1 : (long)(r2 - r1 + 1) * (c2 - c1 + 1));
        public Range Cells => new Range(sheet, r1, c1, r2, c2);
        public Range Rows => new Range(sheet, r1, c1, r2, c2, RowsView);
        public Range Columns => new Range(sheet, r1, c1, r2, c2, ColumnsView);
        public Range EntireRow => new Range(sheet, r1, 1, r2, Worksheet.MaxCol, RowsView);
        public Range EntireColumn => new Range(sheet, 1, c1, Worksheet.MaxRow, c2, ColumnsView);
        public Areas Areas => new Areas(areas ?? new List<Range> { this });
        public string Address => areas != null ? string.Join(",", areas.Select(a => a.Address)) : "$" + ColName(c1) + "$" + r1 + (r1 == r2 && c1 == c2 ? "" : ":$" + ColName(c2) + "$" + r2);

        /// <summary>Item(row, column) relative to the top-left cell; Item(n) the n-th cell, row or column; Item("A:B") an address.</summary>
        public Range this[object RowIndex, object ColumnIndex = null]
        {
            get
            {
                if (RowIndex is string s && ColumnIndex == null) return Parse(sheet, s);
                int i = Convert.ToInt32(RowIndex);
                if (ColumnIndex != null) return Cell(r1 + i - 1, c1 + Convert.ToInt32(ColumnIndex) - 1);
                if (view == RowsView) return new Range(sheet, r1 + i - 1, c1, r1 + i - 1, c2);
                if (view == ColumnsView) return new Range(sheet, r1, c1 + i - 1, r2, c1 + i - 1);
                int w = c2 - c1 + 1;
                return Cell(r1 + (i - 1) / w, c1 + (i - 1) % w);
            }
        }

        Range Cell(int r, int c) => new Range(sheet, r, c, r, c);

        /// <summary>The cells row by row; only the stored ones when the range is large.</summary>
        IEnumerable<Range> Each()
        {
            if (view == RowsView) { for (int r = r1; r <= r2; r++) yield return new Range(sheet, r, c1, r, c2); yield break; }
            if (view == ColumnsView) { for (int c = c1; c <= c2; c++) yield return new Range(sheet, r1, c, r2, c); yield break; }
            // Over a million cells, only stored cells are yielded, so empty ones are skipped;
            // Excel walks every cell.
            if ((long)(r2 - r1 + 1) * (c2 - c1 + 1) > 1000000)
            {
                foreach (var k in sheet.cells.Keys.ToList())
                    if (Worksheet.Row(k) >= r1 && Worksheet.Row(k) <= r2 && Worksheet.Col(k) >= c1 && Worksheet.Col(k) <= c2) yield return Cell(Worksheet.Row(k), Worksheet.Col(k));
                yield break;
            }
            for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) yield return Cell(r, c);
        }

        public IEnumerator GetEnumerator() => (areas ?? new List<Range> { this }).SelectMany(a => a.Each()).GetEnumerator();

        public object Value
        {
            get
            {
                if (r1 == r2 && c1 == c2) return sheet.GetCell(r1, c1, false)?.Value;
                var a = (object[,])Array.CreateInstance(typeof(object), new[] { r2 - r1 + 1, c2 - c1 + 1 }, new[] { 1, 1 });
                for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) a[r - r1 + 1, c - c1 + 1] = sheet.GetCell(r, c, false)?.Value;
                return a;
            }
            set
            {
                var v = value is string s && s.Length == 0 ? null : value;
                foreach (Range c in Each()) sheet.GetCell(c.r1, c.c1, true).Value = v;
            }
        }

        /// <summary>
        /// Value2 and Formula are plain aliases of Value: a formula written is kept as text and
        /// never computed, and Formula returns the stored value, unlike Excel, which returns a
        /// formula cell's formula.
        /// </summary>
        public object Value2 { get => Value; set => Value = value; }
        public object Formula { get => Value; set => Value = value; }
        /// <summary>
        /// Numbers come out in invariant form; Excel's Text is the cell as displayed with its
        /// number format.
        /// </summary>
        public string Text => Format(sheet.GetCell(r1, c1, false)?.Value);

        public bool Hidden
        {
            get => view == RowsView ? Enumerable.Range(r1, r2 - r1 + 1).All(sheet.hiddenRows.Contains)
                 : Enumerable.Range(c1, c2 - c1 + 1).All(sheet.hiddenCols.Contains);
            set
            {
                var set = view == RowsView ? sheet.hiddenRows : sheet.hiddenCols;
                int a = view == RowsView ? r1 : c1, b = view == RowsView ? r2 : c2;
                for (int i = a; i <= b; i++) if (value) set.Add(i); else set.Remove(i);
            }
        }

        /// <summary>
        /// The name read is the first cell's; Excel gives null when the range holds several fonts.
        /// </summary>
        public Font Font => new Font(() => sheet.GetCell(r1, c1, false)?.FontName,
            v => { foreach (Range c in Each()) sheet.GetCell(c.r1, c.c1, true).FontName = v; });

        public object Select() { sheet.Activate(); sheet.selection = this; return true; }
        public object Activate() => Select();
        /// <summary>
        /// Show and AutoFit do nothing here; Excel scrolls to the range or resizes its rows or
        /// columns.
        /// </summary>
        public object Show() => true;
        public object AutoFit() => true;
        public object Clear() { foreach (Range c in Each()) sheet.cells.Remove(Worksheet.Key(c.r1, c.c1)); return true; }
        public object ClearContents() { Value = null; return true; }

        /// <summary>The cells' text, tab-separated, each row ending in CR LF, as Excel copies it.</summary>
        public object Copy(object Destination = null)
        {
            var sb = new StringBuilder();
            for (int r = r1; r <= r2; r++)
            {
                for (int c = c1; c <= c2; c++) sb.Append(c > c1 ? "\t" : "").Append(Format(sheet.GetCell(r, c, false)?.Value));
                sb.Append("\r\n");
            }
            if (Destination is Range d) { d.PutText(sb.ToString()); return true; }
            Clipboard.Clear();
            Clipboard.SetText(sb.ToString());
            return true;
        }

        /// <summary>Writes the clipboard's text into the sheet from this range's top-left cell.</summary>
        public object PasteSpecial(object Paste = null, object Operation = null, object SkipBlanks = null, object Transpose = null)
        {
            // Paste, Operation, SkipBlanks and Transpose are ignored, so only values are pasted
            // and never transposed; Excel honours them.
            PutText(Clipboard.GetText());
            return true;
        }

        void PutText(string text)
        {
            if (text.EndsWith("\r\n")) text = text.Substring(0, text.Length - 2);
            var rows = text.Split(new[] { "\r\n" }, StringSplitOptions.None);
            for (int i = 0; i < rows.Length; i++)
            {
                var cols = rows[i].Split('\t');
                for (int j = 0; j < cols.Length; j++)
                    sheet.GetCell(r1 + i, c1 + j, true).Value = cols[j].Length == 0 ? null
                        : double.TryParse(cols[j], NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? (object)d : cols[j];
            }
        }

        /// <summary>The constant cells of the range as areas: rows next to each other whose filled cells
        /// cover the same columns give one area per run of columns; none is an error, as in Excel.</summary>
        public Range SpecialCells(XlCellType Type, object Value = null)
        {
            // Type and Value are ignored: constant cells are returned even for xlCellTypeBlanks or
            // xlCellTypeVisible, while Excel selects by the given type.
            var rows = this.Cast<Range>().Where(c => !IsEmpty(c.Value)).GroupBy(c => c.r1)
                .Select(g => new { Row = g.Key, Cols = g.Select(c => c.c1).Distinct().OrderBy(c => c).ToList() }).OrderBy(r => r.Row).ToList();
            if (rows.Count == 0) throw new COMException("No cells were found.");
            var found = new List<Range>();
            for (int i = 0, j; i < rows.Count; i = j)
            {
                for (j = i + 1; j < rows.Count && rows[j].Row == rows[j - 1].Row + 1 && rows[j].Cols.SequenceEqual(rows[i].Cols); j++) { }
                var cols = rows[i].Cols;
                for (int k = 0, m; k < cols.Count; k = m)
                {
                    for (m = k + 1; m < cols.Count && cols[m] == cols[m - 1] + 1; m++) { }
                    found.Add(new Range(sheet, rows[i].Row, cols[k], rows[j - 1].Row, cols[m - 1]));
                }
            }
            var first = found[0];
            return found.Count == 1 ? first : new Range(sheet, first.r1, first.c1, first.r2, first.c2) { areas = found };
        }

        /// <summary>The block of filled cells around this cell, up to the first empty row and column on each side.</summary>
        public Range CurrentRegion
        {
            get
            {
                int a = r1, b = c1, c = r2, d = c2;
                bool filled(int r, int col) => r >= 1 && col >= 1 && r <= Worksheet.MaxRow && col <= Worksheet.MaxCol && !IsEmpty(sheet.GetCell(r, col, false)?.Value);
                bool any(int ra, int ca, int rb, int cb) { for (int r = ra; r <= rb; r++) for (int col = ca; col <= cb; col++) if (filled(r, col)) return true; return false; }
                for (bool grew = true; grew;)
                {
                    grew = false;
                    if (a > 1 && any(a - 1, b - 1, a - 1, d + 1)) { a--; grew = true; }
                    if (c < Worksheet.MaxRow && any(c + 1, b - 1, c + 1, d + 1)) { c++; grew = true; }
                    if (b > 1 && any(a - 1, b - 1, c + 1, b - 1)) { b--; grew = true; }
                    if (d < Worksheet.MaxCol && any(a - 1, d + 1, c + 1, d + 1)) { d++; grew = true; }
                }
                return new Range(sheet, a, b, c, d);
            }
        }

        internal static bool IsEmpty(object v) => v == null || v is string s && s.Length == 0;
        internal static string Format(object v) => v is double d ? d.ToString(CultureInfo.InvariantCulture) : v?.ToString() ?? "";

        internal static string ColName(int c) { var s = ""; for (; c > 0; c = (c - 1) / 26) s = (char)('A' + (c - 1) % 26) + s; return s; }
        internal static string CellName(int r, int c) => ColName(c) + r;

        /// <summary>"A1", "B2:C5", "A:B" or "1:3"; spaces and $ are ignored, as Excel does.</summary>
        internal static Range Parse(Worksheet sheet, string address)
        {
            if (address.Contains(","))
            {
                var list = address.Split(',').Select(part => Parse(sheet, part)).ToList();
                var first = list[0];
                return new Range(sheet, first.r1, first.c1, first.r2, first.c2) { areas = list };
            }
            var parts = address.Replace("$", "").Trim().ToUpperInvariant().Split(':');
            int[] one(string p)
            {
                p = p.Trim();
                int i = 0, col = 0, row = 0;
                for (; i < p.Length && char.IsLetter(p[i]); i++) col = col * 26 + (p[i] - 'A' + 1);
                if (i < p.Length) row = int.Parse(p.Substring(i));
                if (col == 0 && row == 0) throw new COMException("Bad address: " + address);
                return new[] { row, col };
            }
            var a = one(parts[0]);
            var b = parts.Length > 1 ? one(parts[1]) : a;
            int ra = a[0] == 0 ? 1 : a[0], rb = b[0] == 0 ? Worksheet.MaxRow : b[0];
            int ca = a[1] == 0 ? 1 : a[1], cb = b[1] == 0 ? Worksheet.MaxCol : b[1];
            return new Range(sheet, ra, ca, rb, cb);
        }
    }

    public class Areas : IEnumerable
    {
        readonly List<Range> list;
        internal Areas(List<Range> list) { this.list = list; }
        public int Count => list.Count;
        public Range this[int Index] => list[Index - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Font
    {
        readonly Func<string> get;
        readonly Action<string> set;
        internal Font(Func<string> get, Action<string> set) { this.get = get; this.set = set; }
        public string Name { get => get(); set => set(value); }
        /// <summary>
        /// Size and Bold live only on this Font object and reach no cell; Excel stores them with
        /// the cells.
        /// </summary>
        public object Size { get; set; } = 11.0;
        public object Bold { get; set; } = false;
    }

    public class PageSetup
    {
        public string LeftHeader { get; set; } = "";
        public string CenterHeader { get; set; } = "";
        public string RightHeader { get; set; } = "";
        public string LeftFooter { get; set; } = "";
        public string CenterFooter { get; set; } = "";
        public string RightFooter { get; set; } = "";

        internal IEnumerable<XElement> ToXml() => new[]
        {
            new XElement("header", new XAttribute("left", LeftHeader), new XAttribute("center", CenterHeader), new XAttribute("right", RightHeader)),
            new XElement("footer", new XAttribute("left", LeftFooter), new XAttribute("center", CenterFooter), new XAttribute("right", RightFooter)),
        };

        internal void FromXml(XElement sheet)
        {
            var h = sheet.Element("header"); var f = sheet.Element("footer");
            LeftHeader = (string)h?.Attribute("left") ?? ""; CenterHeader = (string)h?.Attribute("center") ?? ""; RightHeader = (string)h?.Attribute("right") ?? "";
            LeftFooter = (string)f?.Attribute("left") ?? ""; CenterFooter = (string)f?.Attribute("center") ?? ""; RightFooter = (string)f?.Attribute("right") ?? "";
        }
    }

    public class Shapes : IEnumerable
    {
        public readonly List<Shape> List = new List<Shape>();
        public int Count => List.Count;
        /// <summary>
        /// An unknown name throws InvalidOperationException, not Excel's COM error.
        /// </summary>
        public Shape this[object Index] => Index is string s ? List.First(x => x.Name == s) : List[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => List.GetEnumerator();

        internal static Shapes FromXml(XElement parent)
        {
            var shapes = new Shapes();
            shapes.List.AddRange(parent.Elements("shape").Select(Shape.FromXml));
            return shapes;
        }
    }

    public class GroupShapes : Shapes
    {
        /// <summary>Item(Index), as C# calls it: the same shape as the indexer.</summary>
        public Shape Item(object Index) => this[Index];
    }

    /// <summary>
    /// A text box, auto shape, callout, WordArt, group, chart or SmartArt. Its text and font live in
    /// one TextStore; a group's and a chart's shapes in GroupItems / Chart.Shapes.
    /// </summary>
    public class Shape
    {
        public readonly TextStore Store = new TextStore();
        public string Name { get; set; }
        public MsoShapeType Type { get; set; }
        public TextFrame TextFrame => new TextFrame(Store);
        public TextFrame2 TextFrame2 => new TextFrame2(Store);
        public TextEffectFormat TextEffect => new TextEffectFormat(Store);
        readonly GroupShapes groupItems = new GroupShapes();
        /// <summary>A group's shapes; for SmartArt, one shape per node (depth first) on the node's own text.</summary>
        public GroupShapes GroupItems => SmartArt == null ? groupItems : NodeShapes(SmartArt.Nodes, new GroupShapes());
        public Chart Chart { get; private set; }
        public SmartArt SmartArt { get; private set; }
        public MsoTriState HasChart => Chart != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public MsoTriState HasSmartArt => SmartArt != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        /// <summary>
        /// Does nothing here; Excel selects the shape.
        /// </summary>
        public void Select(object Replace = null) { }

        public Shape() { }
        Shape(TextStore store) { Store = store; }

        internal XElement ToXml()
        {
            var x = new XElement("shape", new XAttribute("type", Type), new XAttribute("name", Name ?? ""));
            if (Store.Text.Length > 0) x.SetAttributeValue("text", Store.Text);
            if (Store.FontName != null) x.SetAttributeValue("font", Store.FontName);
            x.Add(groupItems.List.Select(s => s.ToXml()));
            if (Chart != null)
            {
                if (Chart.HasTitle) x.Add(Chart.ChartTitle.ToXml());
                x.Add(Chart.Shapes.List.Select(s => s.ToXml()));
            }
            if (SmartArt != null) x.Add(SmartArt.Nodes.List.Select(SmartArtNode.ToXml));
            return x;
        }

        static GroupShapes NodeShapes(SmartArtNodes nodes, GroupShapes items)
        {
            foreach (var n in nodes.List)
            {
                items.List.Add(new Shape(n.Store) { Type = MsoShapeType.msoAutoShape });
                NodeShapes(n.Nodes, items);
            }
            return items;
        }

        internal static Shape FromXml(XElement x)
        {
            var s = new Shape { Name = (string)x.Attribute("name"), Type = (MsoShapeType)Enum.Parse(typeof(MsoShapeType), (string)x.Attribute("type")) };
            s.Store.Text = (string)x.Attribute("text") ?? "";
            s.Store.FontName = (string)x.Attribute("font");
            if (s.Type == MsoShapeType.msoGroup) s.groupItems.List.AddRange(x.Elements("shape").Select(FromXml));
            if (s.Type == MsoShapeType.msoChart)
            {
                s.Chart = new Chart();
                s.Chart.Shapes.List.AddRange(x.Elements("shape").Select(FromXml));
                var t = x.Element("title");
                if (t != null) { s.Chart.HasTitle = true; s.Chart.ChartTitle.FromXml(t); }
            }
            if (s.Type == MsoShapeType.msoSmartArt)
            {
                s.SmartArt = new SmartArt();
                s.SmartArt.Nodes.List.AddRange(x.Elements("node").Select(SmartArtNode.FromXml));
            }
            return s;
        }
    }

    public class TextFrame
    {
        readonly TextStore store;
        internal TextFrame(TextStore store) { this.store = store; }
        /// <summary>Characters(Start, Length), 1-based; no arguments: all of the text.</summary>
        public Characters Characters(object Start = null, object Length = null)
        {
            int s = Start == null || Start is System.Reflection.Missing ? 1 : Convert.ToInt32(Start);
            int l = Length == null || Length is System.Reflection.Missing ? store.Text.Length - s + 1 : Convert.ToInt32(Length);
            return new Characters(store, s - 1, l);
        }
    }

    public class Characters
    {
        readonly TextRange2 range;
        readonly TextStore store;
        internal Characters(TextStore store, int start, int length)
        {
            this.store = store;
            start = Math.Max(0, Math.Min(start, store.Text.Length));
            range = new TextRange2(store, start, Math.Max(0, Math.Min(length, store.Text.Length - start)));
        }
        public string Text { get => range.Text; set => range.Text = value; }
        public string Caption { get => Text; set => Text = value; }
        public int Count => range.Length;
        /// <summary>
        /// This Font acts on the whole text whatever Start and Length were; in Excel,
        /// Characters(...).Font sets only those characters.
        /// </summary>
        public Font Font => new Font(() => store.FontName, v => store.FontName = v);
    }

    public class TextEffectFormat
    {
        readonly TextStore store;
        internal TextEffectFormat(TextStore store) { this.store = store; }
        public string Text { get => store.Text; set => store.Text = value ?? ""; }
        public string FontName { get => store.FontName; set => store.FontName = value; }
    }

    public class Chart
    {
        public Shapes Shapes { get; } = new Shapes();
        public bool HasTitle { get; set; }
        public ChartTitle ChartTitle { get; } = new ChartTitle();
    }

    public class ChartTitle
    {
        public readonly TextStore Store = new TextStore();
        public string Text { get => Store.Text; set => Store.Text = value ?? ""; }
        public string Caption { get => Text; set => Text = value; }
        public ChartFormat Format => new ChartFormat(Store);
        public Font Font => new Font(() => Store.FontName, v => Store.FontName = v);
        public Characters get_Characters(object Start = null, object Length = null) => new TextFrame(Store).Characters(Start, Length);

        internal XElement ToXml()
        {
            var x = new XElement("title", new XAttribute("text", Store.Text));
            if (Store.FontName != null) x.SetAttributeValue("font", Store.FontName);
            if (Store.FontNameFarEast != null) x.SetAttributeValue("fontFarEast", Store.FontNameFarEast);
            return x;
        }

        internal void FromXml(XElement x)
        {
            Store.Text = (string)x.Attribute("text") ?? "";
            Store.FontName = (string)x.Attribute("font");
            Store.FontNameFarEast = (string)x.Attribute("fontFarEast");
        }
    }

    public class ChartFormat
    {
        readonly TextStore store;
        internal ChartFormat(TextStore store) { this.store = store; }
        public TextFrame2 TextFrame2 => new TextFrame2(store);
    }
}
