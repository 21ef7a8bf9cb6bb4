// Stands in for the DevExpress WinForms ribbon: a tab strip of pages, each page a flow of group boxes holding the items' controls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;

namespace DevExpress.XtraBars.Ribbon
{
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonControlColorScheme { Default, Blue, Yellow, Green, Orange, Purple, Red, DarkBlue }
    public enum RibbonControlStyle { Default, Office2007, Office2010, Office2013, Office2019, TabletOffice, OfficeUniversal }

    public class RibbonMessageArgs
    {
        public string Caption { get; set; } = "";
        public string Text { get; set; } = "";
        public MessageBoxIcon Icon { get; set; }
        public Color Color { get; set; }
        public DialogResult[] Buttons { get; set; }
    }

    public class RibbonMessages
    {
        readonly RibbonControl owner;
        internal RibbonMessages(RibbonControl o) { owner = o; }
        public void Clear() => owner.HideMessage();
    }

    public class RibbonToolbar { public bool ShowCustomizeItem { get; set; } }

    public class RibbonPageCollection : IEnumerable<RibbonPage>
    {
        readonly List<RibbonPage> list = new List<RibbonPage>();
        readonly Action<RibbonPage> added;
        internal RibbonPageCollection(Action<RibbonPage> onAdd) { added = onAdd; }
        public void Add(RibbonPage p) { list.Add(p); added(p); }
        public void AddRange(RibbonPage[] pages) { foreach (var p in pages) Add(p); }
        public int Count => list.Count;
        public RibbonPage this[int i] => list[i];
        public RibbonPage this[string text] => list.FirstOrDefault(p => p.Text == text);
        public IEnumerator<RibbonPage> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class RibbonPageGroupCollection : IEnumerable<RibbonPageGroup>
    {
        readonly List<RibbonPageGroup> list = new List<RibbonPageGroup>();
        readonly RibbonPage page;
        internal RibbonPageGroupCollection(RibbonPage p) { page = p; }
        public void Add(RibbonPageGroup g) { list.Add(g); g.Page = page; page.OnStructureChanged(); }
        public void AddRange(RibbonPageGroup[] groups) { foreach (var g in groups) Add(g); }
        public void Remove(RibbonPageGroup g) { list.Remove(g); page.OnStructureChanged(); }
        public int Count => list.Count;
        public RibbonPageGroup this[int i] => list[i];
        public IEnumerator<RibbonPageGroup> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class RibbonPage : Component
    {
        string text = ""; bool visible = true;
        public RibbonPage() { Groups = new RibbonPageGroupCollection(this); }
        public RibbonPage(string text) : this() { this.text = text; }
        public string Name { get; set; } = "";
        public string Text { get => text; set { text = value; OnStructureChanged(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; OnStructureChanged(); } }
        public object Tag { get; set; }
        public RibbonPageGroupCollection Groups { get; }
        public RibbonPageCategory Category { get; internal set; }
        public RibbonControl Ribbon { get; internal set; }
        internal void OnStructureChanged() => (Ribbon ?? Category?.Ribbon)?.OnStructureChanged();
    }

    public class RibbonPageGroup : Component
    {
        string text = ""; bool visible = true;
        public RibbonPageGroup() { ItemLinks.Changed += (s, e) => Page?.OnStructureChanged(); }
        public RibbonPageGroup(string text) : this() { this.text = text; }
        public string Name { get; set; } = "";
        public string Text { get => text; set { text = value; Page?.OnStructureChanged(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; Page?.OnStructureChanged(); } }
        public object Tag { get; set; }
        /// <summary>
        /// CaptionButtonVisible and ShowCaptionButton are only stored here, and no button is added
        /// to the group box. In DevExpress they show a small button in the group's caption corner.
        /// </summary>
        public DefaultBoolean CaptionButtonVisible { get; set; }
        public bool ShowCaptionButton { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public RibbonPage Page { get; internal set; }
    }

    public class RibbonPageCategory : Component
    {
        bool visible = true;
        public RibbonPageCategory() { Pages = new RibbonPageCollection(p => { p.Category = this; Ribbon?.OnStructureChanged(); }); }
        public string Name { get; set; } = "";
        /// <summary>
        /// The category's Text is stored but never shown. Rebuild only adds its pages, as ordinary
        /// tabs after the ribbon's own pages, when the category is visible. DevExpress draws a
        /// contextual category's caption above its page tabs.
        /// </summary>
        public string Text { get; set; } = "";
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; Ribbon?.OnStructureChanged(); } }
        /// <summary>
        /// Appearance is never read in this stub, so a category's pages look like any other tab.
        /// DevExpress uses it to color the contextual category's header and tabs.
        /// </summary>
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public RibbonPageCollection Pages { get; }
        public RibbonControl Ribbon { get; internal set; }
    }

    public class RibbonPageCategoryCollection : IEnumerable<RibbonPageCategory>
    {
        readonly List<RibbonPageCategory> list = new List<RibbonPageCategory>();
        readonly RibbonControl owner;
        internal RibbonPageCategoryCollection(RibbonControl o) { owner = o; }
        public void Add(RibbonPageCategory c) { list.Add(c); c.Ribbon = owner; owner.OnStructureChanged(); }
        public void AddRange(RibbonPageCategory[] cs) { foreach (var c in cs) Add(c); }
        public int Count => list.Count;
        public RibbonPageCategory this[int i] => list[i];
        public IEnumerator<RibbonPageCategory> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class BarItemCollection : List<BarItem> { }

    public class RepositoryItemCollection : List<XtraEditors.Repository.RepositoryItem> { }

    // Builds the WinForms control that shows one item link and keeps it in step with the item.
    internal static class BarItemViews
    {
        internal static Control Create(BarItemLink link)
        {
            var it = link.Item;
            Control c;
            if (it is BarEditItem be) c = EditView(be);
            else if (it is BarStaticItem) c = new Label { AutoSize = true, Padding = new Padding(2, 6, 2, 2) };
            else if (it is BarCheckItem || (it is BarButtonItem cb && cb.ButtonStyle == BarButtonStyle.Check))
                c = new CheckBox { Appearance = Appearance.Button, AutoSize = true, AutoCheck = false };
            else c = new Button { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, FlatStyle = FlatStyle.System };
            c.Name = it.Name;
            c.Tag = it;
            if (link.BeginGroup) c.Margin = new Padding(10, c.Margin.Top, c.Margin.Right, c.Margin.Bottom);
            if (!(it is BarEditItem))
            {
                c.Click += (s, e) =>
                {
                    if (it is BarButtonItem b && b.DropDownControl != null && (b.ActAsDropDown || b.ButtonStyle == BarButtonStyle.DropDown))
                    { if (b.DropDownEnabled) b.DropDownControl.ShowPopup(c); if (!b.ActAsDropDown) it.OnClick(link); }
                    else if (it is BarSubItem sub && sub.ItemLinks.Count > 0)
                    { var s2 = new ContextMenuStrip(); PopupMenu.Fill(s2.Items, sub.ItemLinks); s2.Show(c, new Point(0, c.Height)); }
                    else it.OnClick(link);
                };
                c.DoubleClick += (s, e) => it.OnDoubleClick(link);
            }
            var tip = new ToolTip();
            EventHandler sync = (s, e) =>
            {
                if (c.IsDisposed) return;
                if (!(it is BarEditItem)) c.Text = it.Caption + (it is BarButtonItem b2 && b2.DropDownControl != null ? " \u25BE" : "");
                c.Enabled = it.Enabled;
                c.Visible = it.Visible && link.Visible;
                if (c is CheckBox chk) chk.Checked = it is BarCheckItem ci ? ci.Checked : ((BarButtonItem)it).Down;
                if (!string.IsNullOrEmpty(it.Hint)) tip.SetToolTip(c, it.Hint);
            };
            sync(null, null);
            it.Changed += sync;
            c.Disposed += (s, e) => { it.Changed -= sync; tip.Dispose(); };
            return c;
        }

        static Control EditView(BarEditItem be)
        {
            // Slim margins let three edit items stack in a group without scrolling the page.
            var p = new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = new Padding(1) };
            var lbl = new Label { AutoSize = true, Padding = new Padding(0, 6, 0, 0), Margin = new Padding(1, 1, 3, 1) };
            p.Controls.Add(lbl);
            Control ed = null; XtraEditors.Repository.RepositoryItem shownEdit = null; bool busy = false;
            Action build = () =>
            {
                if (ed != null && shownEdit == be.Edit) return;
                ed?.Dispose();
                shownEdit = be.Edit;
                ed = be.Edit?.CreateEditor() ?? new TextEdit();
                ed.Width = be.EditWidth > 0 ? be.EditWidth : 100;
                ed.Margin = new Padding(1);
                var bed = (BaseEdit)ed;
                bed.EditValue = be.EditValue;
                bed.EditValueChanged += (s, e) => { if (busy) return; busy = true; try { be.EditValue = bed.EditValue; } finally { busy = false; } };
                p.Controls.Add(ed);
            };
            build();
            EventHandler sync = (s, e) =>
            {
                if (p.IsDisposed) return;
                build();
                lbl.Text = be.Caption;
                lbl.Visible = be.Caption.Length > 0;
                if (!busy) { busy = true; try { ((BaseEdit)ed).EditValue = be.EditValue; } finally { busy = false; } }
            };
            sync(null, null);
            be.Changed += sync;
            p.Disposed += (s, e) => be.Changed -= sync;
            return p;
        }
    }

    // The ribbon: an application button, a tab per visible page and a group box per visible group.
    public class RibbonControl : Panel, ISupportInitialize
    {
        readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        readonly Panel header = new Panel { Dock = DockStyle.Top, Height = 28 };
        readonly Button appButton = new Button { Text = "File", Dock = DockStyle.Left, AutoSize = true, FlatStyle = FlatStyle.System };
        readonly Label message = new Label { Dock = DockStyle.Bottom, Height = 24, Visible = false, TextAlign = ContentAlignment.MiddleLeft, Padding = new Padding(6, 0, 0, 0) };
        int init; bool building, pending;
        RibbonPage selected;
        string appText = "";

        public RibbonControl()
        {
            Dock = DockStyle.Top;
            Height = 170;
            Pages = new RibbonPageCollection(p => { p.Ribbon = this; OnStructureChanged(); });
            PageCategories = new RibbonPageCategoryCollection(this);
            Messages = new RibbonMessages(this);
            header.Controls.Add(appButton);
            Controls.Add(tabs);
            Controls.Add(message);
            Controls.Add(header);
            appButton.Click += (s, e) => (ApplicationButtonDropDownControl as PopupMenu)?.ShowPopup(appButton);
            message.Click += (s, e) => HideMessage();
            tabs.SelectedIndexChanged += (s, e) =>
            {
                if (building) return;
                selected = tabs.SelectedTab?.Tag as RibbonPage;
                SelectedPageChanged?.Invoke(this, EventArgs.Empty);
            };
            ExpandCollapseItem = new BarButtonItem { Name = "ExpandCollapseItem" };
            SearchEditItem = new BarEditItem { Name = "SearchEditItem" };
        }

        // The ribbon keeps its own height, whatever size the designer gives it.
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified) => base.SetBoundsCore(x, y, width, 170, specified);
        public BarItemCollection Items { get; } = new BarItemCollection();
        public RibbonPageCollection Pages { get; }
        public RibbonPageCategoryCollection PageCategories { get; }
        public RibbonRepositoryItems RepositoryItems { get; } = new RibbonRepositoryItems();
        public RibbonMessages Messages { get; }
        public RibbonToolbar Toolbar { get; } = new RibbonToolbar();
        public BarItem ExpandCollapseItem { get; }
        public BarItem SearchEditItem { get; }
        public RibbonStatusBar StatusBar { get; set; }
        public Component ApplicationButtonDropDownControl { get; set; }
        /// <summary>
        /// The image options are never read, so the application button shows only its text, or
        /// "File" when ApplicationButtonText is empty. DevExpress draws the image on the button.
        /// </summary>
        public ImageOptions ApplicationButtonImageOptions { get; } = new ImageOptions();
        public string ApplicationButtonText { get => appText; set { appText = value ?? ""; appButton.Text = appText.Length > 0 ? appText : "File"; } }
        public string ApplicationCaption { get; set; } = "";
        /// <summary>
        /// ColorScheme and RibbonStyle are only stored in this stub, and the tab strip looks the
        /// same whatever they hold. DevExpress uses them to change the ribbon's colors and layout
        /// style.
        /// </summary>
        public RibbonControlColorScheme ColorScheme { get; set; }
        public RibbonControlStyle RibbonStyle { get; set; }
        /// <summary>
        /// ShowExpandCollapseButton and ShowToolbarCustomizeItem are kept but shown nowhere, since
        /// this stub draws neither a minimize button nor a quick access toolbar. ExpandCollapseItem
        /// and SearchEditItem are also created without any control showing them.
        /// </summary>
        public DefaultBoolean ShowExpandCollapseButton { get; set; }
        public bool ShowToolbarCustomizeItem { get; set; }
        public int MaxItemId { get; set; }
        public object MenuManager { get; set; }
        public event EventHandler SelectedPageChanged;

        public RibbonPage SelectedPage
        {
            get => selected;
            set
            {
                if (value == null || selected == value) return;
                selected = value;
                var tp = tabs.TabPages.Cast<TabPage>().FirstOrDefault(t => t.Tag == value);
                if (tp != null) tabs.SelectedTab = tp;
                SelectedPageChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public void ShowMessage(RibbonMessageArgs a)
        {
            message.Text = string.IsNullOrEmpty(a.Caption) ? a.Text : a.Caption + ": " + a.Text;
            message.BackColor = a.Color.IsEmpty ? SystemColors.Info : a.Color;
            message.Visible = true;
        }
        internal void HideMessage() { message.Visible = false; message.Text = ""; }

        public void BeginInit() => init++;
        public void EndInit() { if (--init <= 0) { init = 0; Rebuild(); } }

        // Once shown, the ribbon is rebuilt after the running event, so no control is disposed while it raises one.
        internal void OnStructureChanged()
        {
            if (init > 0) return;
            if (!IsHandleCreated) { Rebuild(); return; }
            if (pending) return;
            pending = true;
            BeginInvoke((Action)(() => { pending = false; if (!IsDisposed) Rebuild(); }));
        }

        IEnumerable<RibbonPage> AllPages() => Pages.Concat(PageCategories.Where(c => c.Visible).SelectMany(c => c.Pages));

        void Rebuild()
        {
            building = true;
            SuspendLayout();
            try
            {
                var old = tabs.TabPages.Cast<TabPage>().ToList();
                tabs.TabPages.Clear();
                foreach (var t in old) t.Dispose();
                foreach (var page in AllPages().Where(p => p.Visible))
                {
                    var tp = new TabPage(page.Text) { Tag = page, Name = page.Name };
                    var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, AutoScroll = true };
                    foreach (var g in page.Groups.Where(g => g.Visible))
                    {
                        var box = new GroupBox { Text = g.Text, Tag = g, Name = g.Name, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Padding = new Padding(3) };
                        var row = new FlowLayoutPanel { Location = new Point(3, 16), AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = Padding.Empty };
                        FlowLayoutPanel col = null;
                        foreach (var l in g.ItemLinks)
                        {
                            // Items stack three to a column; a large item takes a column of its own.
                            bool large = (l.Item.RibbonStyle & RibbonItemStyles.Large) != 0 && !(l.Item is BarEditItem);
                            if (col == null || large || l.BeginGroup || col.Controls.Count == 3 || col.Tag is bool)
                            {
                                col = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = new Padding(0, 0, 4, 0), Tag = large ? (object)true : null };
                                row.Controls.Add(col);
                            }
                            col.Controls.Add(BarItemViews.Create(l));
                        }
                        box.Controls.Add(row);
                        flow.Controls.Add(box);
                    }
                    tp.Controls.Add(flow);
                    tabs.TabPages.Add(tp);
                }
                var want = tabs.TabPages.Cast<TabPage>().FirstOrDefault(t => t.Tag == selected) ?? (tabs.TabPages.Count > 0 ? tabs.TabPages[0] : null);
                if (want != null) tabs.SelectedTab = want;
                var was = selected;
                selected = want?.Tag as RibbonPage;
                building = false;
                if (was != selected && was != null) SelectedPageChanged?.Invoke(this, EventArgs.Empty);
            }
            finally { building = false; ResumeLayout(true); }
        }

        public IEnumerable<string> ShownPageTexts => tabs.TabPages.Cast<TabPage>().Select(t => t.Text);
    }

    public class RibbonRepositoryItems : RepositoryItemCollection { }

    // A status strip showing its item links.
    public class RibbonStatusBar : FlowLayoutPanel
    {
        public RibbonStatusBar()
        {
            Dock = DockStyle.Bottom; Height = 28; WrapContents = false;
            ItemLinks.Changed += (s, e) => Rebuild();
        }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public RibbonControl Ribbon { get; set; }
        void Rebuild()
        {
            var old = Controls.Cast<Control>().ToList();
            Controls.Clear();
            foreach (var c in old) c.Dispose();
            foreach (var l in ItemLinks) Controls.Add(BarItemViews.Create(l));
        }
    }

    public class ApplicationMenu : PopupMenu
    {
        public ApplicationMenu() { }
        public ApplicationMenu(IContainer c) : base(c) { }
    }

    // A form that hosts a ribbon and a status bar.
    public class RibbonForm : XtraForm
    {
        RibbonControl ribbon;
        public RibbonControl Ribbon { get => ribbon ?? Controls.OfType<RibbonControl>().FirstOrDefault(); set => ribbon = value; }
        public RibbonStatusBar StatusBar { get; set; }
    }
}
