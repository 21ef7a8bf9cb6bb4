// Stands in for the DevExpress WinForms reports and printing system: a report reads its bands and their labels from an XML
// layout file, takes its rows from the data set and members the program sets, and its preview prints the bands through
// WinForms printing.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.Linq;

namespace DevExpress.XtraPrinting
{
    public enum CommandVisibility { None, Menu, Toolbar, All }
    public enum PrintingSystemCommand { None = 0 }
    public class PrintingSystem
    {
        // The preview window has no command buttons to hide.
        public void SetCommandVisibility(PrintingSystemCommand c, CommandVisibility v) { }
    }
}

namespace DevExpress.XtraReports.UI
{
    // A band keeps its layout element: its height (hundredths of an inch) and its controls.
    public class Band : Component
    {
        public string Name { get; set; } = "";
        internal string Kind = "";
        internal XElement Layout;
        internal float Height => Layout == null ? 25 : ReportLayout.Num(Layout, "HeightF", 25);
    }
    public class DetailBand : Band { }
    public class DetailReportBand : Band
    {
        public string DataMember { get; set; } = "";
        public object DataSource { get; set; }
        public List<Band> Bands { get; } = new List<Band>();
    }

    // A report: its layout file gives the bands; DataSource and DataMember pick the rows it shows.
    public class XtraReport : Component
    {
        public List<Band> Bands { get; } = new List<Band>();
        public object DataSource { get; set; }
        public string DataMember { get; set; } = "";
        public string Name { get; set; } = "";
        public string DisplayName { get; set; } = "";
        internal XElement Layout;
        public void LoadLayout(string path)
        {
            Bands.Clear(); Layout = null;
            Name = Path.GetFileNameWithoutExtension(path);
            XElement x;
            try { x = XElement.Load(path); } catch (System.Xml.XmlException) { return; }
            Layout = x;
            DisplayName = (string)x.Attribute("DisplayName") ?? "";
            if (DataMember.Length == 0) DataMember = (string)x.Attribute("DataMember") ?? "";
            Bands.AddRange(ReportLayout.ReadBands(x));
        }
    }

    internal static class ReportLayout
    {
        internal static string Kind(XElement e) { var t = ((string)e.Attribute("ControlType") ?? e.Name.LocalName).Split(',')[0]; return t.Substring(t.LastIndexOf('.') + 1); }
        internal static float Num(XElement e, string name, float def) => float.TryParse((string)e.Attribute(name), NumberStyles.Float, CultureInfo.InvariantCulture, out var v) ? v : def;
        internal static PointF Pair(XElement e, string name)
        {
            var p = ((string)e.Attribute(name) ?? "").Split(',');
            float.TryParse(p[0], NumberStyles.Float, CultureInfo.InvariantCulture, out var a);
            float b = 0; if (p.Length > 1) float.TryParse(p[1], NumberStyles.Float, CultureInfo.InvariantCulture, out b);
            return new PointF(a, b);
        }
        internal static IEnumerable<Band> ReadBands(XElement owner) => owner.Element("Bands")?.Elements().Select(ReadBand).ToList() ?? new List<Band>();
        static Band ReadBand(XElement e)
        {
            var kind = Kind(e);
            Band b = kind == "DetailReportBand" ? new DetailReportBand { DataMember = (string)e.Attribute("DataMember") ?? "" } : kind == "DetailBand" ? new DetailBand() : new Band();
            b.Name = (string)e.Attribute("Name") ?? ""; b.Kind = kind; b.Layout = e;
            if (b is DetailReportBand d) d.Bands.AddRange(ReadBands(e));
            return b;
        }
    }

    // Lays the report's bands out row by row (a detail band for each row, each detail report band for its child rows)
    // and prints them, page after page, at the places the layout gives their controls.
    internal class ReportDocument : PrintDocument
    {
        readonly XtraReport report;
        readonly List<KeyValuePair<Band, DataRow>> flow = new List<KeyValuePair<Band, DataRow>>();
        int next;
        List<Band> pageHeaders = new List<Band>(), pageFooters = new List<Band>();
        internal ReportDocument(XtraReport r)
        {
            report = r; DocumentName = r.DisplayName.Length > 0 ? r.DisplayName : r.Name;
            // Margins as the layout gives them (hundredths of an inch, as WinForms printing counts).
            var m = ((string)r.Layout?.Attribute("Margins") ?? "").Split(',').Select(v => int.TryParse(v.Trim(), out var n) ? n : -1).ToArray();
            if (m.Length == 4 && m.All(n => n >= 0)) DefaultPageSettings.Margins = new Margins(m[0], m[1], m[2], m[3]);
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            flow.Clear(); next = 0;
            var ds = report.DataSource as DataSet ?? (report.DataSource as DataTable)?.DataSet;
            var main = report.DataSource as DataTable ?? (ds == null ? null : ds.Tables.Contains(report.DataMember) ? ds.Tables[report.DataMember] : ds.Tables.Count > 0 ? ds.Tables[0] : null);
            var bands = report.Bands.Any(b => b.Layout?.Element("Controls") != null || b is DetailReportBand) ? report.Bands : Plain(ds, main);
            pageHeaders = bands.Where(b => b.Kind == "PageHeaderBand").ToList();
            pageFooters = bands.Where(b => b.Kind == "PageFooterBand").ToList();
            Flow(bands.Except(pageHeaders), main?.Rows.Cast<DataRow>().ToList() ?? new List<DataRow>(), ds);
        }

        void Flow(IEnumerable<Band> bands, List<DataRow> rows, DataSet ds)
        {
            var list = bands.ToList();
            foreach (var b in list.Where(b => b.Kind == "ReportHeaderBand" || b.Kind == "GroupHeaderBand")) flow.Add(new KeyValuePair<Band, DataRow>(b, rows.FirstOrDefault()));
            foreach (var r in rows)
            {
                foreach (var b in list.Where(b => b.Kind == "DetailBand")) flow.Add(new KeyValuePair<Band, DataRow>(b, r));
                foreach (var d in list.OfType<DetailReportBand>()) Flow(d.Bands, Children(r, d.DataMember, ds), ds);
            }
            foreach (var b in list.Where(b => b.Kind == "GroupFooterBand" || b.Kind == "ReportFooterBand")) flow.Add(new KeyValuePair<Band, DataRow>(b, rows.LastOrDefault()));
        }

        // "Main.Child" follows the relation named Child from the row; a plain table name takes all of that table's rows.
        static List<DataRow> Children(DataRow r, string member, DataSet ds)
        {
            var rel = member.Substring(member.LastIndexOf('.') + 1);
            if (member.Contains('.') && r.Table.ChildRelations.Contains(rel)) return r.GetChildRows(rel).ToList();
            return ds != null && ds.Tables.Contains(member) ? ds.Tables[member].Rows.Cast<DataRow>().ToList() : new List<DataRow>();
        }

        // Without a readable layout, each table is shown as columns of its fields.
        static List<Band> Plain(DataSet ds, DataTable main)
        {
            var bands = new List<Band>();
            if (main == null) return bands;
            bands.AddRange(Table(main, main.TableName));
            foreach (var t in (ds?.Tables.Cast<DataTable>() ?? new DataTable[0]).Where(t => t != main))
            {
                var d = new DetailReportBand { Name = t.TableName, Kind = "DetailReportBand", DataMember = main.TableName + "." + t.TableName };
                d.Bands.AddRange(Table(t, t.TableName));
                bands.Add(d);
            }
            return bands;
        }
        static IEnumerable<Band> Table(DataTable t, string title)
        {
            float w = 650f / Math.Max(1, t.Columns.Count);
            XElement Row(Func<DataColumn, XElement> cell) => new XElement("Band", new XAttribute("HeightF", 20),
                new XElement("Controls", t.Columns.Cast<DataColumn>().Select(cell)));
            XElement Label(DataColumn c, XObject content, string font) => new XElement("Label", new XAttribute("LocationFloat", (c.Ordinal * w).ToString(CultureInfo.InvariantCulture) + ",0"),
                new XAttribute("SizeF", w.ToString(CultureInfo.InvariantCulture) + ",20"), new XAttribute("Font", font), content);
            yield return new Band { Kind = "GroupHeaderBand", Layout = Row(c => Label(c, new XAttribute("Text", c.ColumnName), "Arial, 9pt, style=Bold")) };
            yield return new DetailBand { Kind = "DetailBand", Layout = Row(c => Label(c, new XElement("ExpressionBindings", new XElement("Item1",
                new XAttribute("PropertyName", "Text"), new XAttribute("Expression", "[" + c.ColumnName + "]"))), "Arial, 9pt")) };
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            // A printed page is drawn in points (the layout's hundredths of an inch times 0.72): Mono's printing surface takes its
            // units as points whatever the page unit. The preview keeps the layout's units.
            if (!PrintController.IsPreview) e.Graphics.PageUnit = GraphicsUnit.Point;
            // Page headers and footers are printed on every page, around as many bands as fit.
            var row = next < flow.Count ? flow[next].Value : null;
            float y = e.MarginBounds.Top, top, bottom = e.MarginBounds.Bottom - pageFooters.Sum(b => b.Height);
            // The report header comes first on the first page, above the page header.
            if (next == 0)
                for (; next < flow.Count && flow[next].Key.Kind == "ReportHeaderBand"; y += flow[next++].Key.Height)
                    DrawBand(e.Graphics, flow[next].Key, e.MarginBounds.Left, y, flow[next].Value);
            foreach (var b in pageHeaders) { DrawBand(e.Graphics, b, e.MarginBounds.Left, y, row); y += b.Height; }
            top = y;
            for (; next < flow.Count; next++)
            {
                var band = flow[next].Key;
                if (y + band.Height > bottom && y > top) { e.HasMorePages = true; break; }
                DrawBand(e.Graphics, band, e.MarginBounds.Left, y, flow[next].Value);
                y += band.Height;
            }
            y = bottom;
            foreach (var b in pageFooters) { DrawBand(e.Graphics, b, e.MarginBounds.Left, y, row); y += b.Height; }
        }

        static float Scale(Graphics g) => g.PageUnit == GraphicsUnit.Point ? 0.72f : 1f;
        static void DrawBand(Graphics g, Band b, float x, float y, DataRow row)
        {
            foreach (var c in b.Layout?.Element("Controls")?.Elements() ?? Enumerable.Empty<XElement>()) Draw(g, c, x, y, row);
        }

        static void Draw(Graphics g, XElement c, float x0, float y0, DataRow row)
        {
            var at = ReportLayout.Pair(c, "LocationFloat"); var size = ReportLayout.Pair(c, "SizeF");
            float x = x0 + at.X, y = y0 + at.Y;
            switch (ReportLayout.Kind(c))
            {
                case "XRPanel":
                    foreach (var k in c.Element("Controls")?.Elements() ?? Enumerable.Empty<XElement>()) Draw(g, k, x, y, row);
                    return;
                case "XRLine":
                    var u = Scale(g); g.DrawLine(Pens.Black, x * u, (y + size.Y / 2) * u, (x + size.X) * u, (y + size.Y / 2) * u);
                    return;
                case "XRTable":
                    var rows = c.Element("Rows")?.Elements().ToList() ?? new List<XElement>();
                    foreach (var r in rows)
                    {
                        float rh = ReportLayout.Num(r, "HeightF", size.Y / rows.Count), cx = x;
                        var cells = r.Element("Cells")?.Elements().ToList() ?? new List<XElement>();
                        float total = cells.Sum(k => ReportLayout.Num(k, "Weight", 1));
                        foreach (var k in cells) { float cw = size.X * ReportLayout.Num(k, "Weight", 1) / total; Text(g, k, new RectangleF(cx, y, cw, rh), row); cx += cw; }
                        y += rh;
                    }
                    return;
                default:
                    Text(g, c, new RectangleF(x, y, size.X, size.Y), row);
                    return;
            }
        }

        static void Text(Graphics g, XElement c, RectangleF at, DataRow row)
        {
            using (var font = Font((string)c.Attribute("Font")))
            using (var f = new StringFormat { Trimming = StringTrimming.EllipsisCharacter })
            {
                var align = (string)c.Attribute("TextAlignment") ?? ""; var k = Scale(g);
                f.Alignment = align.EndsWith("Right") ? StringAlignment.Far : align.EndsWith("Center") ? StringAlignment.Center : StringAlignment.Near;
                g.DrawString(Value(c, row), font, Brushes.Black, new RectangleF(at.X * k, at.Y * k, at.Width * k, at.Height * k), f);
            }
        }

        // A control's text: its bound field (expression binding or older data binding) in its format string, or its own text.
        static string Value(XElement c, DataRow row)
        {
            var expr = (string)c.Element("ExpressionBindings")?.Elements().FirstOrDefault(b => (string)b.Attribute("PropertyName") == "Text")?.Attribute("Expression");
            var old = c.Element("DataBindings")?.Elements().FirstOrDefault(b => (string)b.Attribute("PropertyName") == "Text");
            var fmt = (string)c.Attribute("TextFormatString") ?? (string)old?.Attribute("FormatString");
            object v;
            if (old != null) v = Field(row, (string)old.Attribute("DataMember"));
            else if (expr == null) return (string)c.Attribute("Text") ?? "";
            else
            {
                var m = Regex.Match(expr.Trim(), @"^\[([^\]]+)\]$");
                v = m.Success ? Field(row, m.Groups[1].Value) : Regex.Replace(expr, @"\[([^\]]+)\]", k => Convert.ToString(Field(row, k.Groups[1].Value))).Replace("'", "").Replace(" + ", "");
            }
            try { return string.IsNullOrEmpty(fmt) ? Convert.ToString(v) : string.Format(fmt, v); } catch (FormatException) { return Convert.ToString(v); }
        }
        static object Field(DataRow row, string name)
        {
            name = name?.Substring(name.LastIndexOf('.') + 1);
            return row != null && name != null && row.Table.Columns.Contains(name) ? row[name] : null;
        }
        static Font Font(string spec)
        {
            var p = (spec ?? "").Split(',').Select(s => s.Trim()).ToArray();
            float.TryParse(p.Length > 1 ? p[1].Replace("pt", "") : "", NumberStyles.Float, CultureInfo.InvariantCulture, out var size);
            var st = (p.Length > 2 && p[2].Contains("Bold") ? FontStyle.Bold : 0) | (p.Length > 2 && p[2].Contains("Italic") ? FontStyle.Italic : 0) | (p.Length > 2 && p[2].Contains("Underline") ? FontStyle.Underline : 0);
            try { return new Font(p[0].Length > 0 ? p[0] : "Arial", size > 0 ? size : 9.75f, st); } catch (ArgumentException) { return new Font(SystemFonts.DefaultFont, st); }
        }
    }

    // Shows a report in a print preview window, from which it can be printed.
    public class ReportPrintTool : IDisposable
    {
        readonly XtraReport report;
        public ReportPrintTool(XtraReport r) : this(r, true) { }
        /// <summary>
        /// The createDocument argument is ignored in this stub. No document exists until
        /// ShowPreviewDialog or Print builds a fresh ReportDocument, whereas in DevExpress the flag
        /// decides whether the report's document is created when the tool is made.
        /// </summary>
        public ReportPrintTool(XtraReport r, bool createDocument) { report = r; }
        /// <summary>
        /// This PrintingSystem holds no pages and is never connected to the ReportDocument the
        /// preview shows, so nothing set on it reaches the window. In DevExpress, the print tool's
        /// printing system is the one that builds and displays the report's document.
        /// </summary>
        public XtraPrinting.PrintingSystem PrintingSystem { get; } = new XtraPrinting.PrintingSystem();
        /// <summary>
        /// In this stub this opens the same plain WinForms preview window as ShowPreviewDialog.
        /// DevExpress opens a preview form with a ribbon of print commands here.
        /// </summary>
        public void ShowRibbonPreviewDialog() => ShowPreviewDialog();
        public void ShowPreviewDialog()
        {
            using (var d = new ReportDocument(report))
            using (var p = new Utils.PrintPreviewWindow { Document = d, Width = 1000, Height = 750, Text = d.DocumentName, StartPosition = FormStartPosition.CenterParent })
                p.ShowDialog();
        }
        public void Print() { using (var d = new ReportDocument(report)) d.Print(); }
        public void Dispose() { }
    }
}
