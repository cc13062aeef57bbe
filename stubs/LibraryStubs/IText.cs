// Stands in for iText 7 (iText.Layout, iText.Layout.Element/Borders/Properties, iText.Kernel.Pdf/Font/Colors,
// iText.IO.Image) as PrintPDFService calls it: documents of nested tables, paragraphs and images, laid out
// here and written as PDF by PDFsharp.
using System;
using System.Collections.Generic;
using System.IO;
using iText.Kernel.Colors;
using iText.Kernel.Font;
using iText.Layout.Borders;
using iText.Layout.Element;
using iText.Layout.Properties;
using PdfSharp.Drawing;

namespace iText.Kernel.Colors
{
    public class Color
    {
        internal readonly XColor X;
        protected Color(int r, int g, int b) { X = XColor.FromArgb(r, g, b); }
    }

    public class DeviceRgb : Color
    {
        public DeviceRgb(int r, int g, int b) : base(r, g, b) { }
    }

    public static class ColorConstants
    {
        public static readonly Color BLACK = new DeviceRgb(0, 0, 0);
        public static readonly Color WHITE = new DeviceRgb(255, 255, 255);
        public static readonly Color LIGHT_GRAY = new DeviceRgb(192, 192, 192);
    }
}

namespace iText.Kernel.Font
{
    public class PdfFont
    {
        internal readonly string Family;
        internal readonly bool Bold;
        internal PdfFont(string name)
        {
            var n = name.ToLowerInvariant();
            // Only a substring of the name is matched to choose one of three DejaVu families plus
            // a bold flag, and no font program is loaded, unlike iText, which uses the named font
            // itself.
            Family = n.Contains("courier") ? "DejaVu Sans Mono" : n.Contains("times") ? "DejaVu Serif" : "DejaVu Sans";
            Bold = n.Contains("bold");
        }
    }

    public static class PdfFontFactory
    {
        public static PdfFont CreateFont(string fontProgram) => new PdfFont(fontProgram);
    }
}

namespace iText.IO.Image
{
    public class ImageData
    {
        internal readonly XImage Image;
        internal ImageData(XImage image) { Image = image; }
    }

    public static class ImageDataFactory
    {
        // Decodes at once, so bytes that are no image fail here as they do for the caller's try block.
        public static ImageData Create(byte[] bytes)
        {
            var img = XImage.FromStream(new MemoryStream(bytes, false));
            if (img.PixelWidth <= 0 || img.PixelHeight <= 0) throw new ArgumentException("Image has no size");
            return new ImageData(img);
        }
    }
}

namespace iText.Kernel.Pdf
{
    public class PdfWriter
    {
        internal readonly Stream Stream;
        public PdfWriter(Stream stream) { Stream = stream; }
    }

    public class PdfDocument
    {
        internal readonly PdfWriter Writer;
        internal bool Closed;
        public PdfDocument(PdfWriter writer) { Writer = writer; }
        /// <summary>
        /// This only sets the flag. If it runs before Document.Close, that Close returns at once
        /// and no PDF is written, whereas iText's PdfDocument.Close itself finishes and writes the
        /// file.
        /// </summary>
        public void Close() { Closed = true; }
    }
}

namespace iText.Layout.Properties
{
    public enum TextAlignment { LEFT, CENTER, RIGHT, JUSTIFIED, JUSTIFIED_ALL }
    public enum HorizontalAlignment { LEFT, CENTER }
    public enum VerticalAlignment { TOP, MIDDLE }

    public class UnitValue
    {
        internal readonly bool Percent;
        internal readonly float Value;
        private UnitValue(bool percent, float value) { Percent = percent; Value = value; }
        public static UnitValue CreatePercentValue(float value) => new UnitValue(true, value);
        public static UnitValue CreatePointValue(float value) => new UnitValue(false, value);
        public static UnitValue[] CreatePercentArray(float[] values) => Array.ConvertAll(values, CreatePercentValue);
        internal float Of(float total) => Percent ? total * Value / 100f : Value;
    }
}

namespace iText.Layout.Borders
{
    public abstract class Border
    {
        public static readonly Border NO_BORDER = null;
        internal readonly Color Color;
        internal readonly float Width;
        protected Border(Color color, float width) { Color = color; Width = width; }
    }

    public class SolidBorder : Border
    {
        public SolidBorder(Color color, float width) : base(color, width) { }
    }
}

namespace iText.Layout.Element
{
    public interface IBlockElement { }

    // Properties the callers set; font ones pass on to the children, the others belong to the element.
    public abstract class BlockElement<T> : IBlockElement where T : BlockElement<T>
    {
        internal float? FontSize;
        internal Color FontColor, Background;
        internal bool Bold;
        internal TextAlignment? TextAlign;
        internal PdfFont Font;
        internal Border Border;
        internal bool BorderSet;
        internal float? Padding;
        internal HorizontalAlignment HAlign;
        internal VerticalAlignment VAlign;
        internal UnitValue Width;

        private T Me => (T)this;
        public T SetFont(PdfFont font) { Font = font; return Me; }
        public T SetFontSize(float size) { FontSize = size; return Me; }
        public T SetFontColor(Color color) { FontColor = color; return Me; }
        public T SetBold() { Bold = true; return Me; }
        public T SetTextAlignment(TextAlignment alignment) { TextAlign = alignment; return Me; }
        public T SetBackgroundColor(Color color) { Background = color; return Me; }
        public T SetBorder(Border border) { Border = border; BorderSet = true; return Me; }
        public T SetPadding(float padding) { Padding = padding; return Me; }
        public T SetMargin(float margin) => Me; // cells and tables here have no margins
        public T SetHorizontalAlignment(HorizontalAlignment alignment) { HAlign = alignment; return Me; }
        public T SetVerticalAlignment(VerticalAlignment alignment) { VAlign = alignment; return Me; }
        public T SetWidth(UnitValue width) { Width = width; return Me; }
    }

    public class Paragraph : BlockElement<Paragraph>
    {
        internal readonly string Text;
        public Paragraph(string text) { Text = text ?? ""; }
    }

    public class Image : BlockElement<Image>
    {
        internal readonly iText.IO.Image.ImageData Data;
        public Image(iText.IO.Image.ImageData data) { Data = data; }
    }

    public class Cell : BlockElement<Cell>
    {
        internal readonly int RowSpan, ColSpan;
        internal readonly List<IBlockElement> Children = new List<IBlockElement>();
        public Cell() : this(1, 1) { }
        public Cell(int rowspan, int colspan) { RowSpan = Math.Max(1, rowspan); ColSpan = Math.Max(1, colspan); }
        public Cell Add(IBlockElement element) { Children.Add(element); return this; }
    }

    public class Table : BlockElement<Table>
    {
        internal readonly UnitValue[] Columns;
        internal readonly List<Cell> Cells = new List<Cell>();
        public Table(UnitValue[] columnWidths) { Columns = columnWidths; }
        public Table AddCell(Cell cell) { Cells.Add(cell); return this; }
    }
}

namespace iText.Layout
{
    public class Document
    {
        private readonly iText.Kernel.Pdf.PdfDocument _pdf;
        private readonly List<IBlockElement> _blocks = new List<IBlockElement>();
        public Document(iText.Kernel.Pdf.PdfDocument pdf) { _pdf = pdf; }
        /// <summary>
        /// Elements are only collected here, and layout and writing wait for Close, while iText
        /// lays out each element as it is added.
        /// </summary>
        public Document Add(IBlockElement element) { _blocks.Add(element); return this; }

        public void Close()
        {
            if (_pdf.Closed) return;
            Renderer.PageWriter.Write(_blocks, _pdf.Writer.Stream);
            _pdf.Close();
        }
    }
}
