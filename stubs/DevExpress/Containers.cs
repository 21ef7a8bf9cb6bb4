// Stands in for the DevExpress WinForms tab control, progress panel and wizard, built on System.Windows.Forms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraTab
{
    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prev, XtraTabPage page) { PrevPage = prev; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class XtraTabControl : TabControl, ISupportInitialize
    {
        XtraTabPage last, wanted;
        public XtraTabPage SelectedTabPage { get => SelectedTab as XtraTabPage; set { wanted = value; if (value != null && TabPages.Contains(value)) SelectedTab = value; } }
        public event TabPageChangedEventHandler SelectedPageChanged;
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            var now = SelectedTabPage;
            if (now == last) return;
            var prev = last; last = now;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, now));
        }
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is XtraTabPage p) { p.Owner = this; if (!p.PageVisible) BeginInvokeHide(p); else if (p == wanted) SelectedTab = p; }
        }
        void BeginInvokeHide(XtraTabPage p) { if (IsHandleCreated) BeginInvoke((Action)(() => TabPages.Remove(p))); else HandleCreated += (s, e) => { if (!p.PageVisible) TabPages.Remove(p); }; }
        public void BeginInit() { }
        public void EndInit() { foreach (var p in TabPages.OfType<XtraTabPage>().Where(p => !p.PageVisible).ToList()) TabPages.Remove(p); }
    }

    // A page that can be hidden from its tab control and shown again in its place.
    public class XtraTabPage : TabPage
    {
        bool visible = true;
        internal XtraTabControl Owner;
        public bool PageVisible
        {
            get => visible;
            set
            {
                if (visible == value) return;
                visible = value;
                if (Owner == null) return;
                // A hidden page leaves TabPages and comes back appended at the end, so its index
                // and the page count change while it is hidden. In DevExpress the page stays in
                // TabPages and only its tab header is hidden.
                if (!value) Owner.TabPages.Remove(this);
                else if (!Owner.TabPages.Contains(this)) Owner.TabPages.Add(this);
            }
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
}

namespace DevExpress.XtraWaitForm
{
    // A caption and description over a running progress bar.
    public class ProgressPanel : Panel
    {
        readonly Label caption = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20, TextAlign = ContentAlignment.MiddleCenter };
        readonly Label description = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 20, TextAlign = ContentAlignment.MiddleCenter };
        readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Top, Style = ProgressBarStyle.Marquee, Height = 14 };
        public ProgressPanel()
        {
            Controls.Add(bar); Controls.Add(description); Controls.Add(caption);
            caption.Text = "Please Wait"; description.Text = "Loading ...";
            Appearance.Changed += (s, e) => { if (Appearance.Options.UseBackColor) BackColor = Appearance.BackColor; };
        }
        public string Caption { get => caption.Text; set => caption.Text = value; }
        public string Description { get => description.Text; set => description.Text = value; }
        public ContentAlignment ContentAlignment { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool ShowCaption { get => caption.Visible; set => caption.Visible = value; }
    }
}

namespace DevExpress.XtraWizard
{
    public enum WizardStyle { Wizard97, WizardAero }
    public enum Direction { Forward, Backward }

    public class BaseWizardPage : Panel
    {
        public BaseWizardPage() { Dock = DockStyle.Fill; Visible = false; }
        public bool AllowNext { get; set; } = true;
        public bool AllowBack { get; set; } = true;
        public bool AllowCancel { get; set; } = true;
        public bool AllowFinish { get; set; } = true;
    }
    public class WizardPage : BaseWizardPage
    {
    }
    public class WelcomeWizardPage : BaseWizardPage
    {
        public string ProceedText { get; set; } = "";
    }
    public class CompletionWizardPage : BaseWizardPage
    {
        public string FinishText { get; set; } = "";
        public string ProceedText { get; set; } = "";
    }

    public class WizardCommandButtonClickEventArgs : EventArgs
    {
        public WizardCommandButtonClickEventArgs(BaseWizardPage page) { Page = page; }
        public BaseWizardPage Page { get; }
        public bool Handled { get; set; }
    }
    public class WizardPageChangingEventArgs : CancelEventArgs
    {
        public WizardPageChangingEventArgs(BaseWizardPage prev, BaseWizardPage page, Direction d) { PrevPage = prev; Page = page; Direction = d; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; set; }
        public Direction Direction { get; }
    }
    public class WizardPageChangedEventArgs : EventArgs
    {
        public WizardPageChangedEventArgs(BaseWizardPage prev, BaseWizardPage page, Direction d) { PrevPage = prev; Page = page; Direction = d; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; }
        public Direction Direction { get; }
    }
    public delegate void WizardCommandButtonClickEventHandler(object sender, WizardCommandButtonClickEventArgs e);
    public delegate void WizardPageChangingEventHandler(object sender, WizardPageChangingEventArgs e);
    public delegate void WizardPageChangedEventHandler(object sender, WizardPageChangedEventArgs e);

    public class WizardPageCollection : IEnumerable<BaseWizardPage>
    {
        readonly List<BaseWizardPage> list = new List<BaseWizardPage>();
        readonly WizardControl owner;
        internal WizardPageCollection(WizardControl o) { owner = o; }
        public void Add(BaseWizardPage p) { list.Add(p); if (!owner.Controls.Contains(p)) owner.Controls.Add(p); owner.PagesChanged(); }
        public void AddRange(BaseWizardPage[] ps) { foreach (var p in ps) Add(p); }
        public int Count => list.Count;
        public int IndexOf(BaseWizardPage p) => list.IndexOf(p);
        public BaseWizardPage this[int i] => list[i];
        public IEnumerator<BaseWizardPage> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    // Shows one page at a time with Back, Next/Finish and Cancel buttons.
    public class WizardControl : Panel, ISupportInitialize
    {
        readonly Label header = new Label { Dock = DockStyle.Top, Height = 32, Font = new Font(SystemFonts.DefaultFont.FontFamily, 11f, FontStyle.Bold), Padding = new Padding(8, 6, 0, 0) };
        readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
        readonly Button back = new Button { Text = "< Back" }, next = new Button { Text = "Next >" }, cancel = new Button { Text = "Cancel" };
        BaseWizardPage selected;
        public WizardControl()
        {
            Pages = new WizardPageCollection(this);
            buttons.Controls.Add(cancel); buttons.Controls.Add(next); buttons.Controls.Add(back);
            Controls.Add(header); Controls.Add(buttons);
            back.Click += (s, e) => Back();
            next.Click += (s, e) => Next();
            cancel.Click += (s, e) => Cancel();
        }
        public WizardPageCollection Pages { get; }
        /// <summary>
        /// Only stored: both styles give the same layout, unlike DevExpress, where the style
        /// changes how the pages and buttons look.
        /// </summary>
        public WizardStyle WizardStyle { get; set; }
        public string CancelText { get => cancel.Text; set => cancel.Text = value; }
        public string NextText { get; set; } = "Next >";
        public string FinishText { get; set; } = "Finish";
        public event WizardCommandButtonClickEventHandler NextClick, PrevClick;
        public event CancelEventHandler FinishClick, CancelClick;
        public event WizardPageChangingEventHandler SelectedPageChanging;
        public event WizardPageChangedEventHandler SelectedPageChanged;

        public BaseWizardPage SelectedPage { get => selected; set => Go(value, Pages.IndexOf(value) >= Pages.IndexOf(selected) ? Direction.Forward : Direction.Backward); }

        internal void PagesChanged() { if (selected == null && Pages.Count > 0) Show(Pages[0]); else Refresh2(); }
        void Go(BaseWizardPage page, Direction d)
        {
            if (page == null || page == selected) return;
            var a = new WizardPageChangingEventArgs(selected, page, d);
            SelectedPageChanging?.Invoke(this, a);
            if (a.Cancel || a.Page == null) return;
            var prev = selected;
            Show(a.Page);
            SelectedPageChanged?.Invoke(this, new WizardPageChangedEventArgs(prev, selected, d));
        }
        void Show(BaseWizardPage page)
        {
            foreach (var p in Pages) p.Visible = p == page;
            selected = page;
            page.BringToFront();
            Refresh2();
        }
        void Refresh2()
        {
            if (selected == null) return;
            header.Text = selected.Text;
            bool last = selected is CompletionWizardPage || Pages.IndexOf(selected) == Pages.Count - 1;
            next.Text = last ? FinishText : NextText;
            back.Enabled = selected.AllowBack && Pages.IndexOf(selected) > 0;
            next.Enabled = last ? selected.AllowFinish : selected.AllowNext;
            cancel.Enabled = selected.AllowCancel;
        }
        public void Next()
        {
            if (selected == null) return;
            int i = Pages.IndexOf(selected);
            if (selected is CompletionWizardPage || i == Pages.Count - 1)
            {
                var f = new CancelEventArgs();
                FinishClick?.Invoke(this, f);
                if (!f.Cancel) CloseModal(DialogResult.OK);
                return;
            }
            var a = new WizardCommandButtonClickEventArgs(selected);
            NextClick?.Invoke(this, a);
            if (!a.Handled && selected == Pages[i]) Go(Pages[i + 1], Direction.Forward);
        }
        public void Back()
        {
            if (selected == null) return;
            int i = Pages.IndexOf(selected);
            var a = new WizardCommandButtonClickEventArgs(selected);
            PrevClick?.Invoke(this, a);
            if (!a.Handled && i > 0 && selected == Pages[i]) Go(Pages[i - 1], Direction.Backward);
        }
        public void Cancel()
        {
            // The Cancel flag a handler sets is not read, so Cancel always closes a modal form. In
            // DevExpress, setting e.Cancel in CancelClick keeps the wizard open.
            CancelClick?.Invoke(this, new CancelEventArgs());
            CloseModal(DialogResult.Cancel);
        }
        // On a form shown as a dialog, Finish (unless the handler cancels it) and Cancel close the form.
        void CloseModal(DialogResult result)
        {
            var form = FindForm();
            if (form != null && form.Modal) form.DialogResult = result;
        }
        public void BeginInit() { }
        public void EndInit() => PagesChanged();
    }
}
