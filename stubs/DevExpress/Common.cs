// Stands in for the DevExpress WinForms controls (shared utility, look-and-feel and data types), built on System.Windows.Forms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum GroupElementLocation { Default, BeforeText, AfterText }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseTextOptions { get; set; }
    }
    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
    }

    // Look of a part; Changed lets the owning control follow the values.
    public class AppearanceObject
    {
        Font font; Color back, back2, fore;
        public event EventHandler Changed;
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        public Font Font { get => font ?? Control.DefaultFont; set { font = value; Options.UseFont = value != null; OnChanged(); } }
        public Color BackColor { get => back; set { back = value; Options.UseBackColor = !value.IsEmpty; OnChanged(); } }
        public Color BackColor2 { get => back2; set { back2 = value; OnChanged(); } }
        public Color ForeColor { get => fore; set { fore = value; Options.UseForeColor = !value.IsEmpty; OnChanged(); } }
        public bool FontSet => font != null;
        void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
    }

    public class FormatInfo
    {
        public string FormatString { get; set; } = "";
        public FormatType FormatType { get; set; }
        public string Format(object v)
        {
            if (v == null || v is DBNull) return "";
            if (string.IsNullOrEmpty(FormatString)) return Convert.ToString(v);
            try { return FormatString.Contains("{") ? string.Format(FormatString, v) : v is IFormattable f ? f.ToString(FormatString, null) : Convert.ToString(v); }
            catch (FormatException) { return Convert.ToString(v); }
        }
    }

    public class ImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
        public Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public Icon Icon { get; set; }
        public bool ShowIcon { get; set; } = true;
        public object Alignment { get; set; }
        public XtraEditors.ImageAlignToText ImageToTextAlignment { get; set; }
        public GroupElementLocation Location { get; set; }
    }

    public class OptionsLayoutBase
    {
        public static readonly OptionsLayoutBase FullLayout = new OptionsLayoutBase();
        public bool StoreAllOptions { get; set; }
    }

    // A named list of vector images; an image given by a built-in URI keeps only its name.
    public class SvgImageCollection : Component, ISupportInitialize
    {
        readonly List<KeyValuePair<string, Svg.SvgImage>> list = new List<KeyValuePair<string, Svg.SvgImage>>();
        public SvgImageCollection() { }
        public SvgImageCollection(IContainer c) { c?.Add(this); }
        public Size ImageSize { get; set; }
        public void Add(string name, string uri) => list.Add(new KeyValuePair<string, Svg.SvgImage>(name, new Svg.SvgImage { Uri = uri }));
        public void Add(string name, Svg.SvgImage img) => list.Add(new KeyValuePair<string, Svg.SvgImage>(name, img));
        public int Count => list.Count;
        public Svg.SvgImage this[int i] => i >= 0 && i < list.Count ? list[i].Value : null;
        public Svg.SvgImage this[string name] => list.Find(p => p.Key == name).Value;
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class FlyoutPanelOptions { public Win.PopupToolWindowAnimation AnimationType { get; set; } }
    public class FlyoutPanelBeakOptions { public double Opacity { get; set; } }

    // A panel that pops out over its owner control.
    public class FlyoutPanel : Panel, ISupportInitialize
    {
        public FlyoutPanel() { Visible = false; BorderStyle = BorderStyle.FixedSingle; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public FlyoutPanelOptions Options { get; } = new FlyoutPanelOptions();
        public FlyoutPanelBeakOptions OptionsBeakPanel { get; } = new FlyoutPanelBeakOptions();
        public Control OwnerControl { get; set; }
        public Form ParentForm { get; set; }
        /// <summary>
        /// ShowPopup only makes the panel visible and brings it to the front. OwnerControl and
        /// Options.AnimationType are not used, unlike DevExpress, where the popup is placed by its
        /// owner control and animated.
        /// </summary>
        public void ShowPopup() { Visible = true; BringToFront(); }
        public void HidePopup() { Visible = false; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    // A print preview window whose print button prints the shown document to the default printer: Mono's own button does
    // nothing, and the preview leaves the document a print controller that sends nothing to the printer.
    internal class PrintPreviewWindow : PrintPreviewDialog
    {
        public PrintPreviewWindow()
        {
            var bar = Controls.OfType<ToolBar>().First();
            bar.ButtonClick += (s, e) =>
            {
                if (bar.Buttons.IndexOf(e.Button) != 0) return;
                Document.PrintController = new System.Drawing.Printing.StandardPrintController();
                Document.Print();
            };
        }
    }
}

namespace DevExpress.Utils.Svg
{
    public class SvgImage
    {
        public string Uri { get; set; }
    }
}

namespace DevExpress.Utils.Win
{
    public enum PopupToolWindowAnimation { None, Slide, Fade }
}

namespace DevExpress.LookAndFeel
{
    public class UserLookAndFeel
    {
        public static readonly UserLookAndFeel Default = new UserLookAndFeel();
        public string SkinName { get; set; } = "";
        public string PaletteName { get; set; } = "";
        public bool UseWindowsXPTheme { get; set; }
        /// <summary>
        /// Both overloads only store the names and apply no skin or palette to any control, unlike
        /// DevExpress, where this repaints the application's forms in the chosen skin.
        /// </summary>
        public void SetSkinStyle(string skin, string palette) { SkinName = skin; PaletteName = palette; }
        public void SetSkinStyle(string skin) { SkinName = skin; }
    }
    public class DefaultLookAndFeel : Component
    {
        public DefaultLookAndFeel() { }
        public DefaultLookAndFeel(IContainer c) { c?.Add(this); }
        public UserLookAndFeel LookAndFeel => UserLookAndFeel.Default;
    }
}

namespace DevExpress.Data
{
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }

    public class CustomSummaryEventArgs : EventArgs
    {
        public bool IsTotalSummary { get; set; } = true;
        public object Item { get; set; }
        public object Row { get; set; }
        public int RowHandle { get; set; }
        public object FieldValue { get; set; }
        public CustomSummaryProcess SummaryProcess { get; set; }
        public object TotalValue { get; set; }
    }
    public class RowDeletingEventArgs : CancelEventArgs
    {
        public RowDeletingEventArgs(int handle, object row) { RowHandle = handle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }
    public class RowDeletedEventArgs : EventArgs
    {
        public RowDeletedEventArgs(int handle, object row) { RowHandle = handle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }
    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);
    public delegate void RowDeletingEventHandler(object sender, RowDeletingEventArgs e);
    public delegate void RowDeletedEventHandler(object sender, RowDeletedEventArgs e);
}

namespace DevExpress.Data
{
    // The rows and fields of a data source (DataSet, DataTable, list source or list).
    internal static class ListHelper
    {
        internal static IList GetList(object source, string member)
        {
            if (source is DataSet ds) source = string.IsNullOrEmpty(member) ? (ds.Tables.Count > 0 ? ds.Tables[0] : null) : ds.Tables[member.Split('.')[0]];
            if (source is DataTable t) return t.DefaultView;
            if (source is IListSource ls) return ls.GetList();
            return source as IList;
        }
        internal static PropertyDescriptorCollection GetItemProperties(object source, string member)
        {
            var list = GetList(source, member);
            if (list is ITypedList tl) return tl.GetItemProperties(null);
            var gen = list?.GetType().GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IList<>));
            if (gen != null) return TypeDescriptor.GetProperties(gen.GetGenericArguments()[0]);
            return list != null && list.Count > 0 ? TypeDescriptor.GetProperties(list[0]) : new PropertyDescriptorCollection(new PropertyDescriptor[0]);
        }
    }
}
