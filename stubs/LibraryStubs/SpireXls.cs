// Stands in for Spire.Xls as GenerarGrafica calls it: open a workbook, add charts over cell ranges to a sheet,
// name the series, set data labels, legend, border, title and place, and save. The charts are written
// with EPPlus 4 (OfficeOpenXml.Drawing.Chart) into the same file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using OfficeOpenXml;
using OfficeOpenXml.Drawing.Chart;
using Spire.Xls.Charts;

namespace Spire.Xls
{
    public enum ExcelVersion { Version97to2003 }
    public enum ExcelChartType { Column3DClustered, Pie }
    public enum ChartLineWeightType { Medium }

    public class Workbook
    {
        private ExcelPackage _package;
        public WorksheetsCollection Worksheets { get; private set; }

        // The file is read as an Open XML workbook whatever the version named.
        public void LoadFromFile(string fileName, ExcelVersion version)
        {
            // EPPlus 4 writes a sheet's cells unprefixed, so sheets saved with a prefixed SpreadsheetML
            // namespace (as ClosedXML saves them) are first rewritten with it as the default namespace.
            using (var zip = System.IO.Compression.ZipFile.Open(fileName, System.IO.Compression.ZipArchiveMode.Update))
                foreach (var entry in zip.Entries.Where(e => e.FullName.StartsWith("xl/worksheets/") && e.FullName.EndsWith(".xml")).ToList())
                {
                    System.Xml.Linq.XDocument doc;
                    using (var s = entry.Open()) doc = System.Xml.Linq.XDocument.Load(s);
                    var ns = doc.Root.Name.NamespaceName;
                    System.Xml.Linq.Extensions.Attributes(doc.Descendants()).Where(a => a.IsNamespaceDeclaration && a.Value == ns).ToList().ForEach(a => a.Remove());
                    doc.Root.SetAttributeValue("xmlns", ns);
                    var name = entry.FullName;
                    entry.Delete();
                    using (var s = zip.CreateEntry(name).Open()) doc.Save(s, System.Xml.Linq.SaveOptions.DisableFormatting);
                }
            // The sheet parts of the file on disk have already been rewritten by the loop above,
            // and the version argument is never read. Spire.Xls does not change the source file
            // when loading it, and with Version97to2003 it reads the binary .xls format rather
            // than Open XML.
            _package = new ExcelPackage(new FileInfo(fileName));
            Worksheets = new WorksheetsCollection(_package.Workbook.Worksheets.Select(w => new Worksheet(w)).ToList());
        }

        public void Save()
        {
            foreach (var sheet in Worksheets.Items)
                foreach (var chart in sheet.Charts.Items) chart.Write();
            _package.Save();
        }
    }

    public class WorksheetsCollection
    {
        internal readonly List<Worksheet> Items;
        internal WorksheetsCollection(List<Worksheet> items) { Items = items; }
        public Worksheet this[int index] => Items[index];
    }

    public class Worksheet
    {
        internal readonly ExcelWorksheet Sheet;
        internal Worksheet(ExcelWorksheet sheet) { Sheet = sheet; Charts = new ChartsCollection(this); Range = new RangeAccessor(this); }
        public ChartsCollection Charts { get; }
        public RangeAccessor Range { get; }
    }

    public class RangeAccessor
    {
        private readonly Worksheet _sheet;
        internal RangeAccessor(Worksheet sheet) { _sheet = sheet; }
        public CellRange this[string address] => new CellRange(_sheet, new ExcelAddress(address));
    }

    public class CellRange
    {
        internal readonly Worksheet Sheet;
        internal readonly ExcelAddress Address;
        internal CellRange(Worksheet sheet, ExcelAddress address) { Sheet = sheet; Address = address; }
    }

    public class ChartsCollection
    {
        private readonly Worksheet _sheet;
        internal readonly List<Chart> Items = new List<Chart>();
        internal ChartsCollection(Worksheet sheet) { _sheet = sheet; }
        public Chart Add(ExcelChartType type)
        {
            var chart = new Chart(_sheet, type, "Chart" + (_sheet.Sheet.Drawings.Count + Items.Count + 1));
            Items.Add(chart);
            return chart;
        }
    }

    public class Chart
    {
        private readonly Worksheet _sheet;
        private readonly ExcelChartType _type;
        private readonly string _name;
        private CellRange _dataRange;
        private bool _seriesDataFromRange = true;
        private string _categories;

        internal Chart(Worksheet sheet, ExcelChartType type, string name)
        {
            _sheet = sheet; _type = type; _name = name;
            Legend = new ChartLegend(this);
        }

        public ChartSeries Series { get; } = new ChartSeries();
        public ChartLegend Legend { get; }
        public ChartArea ChartArea { get; } = new ChartArea();
        public ChartTitleArea ChartTitleArea { get; } = new ChartTitleArea();
        public string ChartTitle { get; set; }
        public int LeftColumn { get; set; } = 1;
        public int TopRow { get; set; } = 1;
        public int RightColumn { get; set; } = 8;
        public int BottomRow { get; set; } = 16;

        public CellRange DataRange { get => _dataRange; set { _dataRange = value; Build(); } }
        public bool SeriesDataFromRange { get => _seriesDataFromRange; set { _seriesDataFromRange = value; Build(); } }

        // Series from the range: with SeriesDataFromRange each row is a series, else each column. Leading
        // text lines across the series become the categories; a text line before the values gives the names.
        private void Build()
        {
            Series.Items.Clear();
            if (_dataRange == null) return;
            var ws = _sheet.Sheet;
            var a = _dataRange.Address;
            bool byRow = _seriesDataFromRange;
            int s0 = byRow ? a.Start.Row : a.Start.Column, s1 = byRow ? a.End.Row : a.End.Column;
            int p0 = byRow ? a.Start.Column : a.Start.Row, p1 = byRow ? a.End.Column : a.End.Row;
            Func<int, int, ExcelRange> cell = (s, p) => byRow ? ws.Cells[s, p] : ws.Cells[p, s];
            Func<ExcelRange, bool> isText = c => string.IsNullOrEmpty(c.Formula) && c.Value != null && !(c.Value is IConvertible v && v.GetTypeCode() != TypeCode.String && v.GetTypeCode() != TypeCode.Boolean);
            Func<ExcelRange, bool> isNumber = c => !string.IsNullOrEmpty(c.Formula) || (c.Value != null && !isText(c));

            var first = s0;
            while (first < s1 && Enumerable.Range(p0 + 1, Math.Max(0, p1 - p0)).All(p => !isNumber(cell(first, p)))) first++;
            var header = p0 < p1 && Enumerable.Range(first, s1 - first + 1).All(s => !isNumber(cell(s, p0)))
                && Enumerable.Range(first, s1 - first + 1).Any(s => isText(cell(s, p0)));
            var v0 = header ? p0 + 1 : p0;
            ExcelRange span(int sa, int sb, int pa, int pb) => byRow ? ws.Cells[sa, pa, sb, pb] : ws.Cells[pa, sa, pb, sb];
            _categories = first > s0 ? span(s0, first - 1, v0, p1).FullAddressAbsolute : null;
            for (var s = first; s <= s1; s++)
                Series.Items.Add(new ChartSerie(span(s, s, v0, p1).FullAddressAbsolute, header ? Convert.ToString(cell(s, p0).Value) : "Series" + (s - first + 1)));
        }

        internal void Write()
        {
            var ws = _sheet.Sheet;
            var chart = ws.Drawings.AddChart(_name, _type == ExcelChartType.Pie ? eChartType.Pie : eChartType.ColumnClustered3D);
            foreach (var s in Series.Items)
            {
                var serie = _categories == null ? chart.Series.Add(s.Values, null) : chart.Series.Add(s.Values, _categories);
                serie.Header = s.Name;
                var labels = s.DataPoints.DefaultDataPoint.DataLabels;
                var dl = serie is ExcelPieChartSerie pie ? pie.DataLabel : ((ExcelBarChartSerie)serie).DataLabel;
                dl.ShowValue = labels.HasValue;
                dl.ShowSeriesName = labels.HasSeriesName;
                dl.ShowPercent = labels.HasPercentage;
            }
            if (ChartTitle != null)
            {
                chart.Title.Text = ChartTitle;
                var f = ChartTitleArea.Font;
                if (f.FontName != null) chart.Title.Font.LatinFont = f.FontName;
                if (f.Size > 0) chart.Title.Font.Size = (float)f.Size;
                chart.Title.Font.Bold = f.IsBold;
            }
            if (ChartArea.Border.Color is System.Drawing.Color c && !c.IsEmpty)
            {
                chart.Border.Fill.Color = c;
                // ChartBorder.Weight is never read, so every coloured border gets this width. In
                // Spire.Xls the border width comes from Weight.
                chart.Border.Width = 2; // Medium
            }
            chart.From.Column = LeftColumn - 1; chart.From.ColumnOff = 0;
            chart.From.Row = TopRow - 1; chart.From.RowOff = 0;
            chart.To.Column = RightColumn - 1; chart.To.ColumnOff = 0;
            chart.To.Row = BottomRow - 1; chart.To.RowOff = 0;
            EditXml(chart.ChartXml);
        }

        // What EPPlus 4 has no property for: legend entries deleted, label rotation, text categories.
        private void EditXml(XmlDocument xml)
        {
            const string C = "http://schemas.openxmlformats.org/drawingml/2006/chart", A = "http://schemas.openxmlformats.org/drawingml/2006/main";
            var ns = new XmlNamespaceManager(xml.NameTable);
            ns.AddNamespace("c", C);
            XmlElement El(string name, string val = null, string ns1 = C)
            {
                var e = xml.CreateElement(name.Substring(0, 1), name.Substring(2), ns1);
                if (val != null) e.SetAttribute("val", val);
                return e;
            }
            var sers = xml.SelectNodes("//c:ser", ns);
            for (var i = 0; i < Series.Items.Count && i < sers.Count; i++)
            {
                var angle = Series.Items[i].DataPoints.DefaultDataPoint.DataLabels.TextRotationAngle;
                var dLbls = sers[i].SelectSingleNode("c:dLbls", ns);
                if (angle != 0 && dLbls != null)
                {
                    var txPr = El("c:txPr");
                    var body = El("a:bodyPr", null, A);
                    body.SetAttribute("rot", (-(angle > 180 ? 360 - angle : angle) * 60000).ToString());
                    txPr.AppendChild(body);
                    txPr.AppendChild(El("a:lstStyle", null, A));
                    var p = El("a:p", null, A);
                    p.AppendChild(El("a:pPr", null, A)).AppendChild(El("a:defRPr", null, A));
                    txPr.AppendChild(p);
                    var before = dLbls.SelectSingleNode("c:dLblPos|c:showLegendKey|c:showVal", ns);
                    dLbls.InsertBefore(txPr, before);
                }
                if (_type == ExcelChartType.Column3DClustered && dLbls?.SelectSingleNode("c:dLblPos", ns) is XmlNode lblPos) dLbls.RemoveChild(lblPos); // no label position in 3-D charts
                var catRef = sers[i].SelectSingleNode("c:cat/*", ns);
                if (catRef != null && _categories != null)
                {
                    var cat = new ExcelAddress(_categories);
                    var text = El(cat.Columns > 1 && cat.Rows > 1 ? "c:multiLvlStrRef" : "c:strRef");
                    text.AppendChild(El("c:f")).InnerText = catRef.SelectSingleNode("c:f", ns).InnerText;
                    catRef.ParentNode.ReplaceChild(text, catRef);
                }
            }
            var legend = xml.SelectSingleNode("//c:legend", ns);
            if (legend == null) return;
            var pos = legend.SelectSingleNode("c:legendPos", ns);
            for (var i = Series.Items.Count - 1; i >= 0; i--)
            {
                if (!Series.Items[i].LegendDeleted) continue;
                var entry = El("c:legendEntry");
                entry.AppendChild(El("c:idx", i.ToString()));
                entry.AppendChild(El("c:delete", "1"));
                if (pos != null) legend.InsertAfter(entry, pos); else legend.PrependChild(entry);
            }
        }
    }

    public class ChartSeries : IEnumerable<ChartSerie>
    {
        internal readonly List<ChartSerie> Items = new List<ChartSerie>();
        public ChartSerie this[int index] => Items[index];
        public void RemoveAt(int index) => Items.RemoveAt(index);
        public IEnumerator<ChartSerie> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ChartLegend
    {
        private readonly Chart _chart;
        internal ChartLegend(Chart chart) { _chart = chart; }
        public LegendEntriesCollection LegendEntries => new LegendEntriesCollection(_chart);
    }

    public class LegendEntriesCollection
    {
        private readonly Chart _chart;
        internal LegendEntriesCollection(Chart chart) { _chart = chart; }
        public LegendEntry this[int index] => new LegendEntry(_chart.Series[index]);
    }

    // A legend entry belongs to the series at its place when taken; deleting it hides that series' entry.
    public class LegendEntry
    {
        private readonly ChartSerie _serie;
        internal LegendEntry(ChartSerie serie) { _serie = serie; }
        public void Delete() => _serie.LegendDeleted = true;
    }

    public class ChartArea
    {
        public ChartBorder Border { get; } = new ChartBorder();
    }

    public class ChartBorder
    {
        public ChartLineWeightType Weight { get; set; }
        public System.Drawing.Color Color { get; set; }
    }

    public class ChartTitleArea
    {
        public ChartFont Font { get; } = new ChartFont();
    }

    public class ChartFont
    {
        public string FontName { get; set; }
        public double Size { get; set; }
        public bool IsBold { get; set; }
    }
}

namespace Spire.Xls.Charts
{
    public class ChartSerie
    {
        internal readonly string Values;
        internal bool LegendDeleted;
        internal ChartSerie(string values, string name) { Values = values; Name = name; }
        public string Name { get; set; }
        public ChartDataPointsCollection DataPoints { get; } = new ChartDataPointsCollection();
    }

    public class ChartDataPointsCollection
    {
        public ChartDataPoint DefaultDataPoint { get; } = new ChartDataPoint();
    }

    public class ChartDataPoint
    {
        public ChartDataLabels DataLabels { get; } = new ChartDataLabels();
    }

    public class ChartDataLabels
    {
        public bool HasValue { get; set; }
        public bool HasSeriesName { get; set; }
        public bool HasPercentage { get; set; }
        public int TextRotationAngle { get; set; }
    }
}
