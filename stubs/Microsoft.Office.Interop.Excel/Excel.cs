// Stand-in for Excel's interop assembly (there is no Office and no COM here): it keeps workbooks,
// named sheets and pasted cell text in memory, and Workbook.SaveAs writes them to the named file as
// tab-separated text (per sheet: its name on one line, then one line per row, then a blank line); made
// visible, it writes the same text to standard output.
// Only the members that 003_SplitALVAREL calls (Module1.13.vb, Module1.33.vb, Module1.40.vb).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    // The ProgId lets CreateObject("Excel.Application") find this class on Mono.
    [ProgId("Excel.Application")]
    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();

        // There is no window here: made visible, Excel shows its workbooks on standard output as SaveAs writes them.
        public bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                if (value) foreach (Workbook book in Workbooks.open) Console.Write(book.Text());
            }
        }
        bool visible;
        public bool DisplayAlerts { get; set; } = true;

        // Quitting closes every workbook; what was not saved is lost.
        public void Quit() { Workbooks.open.Clear(); }
    }

    public class Workbooks
    {
        internal readonly List<Workbook> open = new List<Workbook>();

        public Workbook Add()
        {
            var book = new Workbook();
            open.Add(book);
            return book;
        }
    }

    public class Workbook
    {
        public Workbook()
        {
            Sheets = new Sheets();
            Sheets.New(0);
            Styles = new List<Style> { new Style(this, true) };   // a new workbook holds only built-in styles
        }

        public Sheets Sheets { get; }
        public Sheets Worksheets => Sheets;
        public List<Style> Styles { get; }

        public void SaveAs(string Filename) { File.WriteAllText(Filename, Text()); }

        internal string Text()
        {
            var text = new StringBuilder();
            foreach (Worksheet sheet in Sheets)
            {
                text.AppendLine(sheet.Name);
                int rows = sheet.cells.Count == 0 ? 0 : sheet.cells.Keys.Max(k => k.Row);
                for (int r = 1; r <= rows; r++)
                {
                    int cols = sheet.cells.Keys.Where(k => k.Row == r).Select(k => k.Col).DefaultIfEmpty(0).Max();
                    text.AppendLine(string.Join("\t", Enumerable.Range(1, cols).Select(c =>
                        sheet.cells.TryGetValue((r, c), out string value) ? value : "")));
                }
                text.AppendLine();
            }
            return text.ToString();
        }
    }

    public class Sheets : IEnumerable
    {
        readonly List<Worksheet> list = new List<Worksheet>();
        int made;

        // A sheet is found by its 1-based number or by its name, compared without case as Excel does.
        public Worksheet this[object Index] => Index is string name
            ? list.First(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            : list[Convert.ToInt32(Index) - 1];

        public Worksheet Add(Worksheet After) => New(list.IndexOf(After) + 1);

        internal Worksheet New(int at)
        {
            var sheet = new Worksheet { Name = "Sheet" + (++made) };
            list.Insert(at, sheet);
            return sheet;
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Worksheet
    {
        internal readonly Dictionary<(int Row, int Col), string> cells = new Dictionary<(int Row, int Col), string>();
        internal readonly Dictionary<string, string> formats = new Dictionary<string, string>();
        internal Range selection;

        internal Worksheet() { selection = Range("A1"); }

        public string Name { get; set; }
        public Range Columns => new Range(this, 1, 1, "");

        // Cell addresses such as "A1"; a missing row number means row 1.
        public Range Range(string Cell)
        {
            string letters = new string(Cell.TakeWhile(char.IsLetter).ToArray());
            string digits = Cell.Substring(letters.Length);
            return new Range(this, digits == "" ? 1 : int.Parse(digits), ColumnOf(letters), Cell.ToUpper());
        }

        internal static int ColumnOf(string letters) =>
            letters.ToUpper().Aggregate(0, (n, ch) => n * 26 + ch - 'A' + 1);

        // There is only one window here, so activating a sheet changes nothing.
        public void Activate() { }

        // Clipboard text goes into the cells from the selected one on: tabs part columns, line breaks rows.
        public void Paste()
        {
            string[] lines = System.Windows.Forms.Clipboard.GetText().Replace("\r\n", "\n").Split('\n');
            for (int r = 0; r < lines.Length; r++)
            {
                string[] fields = lines[r].Split('\t');
                for (int c = 0; c < fields.Length; c++)
                    if (fields[c] != "") cells[(selection.Row + r, selection.Column + c)] = fields[c];
            }
        }
    }

    public class Range
    {
        readonly Worksheet sheet;
        readonly string address;
        internal readonly int Row, Column;

        internal Range(Worksheet sheet, int row, int column, string address)
        {
            this.sheet = sheet; Row = row; Column = column; this.address = address;
        }

        // Columns("C"): one column of the sheet.
        public Range this[string Column] => new Range(sheet, 1, Worksheet.ColumnOf(Column), Column.ToUpper() + ":" + Column.ToUpper());

        public string NumberFormat
        {
            get => sheet.formats.TryGetValue(address, out string format) ? format : "General";
            set => sheet.formats[address] = value;
        }

        public void Select() { sheet.selection = this; }

        // Column widths are not kept in text, so there is nothing to fit.
        public void AutoFit() { }
    }

    public class Style
    {
        readonly Workbook book;

        internal Style(Workbook book, bool builtIn) { this.book = book; BuiltIn = builtIn; }

        public bool BuiltIn { get; }

        public void Delete() { book.Styles.Remove(this); }
    }

    // A text box of a sheet: its text and selection.
    public class TextBox
    {
        public string Text { get; set; } = "";
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }

        // There is no window here to take the focus.
        public void Focus() { }
    }
}
