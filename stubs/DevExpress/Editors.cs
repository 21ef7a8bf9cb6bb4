// Stands in for the DevExpress WinForms editors and their repository items, each editor a subclass of the matching WinForms control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum CheckMode { Multiple, Single }
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum SplitCollapsePanel { None, Panel1, Panel2 }
    public enum ColumnFilterPopupMode { Default, Classic, Excel }

    public static class WindowsFormsSettings
    {
        public static bool AllowDpiScale { get; set; } = true;
        public static DefaultBoolean AllowRoundedWindowCorners { get; set; }
        public static ColumnFilterPopupMode ColumnFilterPopupMode { get; set; }
        /// <summary>
        /// These three calls do nothing in this stub. In DevExpress they set the process DPI
        /// awareness or switch painting to DirectX.
        /// </summary>
        public static void SetDPIAware() { }
        public static void SetPerMonitorDpiAware() { }
        public static void ForceDirectXPaint() { }
    }

    // What every editor offers: a value and its change event.
    public interface BaseEdit
    {
        /// <summary>
        /// BaseEdit is an interface in this stub, not the shared base class it is in DevExpress, so
        /// code holding a BaseEdit reaches only EditValue and its change event.
        /// </summary>
        object EditValue { get; set; }
        event EventHandler EditValueChanged;
    }

    internal static class EditorLook
    {
        internal static void Apply(Control c, AppearanceObject a)
        {
            if (a.FontSet) c.Font = a.Font;
            if (a.Options.UseBackColor && !a.BackColor.IsEmpty) c.BackColor = a.BackColor;
            if (a.Options.UseForeColor && !a.ForeColor.IsEmpty) c.ForeColor = a.ForeColor;
        }
        // Follows a (possibly shared) repository item until the editor goes away.
        internal static void Follow(Control c, RepositoryItem p, Action apply)
        {
            EventHandler h = (s, e) => { if (!c.IsDisposed) apply(); };
            p.PropertiesChanged += h;
            c.Disposed += (s, e) => p.PropertiesChanged -= h;
            apply();
        }
    }

    public class FormIconOptions
    {
        readonly Form form;
        internal FormIconOptions(Form f) { form = f; }
        public Icon Icon { get => form.Icon; set { if (value != null) form.Icon = value; } }
        public bool ShowIcon { get => form.ShowIcon; set => form.ShowIcon = value; }
        public Image Image { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
    }

    public class XtraForm : Form
    {
        public XtraForm() { IconOptions = new FormIconOptions(this); }
        public FormIconOptions IconOptions { get; }
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class TextEdit : TextBox, BaseEdit
    {
        protected readonly RepositoryItem props;
        public TextEdit() : this(new RepositoryItemTextEdit()) { }
        internal TextEdit(RepositoryItem p) { props = p; EditorLook.Follow(this, p, ApplyProperties); }
        public RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)props;
        protected virtual void ApplyProperties()
        {
            EditorLook.Apply(this, props.Appearance);
            // Only Appearance, a MaxLength above zero and ReadOnly reach the box, and ReadOnly is
            // only ever switched on. Mask and CharacterCasing are stored but not applied, unlike
            // DevExpress, which enforces both.
            if (props is RepositoryItemTextEdit t && t.MaxLength > 0) MaxLength = t.MaxLength;
            if (props.ReadOnly) ReadOnly = true;
        }
        /// <summary>
        /// EditValue reads back as the text string, so an assigned number or date returns as a
        /// string. In DevExpress the assigned object is kept until the user edits it.
        /// </summary>
        public object EditValue { get => Text; set => Text = value == null || value is DBNull ? "" : Convert.ToString(value); }
        public event EventHandler EditValueChanged;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); EditValueChanged?.Invoke(this, e); props.RaiseEditValueChanged(this); }
        public object MenuManager { get; set; }
        public string ToolTip { get; set; }
    }

    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() : base(new RepositoryItemButtonEdit()) { }
        internal ButtonEdit(RepositoryItem p) : base(p) { }
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)props;
        public event ButtonPressedEventHandler ButtonClick;
        /// <summary>
        /// No buttons are drawn. ButtonClick is raised only by a double-click and only for the
        /// first button, unlike DevExpress, where each visible button is drawn in the box and
        /// clicked on its own.
        /// </summary>
        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            var b = Properties.Buttons.Count > 0 ? Properties.Buttons[0] : null;
            if (b != null && b.Enabled && !ReadOnly) ButtonClick?.Invoke(this, new ButtonPressedEventArgs(b));
        }
    }

    public class ComboBoxEdit : ComboBox, BaseEdit
    {
        readonly RepositoryItemComboBox props;
        object free; bool setting;
        public ComboBoxEdit() : this(new RepositoryItemComboBox()) { }
        internal ComboBoxEdit(RepositoryItemComboBox p)
        {
            props = p;
            p.Items.Changed += ItemsChanged;
            Disposed += (s, e) => p.Items.Changed -= ItemsChanged;
            ItemsChanged(null, null);
            EditorLook.Follow(this, p, () =>
            {
                EditorLook.Apply(this, p.Appearance); Enabled = p.Enabled;
                // Without its text editor the combo only picks from its items.
                var style = p.TextEditStyle == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                if (DropDownStyle != style) { setting = true; try { DropDownStyle = style; } finally { setting = false; } }
            });
        }
        // Follows the item list without raising selection events, as a list change is no user choice.
        void ItemsChanged(object s, EventArgs e)
        {
            if (IsDisposed) return;
            var sel = SelectedIndex >= 0 ? SelectedItem : null;
            setting = true;
            try
            {
                BeginUpdate();
                base.Items.Clear();
                foreach (var o in props.Items) base.Items.Add(o ?? "");
                EndUpdate();
                if (sel != null && base.Items.Contains(sel)) SelectedItem = sel;
                else if (free != null && base.Items.Contains(free)) { SelectedItem = free; free = null; }
                else if (sel != null) free = sel;
            }
            finally { setting = false; }
        }
        public RepositoryItemComboBox Properties => props;
        public object EditValue
        {
            get => SelectedIndex >= 0 ? SelectedItem : free ?? (string.IsNullOrEmpty(Text) ? null : Text);
            set
            {
                setting = true;
                try
                {
                    free = null;
                    int i = value == null ? -1 : base.Items.IndexOf(value);
                    if (i >= 0) SelectedIndex = i;
                    else { SelectedIndex = -1; free = value is DBNull ? null : value; Text = free == null ? "" : Convert.ToString(free); }
                }
                finally { setting = false; }
                RaiseEditValueChanged();
            }
        }
        public event EventHandler EditValueChanged;
        void RaiseEditValueChanged() { EditValueChanged?.Invoke(this, EventArgs.Empty); props.RaiseEditValueChanged(this); }
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (!setting) { free = null; props.RaiseSelectedIndexChanged(this); RaiseEditValueChanged(); }
        }
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (!setting && SelectedIndex < 0) { free = null; RaiseEditValueChanged(); }
        }
        public object MenuManager { get; set; }
        public string ToolTip { get; set; }
    }

    // A text box holding dd/MM/yyyy: a typed date is taken when Enter is pressed or the editor is left
    // (Mono's DateTimePicker takes no typing into a blank value); text that is no date puts the last value back.
    public class DateEdit : TextBox, BaseEdit
    {
        readonly RepositoryItemDateEdit props;
        object value;
        public DateEdit() : this(new RepositoryItemDateEdit()) { }
        internal DateEdit(RepositoryItemDateEdit p)
        {
            props = p;
            EditorLook.Follow(this, p, () => EditorLook.Apply(this, p.Appearance));
        }
        public RepositoryItemDateEdit Properties => props;
        public object EditValue
        {
            get => value;
            set
            {
                this.value = value == null || value is DBNull ? null : (object)Convert.ToDateTime(value);
                // The date is always shown as dd/MM/yyyy, whatever the culture or mask, and there
                // is no calendar drop-down, unlike DevExpress's DateEdit.
                Text = this.value == null ? "" : ((DateTime)this.value).ToString("dd/MM/yyyy");
                RaiseChanged();
            }
        }
        public DateTime DateTime { get => value is DateTime d ? d : DateTime.MinValue; set => EditValue = value; }
        void Take()
        {
            var t = Text.Trim();
            if (t == "") { if (value != null) EditValue = null; }
            else if (DateTime.TryParseExact(t, new[] { "dd/MM/yyyy", "d/M/yyyy", "d/M/yy", "yyyy-MM-dd" }, null, System.Globalization.DateTimeStyles.None, out var d)
                     || DateTime.TryParse(t, out d)) { if (!Equals(value, d)) EditValue = d; }
            else EditValue = value;
        }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (e.KeyCode == Keys.Enter) Take(); }
        protected override void OnValidating(System.ComponentModel.CancelEventArgs e) { Take(); base.OnValidating(e); }
        public event EventHandler EditValueChanged;
        void RaiseChanged() { EditValueChanged?.Invoke(this, EventArgs.Empty); props.RaiseEditValueChanged(this); }
        public object MenuManager { get; set; }
        public string ToolTip { get; set; }
    }

    public class CheckEdit : CheckBox, BaseEdit
    {
        readonly RepositoryItemCheckEdit props;
        public CheckEdit() : this(new RepositoryItemCheckEdit()) { }
        internal CheckEdit(RepositoryItemCheckEdit p) { props = p; EditorLook.Follow(this, p, () => { EditorLook.Apply(this, p.Appearance); if (p.Caption != null) Text = p.Caption; }); AutoSize = true; }
        public RepositoryItemCheckEdit Properties => props;
        public object EditValue { get => Checked; set => Checked = value != null && !(value is DBNull) && Convert.ToBoolean(value); }
        public event EventHandler EditValueChanged;
        protected override void OnCheckedChanged(EventArgs e) { base.OnCheckedChanged(e); EditValueChanged?.Invoke(this, e); props.RaiseEditValueChanged(this); }
        public object MenuManager { get; set; }
        public string ToolTip { get; set; }
    }

    public class SpinEdit : NumericUpDown, BaseEdit
    {
        readonly RepositoryItemSpinEdit props;
        public SpinEdit() : this(new RepositoryItemSpinEdit()) { }
        internal SpinEdit(RepositoryItemSpinEdit p)
        {
            props = p;
            // A MaxValue not above MinValue gives a fixed range of MinValue to 1,000,000, so with
            // both at zero no negative number can be entered. In DevExpress, both at zero means no
            // limit. IsFloatValue only sets two decimal places here.
            EditorLook.Follow(this, p, () => { Maximum = p.MaxValue > p.MinValue ? p.MaxValue : 1000000m; Minimum = p.MinValue; DecimalPlaces = p.IsFloatValue ? 2 : 0; });
        }
        public RepositoryItemSpinEdit Properties => props;
        public object EditValue { get => Value; set { var d = value == null || value is DBNull ? 0m : Convert.ToDecimal(value); Value = Math.Max(Minimum, Math.Min(Maximum, d)); } }
        public event EventHandler EditValueChanged;
        protected override void OnValueChanged(EventArgs e) { base.OnValueChanged(e); EditValueChanged?.Invoke(this, e); props.RaiseEditValueChanged(this); }
    }

    // Shows a colour and picks another through the colour dialog.
    public class ColorEdit : Button, BaseEdit
    {
        readonly RepositoryItemColorEdit props;
        Color color = Color.Empty;
        public ColorEdit() : this(new RepositoryItemColorEdit()) { }
        /// <summary>
        /// Unlike the other editors here, this one does not follow its repository item, so the
        /// item's Appearance and Enabled never reach it.
        /// </summary>
        internal ColorEdit(RepositoryItemColorEdit p) { props = p; FlatStyle = FlatStyle.Flat; Height = 22; }
        public RepositoryItemColorEdit Properties => props;
        public Color Color { get => color; set { color = value; BackColor = value.IsEmpty ? SystemColors.Window : value; Text = value.IsEmpty ? "" : value.Name; EditValueChanged?.Invoke(this, EventArgs.Empty); props.RaiseEditValueChanged(this); } }
        public object EditValue { get => color; set => Color = value is Color c ? c : value is int i ? Color.FromArgb(i) : Color.Empty; }
        public event EventHandler EditValueChanged;
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // Opens the standard colour dialog and uses only ShowCustomColors. The item's
            // ColorDialogType and other Show flags are ignored, unlike DevExpress, whose ColorEdit
            // drops down a colour palette.
            using (var d = new ColorDialog { Color = color, FullOpen = props.ShowCustomColors })
                if (d.ShowDialog(FindForm()) == DialogResult.OK) Color = d.Color;
        }
    }

    // A combo box over the repository item's data source.
    public class SearchLookUpEdit : ComboBox, BaseEdit
    {
        readonly RepositoryItemSearchLookUpEdit props;
        public SearchLookUpEdit() : this(new RepositoryItemSearchLookUpEdit()) { }
        internal SearchLookUpEdit(RepositoryItemSearchLookUpEdit p)
        {
            props = p;
            EditorLook.Follow(this, p, () =>
            {
                // A plain bound combo box with no search box, and PopupView is ignored, unlike
                // DevExpress, which drops down a grid with searching. The binding is redone only
                // when the DataSource object itself changes.
                if (DataSource == p.DataSource) return;
                DisplayMember = p.DisplayMember; ValueMember = p.ValueMember ?? "";
                DataSource = p.DataSource;
                SelectedIndex = -1; // a bound ComboBox picks its first row; the lookup starts empty
            });
        }
        public RepositoryItemSearchLookUpEdit Properties => props;
        public object EditValue { get => string.IsNullOrEmpty(ValueMember) ? SelectedItem : SelectedValue; set { if (string.IsNullOrEmpty(ValueMember)) SelectedItem = value; else SelectedValue = value; } }
        public event EventHandler EditValueChanged;
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); EditValueChanged?.Invoke(this, e); props.RaiseEditValueChanged(this); }
    }

    // Radio buttons for the repository item's items; EditValue is the checked item's value.
    public class RadioGroup : FlowLayoutPanel, BaseEdit
    {
        readonly RepositoryItemRadioGroup props = new RepositoryItemRadioGroup();
        int index = -1;
        public RadioGroup()
        {
            FlowDirection = FlowDirection.TopDown;
            props.Items.Changed += (s, e) => Rebuild();
            EditorLook.Follow(this, props, () => EditorLook.Apply(this, props.Appearance));
        }
        public RepositoryItemRadioGroup Properties => props;
        void Rebuild()
        {
            Controls.Clear();
            for (int i = 0; i < props.Items.Count; i++)
            {
                int n = i;
                // RadioGroupItem.Enabled is not applied to the button, unlike DevExpress, where a
                // disabled item cannot be picked.
                var rb = new RadioButton { Text = props.Items[i].Description, AutoSize = true, Checked = i == index };
                rb.CheckedChanged += (s, e) => { if (rb.Checked) SelectedIndex = n; };
                Controls.Add(rb);
            }
        }
        public int SelectedIndex
        {
            get => index;
            set
            {
                if (index == value) return;
                index = value;
                for (int i = 0; i < Controls.Count; i++) ((RadioButton)Controls[i]).Checked = i == value;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public object EditValue
        {
            get => index >= 0 && index < props.Items.Count ? props.Items[index].Value : null;
            set
            {
                int i = -1;
                for (int k = 0; k < props.Items.Count; k++) if (Equals(props.Items[k].Value, value) || (value != null && props.Items[k].Value != null && Convert.ToString(props.Items[k].Value) == Convert.ToString(value))) { i = k; break; }
                SelectedIndex = i;
            }
        }
        public event EventHandler EditValueChanged;
        public event EventHandler SelectedIndexChanged;
    }

    public class LabelControl : Label
    {
        LabelAutoSizeMode mode;
        public LabelControl()
        {
            AutoSize = true;
            Appearance.Changed += (s, e) =>
            {
                EditorLook.Apply(this, Appearance);
                var h = Appearance.TextOptions.HAlignment;
                TextAlign = h == HorzAlignment.Center ? ContentAlignment.MiddleCenter : h == HorzAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
            };
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// Vertical turns AutoSize off here, so the label neither wraps nor grows in height. In
        /// DevExpress, Vertical wraps the text and fits the height to it.
        /// </summary>
        public LabelAutoSizeMode AutoSizeMode { get => mode; set { mode = value; AutoSize = value != LabelAutoSizeMode.None && value != LabelAutoSizeMode.Vertical; } }
        public ImageAlignToText ImageAlignToText { get; set; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public string ToolTip { get; set; }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        BorderStyles border;
        public PanelControl() { base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle; Appearance.Changed += (s, e) => EditorLook.Apply(this, Appearance); }
        public new BorderStyles BorderStyle { get => border; set { border = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; } }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class GroupControl : GroupBox, ISupportInitialize
    {
        string caption = ""; bool show = true;
        /// <summary>
        /// The caption look is applied to the whole group box, so its font also reaches child
        /// controls that keep the default font, while Appearance is never applied. In DevExpress,
        /// AppearanceCaption styles only the caption.
        /// </summary>
        public GroupControl() { AppearanceCaption.Changed += (s, e) => EditorLook.Apply(this, AppearanceCaption); }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public ImageOptions CaptionImageOptions { get; } = new ImageOptions();
        public bool ShowCaption { get => show; set { show = value; base.Text = show ? caption : ""; } }
        public override string Text { get => caption; set { caption = value ?? ""; base.Text = show ? caption : ""; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SimpleButton : Button
    {
        public SimpleButton() { Appearance.Changed += (s, e) => EditorLook.Apply(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// ImageOptions and AllowFocus are only stored, so no image is shown and the button can
        /// still take focus, unlike DevExpress.
        /// </summary>
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public string ToolTip { get; set; }
        public bool AllowFocus { get; set; } = true;
    }

    // Items keep a value and a check state; checking one in Single mode clears the others.
    public class CheckedListBoxControl : CheckedListBox, ISupportInitialize
    {
        bool syncing;
        public CheckedListBoxControl()
        {
            Items = new CheckedListBoxItemCollection(this);
            Appearance.Changed += (s, e) => EditorLook.Apply(this, Appearance);
        }
        public new CheckedListBoxItemCollection Items { get; }
        internal ObjectCollection BaseItems => base.Items;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public CheckMode CheckMode { get; set; }
        public CheckStyles CheckStyle { get; set; }
        public DefaultBoolean ShowToolTipForTrimmedText { get; set; }
        public int ItemCount => base.Items.Count;
        public new object SelectedValue => (SelectedItem as CheckedListBoxItem)?.Value;
        internal void SyncCheck(CheckedListBoxItem item)
        {
            int i = base.Items.IndexOf(item);
            if (i < 0 || syncing) return;
            syncing = true;
            try { SetItemCheckState(i, item.CheckState); } finally { syncing = false; }
        }
        protected override void OnItemCheck(ItemCheckEventArgs e)
        {
            base.OnItemCheck(e);
            if (syncing) return;
            syncing = true;
            try
            {
                ((CheckedListBoxItem)base.Items[e.Index]).SetState(e.NewValue);
                if (CheckMode == CheckMode.Single && e.NewValue == CheckState.Checked)
                    for (int i = 0; i < base.Items.Count; i++)
                        if (i != e.Index && GetItemCheckState(i) != CheckState.Unchecked) { ((CheckedListBoxItem)base.Items[i]).SetState(CheckState.Unchecked); SetItemCheckState(i, CheckState.Unchecked); }
            }
            finally { syncing = false; }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    // Two panels with a splitter; either panel can be collapsed.
    public class SplitContainerControl : SplitContainer, ISupportInitialize
    {
        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel { Dock = DockStyle.Fill };
            Panel2 = new SplitGroupPanel { Dock = DockStyle.Fill };
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
        }
        public new SplitGroupPanel Panel1 { get; }
        public new SplitGroupPanel Panel2 { get; }
        public SplitCollapsePanel CollapsePanel { get; set; }
        public bool Horizontal { get => Orientation == Orientation.Vertical; set => Orientation = value ? Orientation.Vertical : Orientation.Horizontal; }
        public int SplitterPosition { get => SplitterDistance; set { try { SplitterDistance = value; } catch (Exception) { } } }
        public bool IsPanelCollapsed => base.Panel1Collapsed || base.Panel2Collapsed;
        public bool Collapsed { get => IsPanelCollapsed; set => SetPanelCollapsed(value); }
        public void SetPanelCollapsed(bool collapse)
        {
            if (collapse == IsPanelCollapsed) return;
            if (!collapse) { base.Panel1Collapsed = false; base.Panel2Collapsed = false; }
            else if (CollapsePanel == SplitCollapsePanel.Panel1) base.Panel1Collapsed = true;
            else base.Panel2Collapsed = true;
            SplitGroupPanelCollapsed?.Invoke(this, new SplitGroupPanelCollapsedEventArgs(collapse));
        }
        public event SplitGroupPanelCollapsedEventHandler SplitGroupPanelCollapsed;
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class SplitGroupPanel : Panel, ISupportInitialize
    {
        public int MinSize { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class SplitGroupPanelCollapsedEventArgs : EventArgs
    {
        public SplitGroupPanelCollapsedEventArgs(bool c) { Collapsed = c; }
        public bool Collapsed { get; }
    }
    public delegate void SplitGroupPanelCollapsedEventHandler(object sender, SplitGroupPanelCollapsedEventArgs e);
}

namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, OK, Plus, Minus, Redo, Undo, Combo, SpinUp, SpinDown, SpinRight, SpinLeft, Ellipsis, Delete, Search, Clear, DropDown }
    public enum CheckStyles { Standard, Style1, UserDefined, Radio, UseImageOptions }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }

    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
    }
    public class EditorButtonCollection : List<EditorButton> { }
    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton b) { Button = b; }
        public EditorButton Button { get; }
    }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    // The list behind a combo box; editors showing it follow its changes.
    public class ComboBoxItemCollection : IList
    {
        readonly List<object> list = new List<object>();
        int update;
        internal event EventHandler Changed;
        void OnChanged() { if (update == 0) Changed?.Invoke(this, EventArgs.Empty); }
        public void BeginUpdate() => update++;
        public void EndUpdate() { if (update > 0 && --update == 0) OnChanged(); }
        public int Add(object o) { list.Add(o); OnChanged(); return list.Count - 1; }
        public void AddRange(IEnumerable items) { list.AddRange(items.Cast<object>().ToList()); OnChanged(); }
        public void Clear() { list.Clear(); OnChanged(); }
        public void Insert(int i, object o) { list.Insert(i, o); OnChanged(); }
        public void Remove(object o) { list.Remove(o); OnChanged(); }
        public void RemoveAt(int i) { list.RemoveAt(i); OnChanged(); }
        public bool Contains(object o) => list.Contains(o);
        public int IndexOf(object o) => list.IndexOf(o);
        public int Count => list.Count;
        public object this[int i] { get => list[i]; set { list[i] = value; OnChanged(); } }
        public bool IsReadOnly => false;
        public bool IsFixedSize => false;
        public object SyncRoot => list;
        public bool IsSynchronized => false;
        public void CopyTo(Array a, int i) => ((IList)list).CopyTo(a, i);
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public object Value { get; set; }
        public string Description { get; set; } = "";
        public bool Enabled { get; set; } = true;
    }
    public class RadioGroupItemCollection : IEnumerable<RadioGroupItem>
    {
        readonly List<RadioGroupItem> list = new List<RadioGroupItem>();
        internal event EventHandler Changed;
        public void Add(RadioGroupItem i) { list.Add(i); Changed?.Invoke(this, EventArgs.Empty); }
        public void AddRange(RadioGroupItem[] items) { list.AddRange(items); Changed?.Invoke(this, EventArgs.Empty); }
        public int Count => list.Count;
        public RadioGroupItem this[int i] => list[i];
        public IEnumerator<RadioGroupItem> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class CheckedListBoxItem
    {
        CheckState state;
        internal CheckedListBoxControl Owner;
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(object value) { Value = value; }
        public CheckedListBoxItem(object value, string description) { Value = value; Description = description; }
        public object Value { get; set; }
        public string Description { get; set; }
        public CheckState CheckState { get => state; set { state = value; Owner?.SyncCheck(this); } }
        internal void SetState(CheckState s) => state = s;
        public override string ToString() => Description ?? Convert.ToString(Value);
    }
    public class CheckedListBoxItemCollection : IEnumerable<CheckedListBoxItem>
    {
        readonly CheckedListBoxControl owner;
        internal CheckedListBoxItemCollection(CheckedListBoxControl o) { owner = o; }
        public int Add(object value)
        {
            var it = value as CheckedListBoxItem ?? new CheckedListBoxItem(value);
            it.Owner = owner;
            int i = owner.BaseItems.Add(it);
            if (it.CheckState != CheckState.Unchecked) owner.SyncCheck(it);
            return i;
        }
        public void AddRange(IEnumerable values) { foreach (var v in values.Cast<object>().ToList()) Add(v); }
        public void Clear() => owner.BaseItems.Clear();
        public void RemoveAt(int i) => owner.BaseItems.RemoveAt(i);
        public int Count => owner.BaseItems.Count;
        public CheckedListBoxItem this[int i] => (CheckedListBoxItem)owner.BaseItems[i];
        public IEnumerator<CheckedListBoxItem> GetEnumerator() => owner.BaseItems.Cast<CheckedListBoxItem>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace DevExpress.XtraEditors.Popup
{
    public enum ColorDialogType { Simple, Advanced, NamedColors }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, Numeric, DateTime, RegEx, Simple }
    public class MaskProperties
    {
        public string EditMask { get; set; } = "";
        public MaskType MaskType { get; set; }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    // Settings an editor is made from; editors made from one item share it and raise its events with themselves as sender.
    public class RepositoryItem : Component, ISupportInitialize
    {
        bool enabled = true;
        public RepositoryItem() { Appearance.Changed += (s, e) => OnPropertiesChanged(); }
        public string Name { get; set; } = "";
        public bool AutoHeight { get; set; } = true;
        public object Tag { get; set; }
        /// <summary>
        /// Setting ReadOnly raises no PropertiesChanged, so existing editors pick it up only on a
        /// later Enabled, Appearance or EndInit change. Enabled itself reaches only ComboBoxEdit.
        /// In DevExpress, every editor follows both at once.
        /// </summary>
        public bool ReadOnly { get; set; }
        public bool Enabled { get => enabled; set { enabled = value; OnPropertiesChanged(); } }
        public string NullText { get; set; } = "";
        public string NullValuePrompt { get; set; } = "";
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
        public event EventHandler EditValueChanged;
        internal event EventHandler PropertiesChanged;
        protected internal void OnPropertiesChanged() => PropertiesChanged?.Invoke(this, EventArgs.Empty);
        internal void RaiseEditValueChanged(object editor) => EditValueChanged?.Invoke(editor, EventArgs.Empty);
        public virtual Control CreateEditor() => new TextEdit();
        public void BeginInit() { }
        public void EndInit() => OnPropertiesChanged();
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public int MaxLength { get; set; }
        public Mask.MaskProperties Mask { get; } = new Mask.MaskProperties();
        public CharacterCasing CharacterCasing { get; set; }
        public override Control CreateEditor() => new TextEdit(this);
    }
    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public TextEditStyles TextEditStyle { get; set; }
        public override Control CreateEditor() => new ButtonEdit(this);
    }
    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public bool UseCtrlScroll { get; set; }
        /// <summary>
        /// Sorted is stored but the items are never sorted, unlike DevExpress.
        /// </summary>
        public bool Sorted { get; set; }
        public void BeginUpdate() => Items.BeginUpdate();
        public void EndUpdate() => Items.EndUpdate();
        public event EventHandler SelectedIndexChanged;
        internal void RaiseSelectedIndexChanged(object editor) => SelectedIndexChanged?.Invoke(editor, EventArgs.Empty);
        public override Control CreateEditor() => new ComboBoxEdit(this);
    }
    public class RepositoryItemTimeEdit : RepositoryItemButtonEdit { }
    public class RepositoryItemDateEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemTimeEdit CalendarTimeProperties { get; } = new RepositoryItemTimeEdit();
        public override Control CreateEditor() => new DateEdit(this);
    }
    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public bool IsFloatValue { get; set; } = true;
        public decimal MaxValue { get; set; }
        public decimal MinValue { get; set; }
        public override Control CreateEditor() => new SpinEdit(this);
    }
    public class RepositoryItemColorEdit : RepositoryItemButtonEdit
    {
        public Popup.ColorDialogType ColorDialogType { get; set; }
        public bool ShowCustomColors { get; set; } = true;
        public bool ShowMoreColorsButton { get; set; } = true;
        public bool ShowSystemColors { get; set; } = true;
        public override Control CreateEditor() => new ColorEdit(this);
    }
    public class RepositoryItemColorPickEdit : RepositoryItemColorEdit
    {
        public Color AutomaticColor { get; set; }
    }
    public class RepositoryItemFontEdit : RepositoryItemComboBox
    {
        public override Control CreateEditor()
        {
            if (Items.Count == 0) { Items.BeginUpdate(); foreach (var f in FontFamily.Families) Items.Add(f.Name); Items.EndUpdate(); }
            return base.CreateEditor();
        }
    }
    public class RepositoryItemSearchLookUpEdit : RepositoryItemButtonEdit
    {
        object source;
        public object DataSource { get => source; set { source = value; OnPropertiesChanged(); } }
        public string DisplayMember { get; set; } = "";
        public string ValueMember { get; set; }
        public string KeyMember { get; set; } = "";
        public XtraGrid.Views.Grid.GridView PopupView { get; set; }
        public bool ShowFooter { get; set; }
        public override Control CreateEditor() => new SearchLookUpEdit(this);
    }
    public class RepositoryItemCheckEdit : RepositoryItem
    {
        string caption;
        public string Caption { get => caption; set { caption = value; OnPropertiesChanged(); } }
        public override Control CreateEditor() => new CheckEdit(this);
    }
    public class RepositoryItemRadioGroup : RepositoryItem
    {
        /// <summary>
        /// CreateEditor is not overridden, so this item makes a TextEdit rather than a RadioGroup
        /// as in DevExpress. A RadioGroup always uses its own item instead of a given one.
        /// </summary>
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
    }
}
