// Stands in for Microsoft.Office.Interop.Excel: Excel is a host program reached through COM, which
// is not here. These classes keep the workbook in ClosedXML (values, number formats, fonts, fills,
// borders, hyperlinks, column widths) and write it as .xlsx at SaveAs's path.
using System;
using System.Collections.Generic;
using System.IO;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlBorderWeight { xlThin = 2 }
    public enum XlColorIndex { xlColorIndexAutomatic = -4105 }
    public enum XlSaveAsAccessMode { xlNoChange = 1 }

    public class Application
    {
        public Application() { Workbooks = new Workbooks(); }
        /// <summary>
        /// Visible here only stores the flag and no window appears, unlike Excel, which shows its
        /// application window when this is true.
        /// </summary>
        public bool Visible { get; set; }
        public Workbooks Workbooks { get; }
        public void Quit() => Workbooks.Close();
    }

    public class Workbooks
    {
        readonly List<Workbook> open = new List<Workbook>();
        internal Workbooks() { }
        public Workbook Add() { var wb = new Workbook(this); open.Add(wb); return wb; }
        public void Close() { foreach (var wb in open.ToArray()) wb.Close(); }
        internal void Remove(Workbook wb) => open.Remove(wb);
    }

    public class Workbook
    {
        readonly Workbooks owner;
        internal readonly XLWorkbook Book = new XLWorkbook();
        internal Workbook(Workbooks owner)
        {
            this.owner = owner;
            Worksheets = new Sheets(this);
            Worksheets.Add(); // a new workbook has one sheet, "Hoja1"
        }
        public Sheets Worksheets { get; }

        // Excel paths use "\"; here they are turned into this system's separator.
        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange)
            => Book.SaveAs(Convert.ToString(Filename).Replace('\\', Path.DirectorySeparatorChar));

        public void Close() { owner.Remove(this); Book.Dispose(); }
    }

    public class Sheets
    {
        readonly Workbook book;
        readonly List<Worksheet> sheets = new List<Worksheet>();
        internal Sheets(Workbook book) { this.book = book; }
        // 1-based
        public object this[object Index] => sheets[Convert.ToInt32(Index) - 1];
        /// <summary>
        /// The new sheet is appended after the others and is not activated, whereas Excel inserts a
        /// new sheet before the active one and makes it active.
        /// </summary>
        public Worksheet Add()
        {
            var ws = new Worksheet(book.Book.Worksheets.Add("Hoja" + (sheets.Count + 1)));
            sheets.Add(ws);
            return ws;
        }
    }

    public class Worksheet
    {
        internal readonly IXLWorksheet Sheet;
        internal Worksheet(IXLWorksheet sheet) { Sheet = sheet; }
        public void Activate() => Sheet.SetTabActive();
        public Range Cells => new Range(this, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber);

        // Range("A1") or Range("A1", "C3"): the rectangle from the first cell to the second.
        public Range Range(object Cell1, object Cell2 = null)
        {
            var a = Sheet.Range(Convert.ToString(Cell1)).RangeAddress;
            var b = Cell2 == null ? a : Sheet.Range(Convert.ToString(Cell2)).RangeAddress;
            return new Range(this, Math.Min(a.FirstAddress.RowNumber, b.FirstAddress.RowNumber), Math.Min(a.FirstAddress.ColumnNumber, b.FirstAddress.ColumnNumber),
                Math.Max(a.LastAddress.RowNumber, b.LastAddress.RowNumber), Math.Max(a.LastAddress.ColumnNumber, b.LastAddress.ColumnNumber));
        }
    }

    public class Range
    {
        internal readonly Worksheet Owner;
        internal readonly int Row1, Col1, Row2, Col2;
        internal Range(Worksheet owner, int row1, int col1, int row2, int col2) { Owner = owner; Row1 = row1; Col1 = col1; Row2 = row2; Col2 = col2; }

        IXLWorksheet Sheet => Owner.Sheet;
        bool WholeColumns => Row1 == 1 && Row2 == XLHelper.MaxRowNumber;
        internal IXLStyle Style => WholeColumns ? Sheet.Columns(Col1, Col2).Style : Sheet.Range(Row1, Col1, Row2, Col2).Style;
        IXLCell First => Sheet.Cell(Row1, Col1);

        // Cells(row, column) inside this range; the column may be a number or letters ("A", "AB").
        public object this[object RowIndex, object ColumnIndex = null]
        {
            get => CellAt(RowIndex, ColumnIndex);
            set => CellAt(RowIndex, ColumnIndex).Value = value;
        }
        Range CellAt(object row, object column)
        {
            int r = Row1 + Convert.ToInt32(row) - 1;
            int c = Col1 - 1 + (column is string letters ? XLHelper.GetColumnNumberFromLetter(letters) : Convert.ToInt32(column ?? 1));
            return new Range(Owner, r, c, r, c);
        }

        public object Value
        {
            // Reading gives only the first cell's value, whereas Excel returns a two-dimensional
            // array for a range of more than one cell.
            get => First.Value;
            set
            {
                foreach (var cell in Sheet.Range(Row1, Col1, Row2, Col2).Cells(false))
                    if (value == null || value is DBNull) cell.Clear(XLClearOptions.Contents); else cell.Value = value;
            }
        }

        public object NumberFormat { get => First.Style.NumberFormat.Format; set => Style.NumberFormat.Format = Convert.ToString(value); }
        public Font Font => new Font(this);
        public Interior Interior => new Interior(this);
        public Range EntireColumn => new Range(Owner, 1, Col1, XLHelper.MaxRowNumber, Col2);
        public Range Rows => this;
        public Range Columns => this;
        public Hyperlinks Hyperlinks => new Hyperlinks();

        // a thin line around the range in the automatic colour, black
        public object BorderAround(object LineStyle = null, XlBorderWeight Weight = XlBorderWeight.xlThin, XlColorIndex ColorIndex = XlColorIndex.xlColorIndexAutomatic)
        {
            // LineStyle, Weight and ColorIndex are ignored, so every call draws the same border,
            // unlike Excel, which draws the style, weight and colour asked for.
            var border = Sheet.Range(Row1, Col1, Row2, Col2).Style.Border;
            border.OutsideBorder = XLBorderStyleValues.Thin;
            border.OutsideBorderColor = XLColor.Black;
            return true;
        }

        // The width that fits the cells of this range, column by column.
        public object AutoFit()
        {
            int last = WholeColumns ? Sheet.LastRowUsed()?.RowNumber() ?? 1 : Row2;
            for (int c = Col1; c <= Col2; c++) Sheet.Column(c).AdjustToContents(Row1, last);
            return true;
        }

        public object Select() { Sheet.Range(Row1, Col1, Row2, Col2).Select(); return true; }
    }

    public class Font
    {
        readonly Range range;
        internal Font(Range range) { this.range = range; }
        public object Size { get => range.Style.Font.FontSize; set => range.Style.Font.FontSize = Convert.ToDouble(value); }
        public object Bold { get => range.Style.Font.Bold; set => range.Style.Font.Bold = Convert.ToBoolean(value); }
        public object Color { get => range.Style.Font.FontColor; set => range.Style.Font.FontColor = Interior.ToColor(value); }
    }

    public class Interior
    {
        readonly Range range;
        internal Interior(Range range) { this.range = range; }
        /// <summary>
        /// Reading gives ClosedXML's XLColor, not the red + green * 256 + blue * 65536 number Excel
        /// returns. Font.Color reads the same way.
        /// </summary>
        public object Color { get => range.Style.Fill.BackgroundColor; set => range.Style.Fill.BackgroundColor = ToColor(value); }

        // Excel colours are numbers red + green * 256 + blue * 65536, as RGB() makes them.
        internal static XLColor ToColor(object value)
        {
            int bgr = Convert.ToInt32(value);
            return XLColor.FromArgb(bgr & 0xFF, (bgr >> 8) & 0xFF, (bgr >> 16) & 0xFF);
        }
    }

    public class Hyperlinks
    {
        // Links the anchor's cells to the address (a web address or a file path).
        public object Add(object Anchor, string Address)
        {
            var a = (Range)Anchor;
            var cell = a.Owner.Sheet.Cell(a.Row1, a.Col1);
            var target = Uri.TryCreate(Address, UriKind.Absolute, out var uri) ? uri : new Uri(Address.Replace('\\', '/'), UriKind.Relative);
            cell.Hyperlink = new XLHyperlink(target);
            return cell.Hyperlink;
        }
    }
}
