// Part of the iText 7 stand-in: lays out the added blocks (tables with spans, paragraphs, images) on A4
// pages and draws them with PDFsharp, fonts read from the machine's font files
// (Liberation Sans, which has Helvetica's widths, else DejaVu Sans Condensed or DejaVu Sans).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using iText.Kernel.Colors;
using iText.Layout.Element;
using iText.Layout.Properties;
using PdfSharp.Drawing;
using PdfSharp.Fonts;

namespace iText.Layout.Renderer
{
    internal sealed class Fonts : IFontResolver
    {
        private static readonly object Gate = new object();
        private readonly Dictionary<string, string> _files = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        internal static void Register()
        {
            lock (Gate)
                if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new Fonts();
        }

        private Fonts()
        {
            foreach (var dir in new[] { "/usr/share/fonts", "/usr/local/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts) })
                if (!string.IsNullOrEmpty(dir) && Directory.Exists(dir))
                    foreach (var f in Directory.EnumerateFiles(dir, "*.ttf", SearchOption.AllDirectories))
                        if (!_files.ContainsKey(Path.GetFileName(f))) _files[Path.GetFileName(f)] = f;
        }

        /// <summary>
        /// The italic flag is never read, so a request for an italic face gets the upright file.
        /// When none of the listed files is on the machine, this throws. iText's default Helvetica
        /// is one of the standard PDF fonts built into iText and needs no font file.
        /// </summary>
        public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
        {
            var b = bold ? "-Bold" : "";
            var names = familyName.EndsWith("Mono") ? new[] { $"DejaVuSansMono{b}.ttf", bold ? "courbd.ttf" : "cour.ttf" }
                : familyName.EndsWith("Serif") ? new[] { $"DejaVuSerif{b}.ttf", bold ? "timesbd.ttf" : "times.ttf" }
                : new[] { bold ? "LiberationSans-Bold.ttf" : "LiberationSans-Regular.ttf", $"DejaVuSansCondensed{b}.ttf", $"DejaVuSans{b}.ttf", bold ? "arialbd.ttf" : "arial.ttf" };
            foreach (var n in names)
                if (_files.TryGetValue(n, out var path)) return new FontResolverInfo(path);
            throw new FileNotFoundException("No font file for " + familyName);
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
    }

    // Resolved text properties: inherited from the enclosing element unless the element sets its own.
    internal sealed class Style
    {
        internal float Size = 12;
        internal XColor Color = XColors.Black;
        internal bool Bold;
        internal TextAlignment Align = TextAlignment.LEFT;
        internal string Family = "DejaVu Sans";

        internal Style With<T>(BlockElement<T> e) where T : BlockElement<T> => new Style
        {
            Size = e.FontSize ?? Size,
            Color = e.FontColor?.X ?? Color,
            Bold = Bold || e.Bold || (e.Font?.Bold ?? false),
            Align = e.TextAlign ?? Align,
            Family = e.Font?.Family ?? Family,
        };

        internal XFont Font => new XFont(Family, Size, Bold ? XFontStyleEx.Bold : XFontStyleEx.Regular);
    }

    // One drawing step at a place on an endless page; Atomic ones (text lines, images) are never cut by a page end.
    internal sealed class Op
    {
        internal double Top, Bottom;
        internal bool Atomic;
        internal Action<XGraphics, double> Draw; // draws with a vertical shift
    }

    internal static class PageWriter
    {
        private const double PageW = 595.28, PageH = 841.89, Margin = 36;
        private static readonly XGraphics Measure = XGraphics.CreateMeasureContext(new XSize(PageW, PageH), XGraphicsUnit.Point, XPageDirection.Downwards);

        internal static void Write(List<IBlockElement> blocks, Stream output)
        {
            Fonts.Register();
            var ops = new List<Op>();
            double y = 0;
            foreach (var b in blocks) y += Block(b, Margin, y, PageW - 2 * Margin, new Style(), ops, HorizontalAlignment.LEFT);

            var pdf = new PdfSharp.Pdf.PdfDocument();
            double start = 0, h = PageH - 2 * Margin;
            do
            {
                var end = start + h;
                for (var moved = true; moved;)
                {
                    moved = false;
                    foreach (var o in ops)
                        if (o.Atomic && o.Top < end && o.Bottom > end && o.Top > start) { end = o.Top; moved = true; }
                }
                var page = pdf.AddPage();
                page.Width = XUnit.FromPoint(PageW);
                page.Height = XUnit.FromPoint(PageH);
                using (var g = XGraphics.FromPdfPage(page))
                {
                    g.IntersectClip(new XRect(0, Margin, PageW, end - start));
                    foreach (var o in ops)
                        if (o.Bottom > start && o.Top < end && (!o.Atomic || o.Top >= start)) o.Draw(g, Margin - start);
                }
                start = end;
            } while (start < y - 0.01);
            pdf.Save(output, false);
        }

        // Lays out one block at (x, y) in the given width; returns its height.
        private static double Block(IBlockElement e, double x, double y, double width, Style st, List<Op> ops, HorizontalAlignment align)
        {
            switch (e)
            {
                // Paragraphs here get no space above or below, and lines are spaced by the font's
                // own line height. iText gives a paragraph 4-point top and bottom margins and a
                // leading of 1.2 times the font size by default, so the same text fills a
                // different height here.
                case Paragraph p: return Text(p.Text, x, y, width, st.With(p), ops);
                case Table t: return TableBlock(t, x, y, width, st.With(t), ops);
                case Image i: return ImageBlock(i, x, y, width, ops, align);
                case Cell c: return TableBlock(new Table(new[] { UnitValue.CreatePercentValue(100) }).AddCell(c), x, y, width, st, ops);
            }
            return 0;
        }

        private static double ImageBlock(Image i, double x, double y, double width, List<Op> ops, HorizontalAlignment align)
        {
            var img = i.Data.Image;
            var w = Math.Min(i.Width?.Of((float)width) ?? img.PixelWidth, width);
            var h = w * img.PixelHeight / img.PixelWidth;
            if (align == HorizontalAlignment.CENTER) x += (width - w) / 2;
            ops.Add(new Op { Top = y, Bottom = y + h, Atomic = true, Draw = (g, dy) => g.DrawImage(img, x, y + dy, w, h) });
            return h;
        }

        private static double Text(string text, double x, double y, double width, Style st, List<Op> ops)
        {
            var font = st.Font;
            var lineH = font.GetHeight();
            var brush = new XSolidBrush(st.Color);
            var lines = Wrap(text, font, width);
            for (var n = 0; n < lines.Count; n++)
            {
                var words = lines[n];
                var top = y + n * lineH;
                var widths = words.Select(wd => Measure.MeasureString(wd, font).Width).ToList();
                var space = Measure.MeasureString(" ", font).Width;
                var used = widths.Sum() + space * (words.Count - 1);
                var justify = st.Align == TextAlignment.JUSTIFIED_ALL || (st.Align == TextAlignment.JUSTIFIED && n < lines.Count - 1);
                var parts = new List<(string s, double x)>();
                if (justify && words.Count > 1)
                {
                    var gap = space + (width - used) / (words.Count - 1);
                    double cx = x;
                    for (var k = 0; k < words.Count; k++) { parts.Add((words[k], cx)); cx += widths[k] + gap; }
                }
                else if (justify && words.Count == 1 && words[0].Length > 1)
                {
                    var extra = (width - used) / (words[0].Length - 1);
                    double cx = x;
                    foreach (var ch in words[0]) { var s = ch.ToString(); parts.Add((s, cx)); cx += Measure.MeasureString(s, font).Width + extra; }
                }
                else
                {
                    var off = st.Align == TextAlignment.RIGHT ? width - used : st.Align == TextAlignment.CENTER ? (width - used) / 2 : 0;
                    parts.Add((string.Join(" ", words), x + off));
                }
                ops.Add(new Op
                {
                    Top = top, Bottom = top + lineH, Atomic = true,
                    Draw = (g, dy) => { foreach (var (s, px) in parts) g.DrawString(s, font, brush, px, top + dy, XStringFormats.TopLeft); }
                });
            }
            return lines.Count * lineH;
        }

        // Words per line; a word wider than the line is cut between characters.
        private static List<List<string>> Wrap(string text, XFont font, double width)
        {
            var lines = new List<List<string>>();
            foreach (var para in text.Replace("\r", "").Split('\n'))
            {
                var line = new List<string>();
                foreach (var word in para.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    var w = word;
                    while (true)
                    {
                        var candidate = line.Count == 0 ? w : string.Join(" ", line) + " " + w;
                        if (Measure.MeasureString(candidate, font).Width <= width + 0.01) { line.Add(w); break; }
                        if (line.Count > 0) { lines.Add(line); line = new List<string>(); continue; }
                        var fit = 1;
                        while (fit < w.Length && Measure.MeasureString(w.Substring(0, fit + 1), font).Width <= width) fit++;
                        lines.Add(new List<string> { w.Substring(0, fit) });
                        w = w.Substring(fit);
                        if (w.Length == 0) break;
                    }
                }
                lines.Add(line);
            }
            return lines;
        }

        private static double TableBlock(Table t, double x, double y, double width, Style st, List<Op> ops)
        {
            var tw = t.Width?.Of((float)width) ?? width;
            var cols = t.Columns.Length;
            var pct = t.Columns.Where(c => c.Percent).Sum(c => c.Value);
            var pts = t.Columns.Where(c => !c.Percent).Sum(c => c.Value);
            var colW = t.Columns.Select(c => c.Percent ? (tw - pts) * c.Value / (pct > 0 ? pct : 100) : c.Value).ToArray();
            var colX = new double[cols + 1];
            for (var i = 0; i < cols; i++) colX[i + 1] = colX[i] + colW[i];

            // Place the cells in the grid, row by row, skipping slots that row spans take.
            var taken = new List<bool[]>();
            var placed = new List<(Cell c, int r, int col, int cs)>();
            int row = 0, colPos = 0;
            foreach (var c in t.Cells)
            {
                while (true)
                {
                    while (taken.Count <= row) taken.Add(new bool[cols]);
                    if (colPos >= cols) { row++; colPos = 0; continue; }
                    if (!taken[row][colPos]) break;
                    colPos++;
                }
                var cs = Math.Min(c.ColSpan, cols - colPos);
                for (var r = row; r < row + c.RowSpan; r++)
                {
                    while (taken.Count <= r) taken.Add(new bool[cols]);
                    for (var k = colPos; k < colPos + cs; k++) taken[r][k] = true;
                }
                placed.Add((c, row, colPos, cs));
                colPos += cs;
            }

            // Lay out each cell's content apart, then size the rows to fit them.
            var rowH = new double[taken.Count];
            var content = new List<(List<Op> ops, double h)>();
            foreach (var (c, r, col, cs) in placed)
            {
                var pad = c.Padding ?? 2;
                var cst = st.With(c);
                var inner = new List<Op>();
                double h = 0;
                foreach (var child in c.Children)
                    h += Block(child, x + colX[col] + pad, h, colX[col + cs] - colX[col] - 2 * pad, cst, inner, c.HAlign);
                content.Add((inner, h + 2 * pad));
                if (c.RowSpan == 1) rowH[r] = Math.Max(rowH[r], h + 2 * pad);
            }
            for (var i = 0; i < placed.Count; i++)
            {
                var (c, r, _, _) = placed[i];
                if (c.RowSpan == 1) continue;
                var last = r + c.RowSpan - 1;
                var have = rowH.Skip(r).Take(c.RowSpan).Sum();
                if (have < content[i].h) rowH[last] += content[i].h - have;
            }
            var rowY = new double[rowH.Length + 1];
            for (var i = 0; i < rowH.Length; i++) rowY[i + 1] = rowY[i] + rowH[i];

            for (var i = 0; i < placed.Count; i++)
            {
                var (c, r, col, cs) = placed[i];
                double cx = x + colX[col], cy = y + rowY[r], cw = colX[col + cs] - colX[col], ch = rowY[r + c.RowSpan] - rowY[r];
                if (c.Background != null)
                {
                    var brush = new XSolidBrush(c.Background.X);
                    ops.Add(new Op { Top = cy, Bottom = cy + ch, Draw = (g, dy) => g.DrawRectangle(brush, cx, cy + dy, cw, ch) });
                }
                // Only MIDDLE moves a cell's content down. A cell set to BOTTOM is filled from the
                // top here, while iText puts its content against the cell's lower edge.
                var shift = cy + (c.VAlign == VerticalAlignment.MIDDLE ? (ch - content[i].h) / 2 : 0);
                foreach (var o in content[i].ops)
                {
                    var d = o.Draw;
                    ops.Add(new Op { Top = o.Top + shift, Bottom = o.Bottom + shift, Atomic = o.Atomic, Draw = (g, dy) => d(g, dy + shift) });
                }
                Frame(c.BorderSet ? c.Border : new iText.Layout.Borders.SolidBorder(ColorConstants.BLACK, 0.5f), cx, cy, cw, ch, ops);
            }
            var height = rowY[rowH.Length];
            if (t.BorderSet) Frame(t.Border, x, y, tw, height, ops);
            return height;
        }

        private static void Frame(iText.Layout.Borders.Border b, double x, double y, double w, double h, List<Op> ops)
        {
            if (b == null || h <= 0) return;
            var pen = new XPen(b.Color.X, b.Width);
            ops.Add(new Op { Top = y - 0.5, Bottom = y + 0.5, Draw = (g, dy) => g.DrawLine(pen, x, y + dy, x + w, y + dy) });
            ops.Add(new Op { Top = y + h - 0.5, Bottom = y + h + 0.5, Draw = (g, dy) => g.DrawLine(pen, x, y + h + dy, x + w, y + h + dy) });
            ops.Add(new Op { Top = y, Bottom = y + h, Draw = (g, dy) => { g.DrawLine(pen, x, y + dy, x, y + h + dy); g.DrawLine(pen, x + w, y + dy, x + w, y + h + dy); } });
        }
    }
}
