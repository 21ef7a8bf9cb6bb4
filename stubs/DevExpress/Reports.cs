// Stands in for the DevExpress WinForms reports and printing system: a report keeps its layout file, data and bands, and its preview shows the data.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace DevExpress.XtraPrinting
{
    public enum CommandVisibility { None, Menu, Toolbar, All }
    public enum PrintingSystemCommand { None = 0 }
    public class PrintingSystem
    {
        readonly Dictionary<PrintingSystemCommand, CommandVisibility> shown = new Dictionary<PrintingSystemCommand, CommandVisibility>();
        public void SetCommandVisibility(PrintingSystemCommand c, CommandVisibility v) => shown[c] = v;
        public CommandVisibility GetCommandVisibility(PrintingSystemCommand c) => shown.TryGetValue(c, out var v) ? v : CommandVisibility.All;
    }
}

namespace DevExpress.XtraReports.UI
{
    public class Band : Component
    {
        public string Name { get; set; } = "";
    }
    public class DetailBand : Band { }
    public class DetailReportBand : Band
    {
        public string DataMember { get; set; } = "";
        public object DataSource { get; set; }
    }

    // A report: its layout file names the bands; DataSource and DataMember pick the rows it shows.
    public class XtraReport : Component
    {
        public List<Band> Bands { get; } = new List<Band>();
        public object DataSource { get; set; }
        public string DataMember { get; set; } = "";
        public string Name { get; set; } = "";
        public string DisplayName { get; set; } = "";
        public void LoadLayout(string path)
        {
            Bands.Clear();
            Name = Path.GetFileNameWithoutExtension(path);
            XElement x;
            try { x = XElement.Load(path); } catch (System.Xml.XmlException) { return; }
            foreach (var e in x.Descendants())
            {
                var type = (string)e.Attribute("ControlType") ?? e.Name.LocalName;
                var name = (string)e.Attribute("Name");
                if (name == null) continue;
                if (type.EndsWith("DetailReportBand")) Bands.Add(new DetailReportBand { Name = name });
                else if (type.EndsWith("Band")) Bands.Add(new Band { Name = name });
            }
        }
    }

    // Shows a report's rows (and each detail band's rows) in a preview window.
    public class ReportPrintTool : IDisposable
    {
        readonly XtraReport report;
        public ReportPrintTool(XtraReport r) : this(r, true) { }
        public ReportPrintTool(XtraReport r, bool createDocument) { report = r; }
        public XtraPrinting.PrintingSystem PrintingSystem { get; } = new XtraPrinting.PrintingSystem();
        public void ShowRibbonPreviewDialog() => ShowPreviewDialog();
        public void ShowPreviewDialog()
        {
            using (var f = new Form { Text = report.DisplayName.Length > 0 ? report.DisplayName : report.Name, Width = 900, Height = 650, StartPosition = FormStartPosition.CenterParent })
            {
                var tabs = new TabControl { Dock = DockStyle.Fill };
                tabs.TabPages.Add(Page(report.Name, report.DataSource, report.DataMember));
                foreach (var b in report.Bands.OfType<DetailReportBand>().Where(b => b.DataMember.Length > 0))
                    tabs.TabPages.Add(Page(b.Name, report.DataSource, b.DataMember.Contains('.') ? b.DataMember.Substring(b.DataMember.LastIndexOf('.') + 1) : b.DataMember));
                f.Controls.Add(tabs);
                f.ShowDialog();
            }
        }
        static TabPage Page(string title, object source, string member)
        {
            var p = new TabPage(title);
            var g = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
            if (source is DataSet ds && ds.Tables.Contains(member)) g.DataSource = ds.Tables[member];
            else { g.DataSource = source; if (!string.IsNullOrEmpty(member)) g.DataMember = member; }
            p.Controls.Add(g);
            return p;
        }
        public void Dispose() { }
    }
}
