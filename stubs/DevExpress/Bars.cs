// Stands in for the DevExpress WinForms bar items and popup menus, built on System.Windows.Forms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }
    public enum BarItemLinkAlignment { Default, Left, Right, Near, Far }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    [Flags] public enum BarLinkUserDefines { None = 0, PaintStyle = 1, Caption = 2, KeyTip = 4, Width = 8 }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    // A command shown by ribbons, status bars and menus; each view follows Caption, Enabled and Visibility.
    public class BarItem : Component
    {
        string caption = ""; bool enabled = true; BarItemVisibility visibility;
        public string Name { get; set; } = "";
        public int Id { get; set; }
        public string Caption { get => caption; set { caption = value ?? ""; OnChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; OnChanged(); } }
        public BarItemVisibility Visibility { get => visibility; set { visibility = value; OnChanged(); } }
        public bool Visible => visibility != BarItemVisibility.Never && visibility != BarItemVisibility.OnlyInCustomizing;
        public string Hint { get; set; } = "";
        public string Description { get; set; } = "";
        public object Tag { get; set; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public Image Glyph { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public Ribbon.RibbonItemStyles RibbonStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public Guid CategoryGuid { get; set; }
        public DefaultBoolean AllowGlyphSkinning { get; set; }
        public event ItemClickEventHandler ItemClick;
        public event ItemClickEventHandler ItemDoubleClick;
        internal event EventHandler Changed;
        protected void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
        /// <summary>
        /// BeginUpdate does nothing in this stub, and every setter raises Changed immediately. In
        /// DevExpress, BeginUpdate holds back updates until EndUpdate.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { OnChanged(); }
        public void PerformClick() => OnClick(null);
        protected internal virtual void OnClick(BarItemLink link) { if (enabled) ItemClick?.Invoke(this, new ItemClickEventArgs(this, link)); }
        protected internal void OnDoubleClick(BarItemLink link) { if (enabled) ItemDoubleClick?.Invoke(this, new ItemClickEventArgs(this, link)); }
        public override string ToString() => caption;
    }

    public class BarButtonItem : BarItem
    {
        bool down;
        public BarButtonItem() { }
        /// <summary>
        /// The manager argument is ignored here. In DevExpress, this constructor registers the item
        /// with the manager.
        /// </summary>
        public BarButtonItem(BarManager manager, string caption) { Caption = caption; }
        public BarButtonStyle ButtonStyle { get; set; }
        public bool Down { get => down; set { if (down == value) return; down = value; OnChanged(); DownChanged?.Invoke(this, new ItemClickEventArgs(this, null)); } }
        public PopupMenu DropDownControl { get; set; }
        public bool ActAsDropDown { get; set; }
        public bool DropDownEnabled { get; set; } = true;
        public event ItemClickEventHandler DownChanged;
        protected internal override void OnClick(BarItemLink link)
        {
            if (!Enabled) return;
            if (ButtonStyle == BarButtonStyle.Check || ButtonStyle == BarButtonStyle.CheckDropDown) Down = !Down;
            base.OnClick(link);
        }
    }

    public class BarCheckItem : BarItem
    {
        bool check;
        public bool Checked { get => check; set { if (check == value) return; check = value; OnChanged(); CheckedChanged?.Invoke(this, new ItemClickEventArgs(this, null)); } }
        public event ItemClickEventHandler CheckedChanged;
        protected internal override void OnClick(BarItemLink link) { if (!Enabled) return; Checked = !Checked; base.OnClick(link); }
    }

    public class BarStaticItem : BarItem
    {
        public StringAlignment TextAlignment { get; set; }
    }

    // An item whose value is edited through its repository item's editor.
    public class BarEditItem : BarItem
    {
        object value; RepositoryItem edit;
        public RepositoryItem Edit { get => edit; set { edit = value; OnChanged(); } }
        public object EditValue { get => value; set { if (Equals(this.value, value)) return; this.value = value; OnChanged(); EditValueChanged?.Invoke(this, EventArgs.Empty); } }
        public int EditWidth { get; set; } = 100;
        public event EventHandler EditValueChanged;
    }

    // A menu entry that opens its own links.
    public class BarSubItem : BarItem
    {
        public BarSubItem() { ItemLinks.Changed += (s, e) => OnChanged(); }
        public DefaultBoolean AllowDrawArrow { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public LinkPersistInfoCollection LinksPersistInfo => new LinkPersistInfoCollection(ItemLinks);
        public void AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
    }

    /// <summary>
    /// This is an empty component. Unlike the DevExpress BarManager, it holds no bars or items and
    /// does nothing.
    /// </summary>
    public class BarManager : Component { }

    public class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public string KeyTip { get; set; } = "";
        public string Caption => Item.Caption;
        public bool Visible { get; set; } = true;
    }

    public class BarItemLinkCollection : IEnumerable<BarItemLink>
    {
        readonly List<BarItemLink> links = new List<BarItemLink>();
        internal event EventHandler Changed;
        BarItemLink Add(BarItemLink l) { links.Add(l); Changed?.Invoke(this, EventArgs.Empty); return l; }
        public BarItemLink Add(BarItem item) => Add(new BarItemLink(item));
        public BarItemLink Add(BarItem item, bool beginGroup) => Add(new BarItemLink(item) { BeginGroup = beginGroup });
        public BarItemLink Add(BarItem item, string keyTip) => Add(new BarItemLink(item) { KeyTip = keyTip });
        public BarItemLink Add(BarItem item, bool beginGroup, string keyTip, string dropDownKeyTip, bool visible) => Add(new BarItemLink(item) { BeginGroup = beginGroup, KeyTip = keyTip, Visible = visible });
        public void Remove(BarItem item) { links.RemoveAll(l => l.Item == item); Changed?.Invoke(this, EventArgs.Empty); }
        public void Clear() { links.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
        public int Count => links.Count;
        public BarItemLink this[int i] => links[i];
        public IEnumerator<BarItemLink> GetEnumerator() => links.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => links.GetEnumerator();
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        /// <summary>
        /// Only item and beginGroup are kept. The key tips, visibility, width, glyph and paint
        /// style are dropped, whereas DevExpress keeps them for the link.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string keyTip, bool beginGroup, bool visible, bool mostRecentlyUsed, int width, Image glyph, BarItemPaintStyle paintStyle, string keyTip2 = "", string dropDownKeyTip = "") { Item = item; BeginGroup = beginGroup; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
    }
    public class LinkPersistInfoCollection
    {
        readonly BarItemLinkCollection links;
        internal LinkPersistInfoCollection(BarItemLinkCollection l) { links = l; }
        public void AddRange(LinkPersistInfo[] infos) { foreach (var i in infos) links.Add(i.Item, i.BeginGroup); }
        public void Add(LinkPersistInfo i) => links.Add(i.Item, i.BeginGroup);
    }

    // A context menu of bar items, shown as a WinForms ContextMenuStrip.
    public class PopupMenu : Component, ISupportInitialize
    {
        ContextMenuStrip strip;
        public PopupMenu() { }
        public PopupMenu(IContainer c) { c?.Add(this); }
        public string Name { get; set; } = "";
        public Ribbon.RibbonControl Ribbon { get; set; }
        public BarManager Manager { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public bool Visible => strip != null && strip.Visible;
        public void AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        internal ContextMenuStrip BuildStrip()
        {
            var s = new ContextMenuStrip();
            Fill(s.Items, ItemLinks);
            s.Closed += (o, e) => CloseUp?.Invoke(this, EventArgs.Empty);
            return s;
        }
        internal static void Fill(ToolStripItemCollection items, BarItemLinkCollection links)
        {
            foreach (var l in links)
            {
                var it = l.Item;
                if (!it.Visible || !l.Visible) continue;
                if (l.BeginGroup && items.Count > 0) items.Add(new ToolStripSeparator());
                var mi = new ToolStripMenuItem(it.Caption, it.ImageOptions.Image) { Enabled = it.Enabled, ToolTipText = it.Hint };
                if (it is BarCheckItem c) mi.Checked = c.Checked;
                if (it is BarButtonItem b && b.ButtonStyle == BarButtonStyle.Check) mi.Checked = b.Down;
                if (it is BarSubItem sub && sub.ItemLinks.Count > 0) Fill(mi.DropDownItems, sub.ItemLinks);
                else if (it is BarButtonItem bd && bd.DropDownControl != null) Fill(mi.DropDownItems, bd.DropDownControl.ItemLinks);
                else mi.Click += (o, e) => it.OnClick(l);
                items.Add(mi);
            }
        }
        public void ShowPopup(Point screen)
        {
            HidePopup();
            Popup?.Invoke(this, EventArgs.Empty);
            strip = BuildStrip();
            strip.Show(screen);
        }
        internal void ShowPopup(Control under)
        {
            HidePopup();
            Popup?.Invoke(this, EventArgs.Empty);
            strip = BuildStrip();
            strip.Show(under, new Point(0, under.Height));
        }
        public void HidePopup() { if (strip != null) { strip.Close(); strip = null; } }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
