// Stands in for the DevExpress WinForms grid: a GridControl holding a DataGridView, its GridView keeping columns, rows and events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
    public class GridSummaryItem
    {
        public GridSummaryItem() { }
        public GridSummaryItem(SummaryItemType type, string field, string format) { SummaryType = type; FieldName = field; DisplayFormat = format; }
        public SummaryItemType SummaryType { get; set; }
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";
        public object Tag { get; set; }
        public object SummaryValue { get; internal set; }
    }
    public class GridColumnSummaryItem : GridSummaryItem
    {
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType type, string field, string format) : base(type, field, format) { }
    }

    public class ViewCollection : List<BaseView> { }

    // The grid control: shows its main view's rows in a DataGridView.
    public class GridControl : Panel, ISupportInitialize
    {
        // Ctrl+click adds a row to the selection or takes it out (Mono's grid would clear the others).
        internal sealed class RowGrid : DataGridView
        {
            protected override void OnMouseDown(MouseEventArgs e)
            {
                var hit = HitTest(e.X, e.Y);
                if (!MultiSelect || (ModifierKeys & Keys.Control) == 0 || hit.RowIndex < 0) { base.OnMouseDown(e); return; }
                var keep = SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).ToList();
                base.OnMouseDown(e);
                foreach (var i in keep) Rows[i].Selected = true;
                Rows[hit.RowIndex].Selected = !keep.Contains(hit.RowIndex);
            }
        }
        internal readonly DataGridView Grid = new RowGrid
        {
            Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersWidth = 24, BackgroundColor = SystemColors.Window
        };
        // The footer under the rows, where the main view draws its column summaries.
        internal readonly Panel Footer = new FooterPanel { Dock = DockStyle.Bottom, Height = 22, Visible = false };
        sealed class FooterPanel : Panel { public FooterPanel() { DoubleBuffered = true; ResizeRedraw = true; } }
        // Stands for the new-item row: a click adds a row to the data source.
        internal readonly Label NewRow = new Label { Dock = DockStyle.Bottom, Height = 20, Text = "Click here to add a new row", TextAlign = ContentAlignment.MiddleLeft, ForeColor = SystemColors.GrayText, BorderStyle = BorderStyle.FixedSingle, Visible = false };
        object source; string member = ""; BaseView main; int update, init;
        public GridControl()
        {
            Controls.Add(Grid);
            Controls.Add(NewRow);
            Controls.Add(Footer);
            Grid.DataError += (s, e) => e.ThrowException = false;
        }
        public BaseView MainView { get => main; set { main = value; if (value != null) value.GridControl = this; } }
        public ViewCollection ViewCollection { get; } = new ViewCollection();
        public XtraBars.Ribbon.RepositoryItemCollection RepositoryItems { get; } = new XtraBars.Ribbon.RepositoryItemCollection();
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        public object DataSource { get => source; set { source = value; Bind(); } }
        public string DataMember { get => member; set { member = value ?? ""; Bind(); } }
        public object MenuManager { get; set; }
        public bool ShowOnlyPredefinedDetails { get; set; }
        /// <summary>
        /// Always true in this stub; the DevExpress GridControl reports here whether its printing
        /// library is available.
        /// </summary>
        public bool IsPrintingAvailable => true;
        // A new source is shown at once (rows of a source the program has let go are never shown); only the designer's
        // initialisation waits. BeginUpdate/EndUpdate hold back the row styles and refresh at the end.
        internal void Bind() { if (init == 0) (main as GridView)?.Bind(); }
        public void BeginUpdate() => update++;
        public void EndUpdate() { if (update > 0 && --update == 0) main?.RefreshData(); }
        internal bool Updating => update > 0;
        public void ForceInitialize() => Bind();
        public void RefreshDataSource() => main?.RefreshData();
        public void BeginInit() => init++;
        public void EndInit() { if (init > 0) init--; Bind(); }

        PrintDocument MakeDocument()
        {
            var doc = new PrintDocument { DocumentName = Name };
            int row = 0;
            doc.BeginPrint += (s, e) => row = 0;
            doc.PrintPage += (s, e) =>
            {
                var f = Grid.DefaultCellStyle.Font ?? Font;
                // A printed page in points, text not clipped to its cell: Mono's printing surface takes its units as points
                // whatever the page unit, and clips text laid out in rectangles of points away. The preview keeps its units.
                var g = e.Graphics; float k = doc.PrintController.IsPreview ? 1f : 0.72f;
                if (k < 1) g.PageUnit = GraphicsUnit.Point;
                var m = new RectangleF(e.MarginBounds.X * k, e.MarginBounds.Y * k, e.MarginBounds.Width * k, e.MarginBounds.Height * k);
                var sf = new StringFormat(StringFormatFlags.NoClip | StringFormatFlags.NoWrap);
                float y = m.Top, x;
                var cols = Grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible && c.Tag != null).OrderBy(c => c.DisplayIndex).ToList();
                // Columns keep their shown widths, widened to their printed text; a table wider than the page is printed smaller, text and all.
                float dpi; using (var sg = Grid.CreateGraphics()) dpi = sg.DpiX; // shown widths are in the screen's pixels
                float h = f.GetHeight(g) + 3;
                using (var bold = new Font(f, FontStyle.Bold))
                {
                    var w = cols.Select(c => Math.Max(c.Width * k * 100f / dpi, Grid.Rows.Cast<DataGridViewRow>().Select(r => g.MeasureString(Convert.ToString(r.Cells[c.Index].FormattedValue), f).Width)
                        .Concat(new[] { g.MeasureString(c.HeaderText, bold).Width }).Max() + 4)).ToList();
                    float scale = Math.Min(1f, m.Width / Math.Max(1f, w.Sum())), left = m.Left / scale, bottom = m.Bottom / scale;
                    g.ScaleTransform(scale, scale); y /= scale;
                    x = left;
                    for (int i = 0; i < cols.Count; i++) { g.DrawString(cols[i].HeaderText, bold, Brushes.Black, new RectangleF(x, y, w[i], h), sf); x += w[i]; }
                    y += h;
                    for (; row < Grid.Rows.Count && y + h <= bottom; row++, y += h)
                    {
                        if (!Grid.Rows[row].Visible) { y -= h; continue; }
                        x = left;
                        for (int i = 0; i < cols.Count; i++) { g.DrawString(Convert.ToString(Grid.Rows[row].Cells[cols[i].Index].FormattedValue), f, Brushes.Black, new RectangleF(x, y, w[i], h), sf); x += w[i]; }
                    }
                }
                e.HasMorePages = row < Grid.Rows.Count;
            };
            return doc;
        }
        public void Print() { using (var d = MakeDocument()) d.Print(); }
        public void ShowPrintPreview() { using (var d = MakeDocument()) using (var p = new PrintPreviewWindow { Document = d, Width = 900, Height = 700 }) p.ShowDialog(FindForm()); }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool AllowSort { get; set; } = true;
    }
    public class GridColumnSummaryItemCollection : List<GridSummaryItem> { }

    public class GridColumn : Component
    {
        bool visible; int index = -1;
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public bool Visible { get => visible; set { visible = value; if (!value) index = -1; else if (index < 0) index = int.MaxValue; View?.ColumnsChanged(); } }
        public int VisibleIndex { get => index; set { index = value; visible = value >= 0; View?.ColumnsChanged(); } }
        public int Width { get; set; } = 75;
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public GridColumnSummaryItemCollection Summary { get; } = new GridColumnSummaryItemCollection();
        public XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        public object Tag { get; set; }
        public GridView View { get; internal set; }
        public string GetCaption() => string.IsNullOrEmpty(Caption) ? FieldName : Caption;
    }

    public class GridColumnCollection : IEnumerable<GridColumn>
    {
        readonly List<GridColumn> list = new List<GridColumn>();
        readonly GridView view;
        internal GridColumnCollection(GridView v) { view = v; }
        public void Add(GridColumn c) { c.View = view; list.Add(c); view.ColumnsChanged(); }
        public void AddRange(GridColumn[] cs) { foreach (var c in cs) { c.View = view; list.Add(c); } view.ColumnsChanged(); }
        internal void AddSilently(GridColumn c) { c.View = view; list.Add(c); }
        public GridColumn AddField(string field) { var c = new GridColumn { FieldName = field, Name = "col" + field }; Add(c); return c; }
        public GridColumn AddVisible(string field) { var c = AddField(field); c.VisibleIndex = list.Count - 1; return c; }
        public void Clear() { list.Clear(); view.ColumnsChanged(); }
        public int IndexOf(GridColumn c) => list.IndexOf(c);
        public int Count => list.Count;
        public GridColumn ColumnByFieldName(string f) => list.FirstOrDefault(c => string.Equals(c.FieldName, f, StringComparison.OrdinalIgnoreCase));
        public GridColumn this[int i] => list[i];
        public GridColumn this[string field] => ColumnByFieldName(field);
        public IEnumerator<GridColumn> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int handle, GridColumn col, object value) { RowHandle = handle; Column = col; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }
    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prev, int focused) { PrevFocusedRowHandle = prev; FocusedRowHandle = focused; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }
    public class RowFilterEventArgs : EventArgs
    {
        public RowFilterEventArgs(int listSourceRow, bool visible) { ListSourceRow = listSourceRow; Visible = visible; }
        public int ListSourceRow { get; }
        public bool Visible { get; set; }
        public bool Handled { get; set; }
    }
    public class ValidateRowEventArgs : EventArgs
    {
        public ValidateRowEventArgs(int handle, object row) { RowHandle = handle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
        public bool Valid { get; set; } = true;
        public string ErrorText { get; set; } = "";
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);
    public delegate void RowFilterEventHandler(object sender, RowFilterEventArgs e);
    public delegate void ValidateRowEventHandler(object sender, ValidateRowEventArgs e);

    public class BaseView : Component, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        GridControl grid;
        public string Name { get; set; } = "";
        public string ViewCaption { get; set; } = "";
        public GridControl GridControl { get => grid; set { if (grid == value) return; grid = value; if (value != null && value.MainView == null) value.MainView = this; OnAttached(); } }
        protected virtual void OnAttached() { }
        public virtual void RefreshData() { }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DetailMode { Default, Classic, Embedded }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GridEditingMode { Default, Inplace, EditForm, EditFormInplace }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }
    public enum NewItemRowPosition { None, Top, Bottom }

    public class RowStyleEventArgs : EventArgs
    {
        public RowStyleEventArgs(int handle, AppearanceObject a) { RowHandle = handle; Appearance = a; }
        public int RowHandle { get; }
        public AppearanceObject Appearance { get; }
    }
    public class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int handle, GridColumn col, AppearanceObject a) { RowHandle = handle; Column = col; Appearance = a; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public AppearanceObject Appearance { get; }
        public object CellValue { get; internal set; }
    }
    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);
    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public class GridViewAppearances
    {
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupFooter { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
        public AppearanceObject GroupPanel { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
    }
    // Options the shown grid follows at once (Changed) are those the program changes while rows are shown.
    public class GridOptionsBehavior
    {
        internal Action Changed;
        DefaultBoolean add; bool editable = true, readOnly;
        public DefaultBoolean AlignGroupSummaryInGroupRow { get; set; }
        public DefaultBoolean AllowAddRows { get => add; set { add = value; Changed?.Invoke(); } }
        public DefaultBoolean AllowDeleteRows { get; set; }
        public bool Editable { get => editable; set { editable = value; Changed?.Invoke(); } }
        public bool ReadOnly { get => readOnly; set { readOnly = value; Changed?.Invoke(); } }
        public GridEditingMode EditingMode { get; set; }
    }
    public class GridOptionsCustomization { public bool AllowFilter { get; set; } = true; public bool AllowRowSizing { get; set; } public bool AllowSort { get; set; } = true; public bool AllowGroup { get; set; } = true; }
    public class GridOptionsDetail { public DetailMode DetailMode { get; set; } public bool EnableMasterViewMode { get; set; } = true; }
    public class OptionsColumnLayout { public bool StoreAllOptions { get; set; } public bool StoreAppearance { get; set; } }
    public class GridOptionsLayout : OptionsLayoutBase { public OptionsColumnLayout Columns { get; } = new OptionsColumnLayout(); }
    public class GridOptionsMenu { public bool EnableFooterMenu { get; set; } = true; public bool EnableGroupRowMenu { get; set; } = true; public bool ShowConditionalFormattingItem { get; set; } public bool ShowFooterItem { get; set; } public bool EnableColumnMenu { get; set; } = true; }
    public class GridOptionsSelection
    {
        public string CheckBoxSelectorField { get; set; } = "";
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public DefaultBoolean ShowCheckBoxSelectorInColumnHeader { get; set; }
    }
    public class GridOptionsView
    {
        internal Action Changed;
        bool autoWidth = true, footer; NewItemRowPosition newRow;
        public bool ColumnAutoWidth { get => autoWidth; set { autoWidth = value; Changed?.Invoke(); } }
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        public NewItemRowPosition NewItemRowPosition { get => newRow; set { newRow = value; Changed?.Invoke(); } }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public bool ShowFooter { get => footer; set { footer = value; Changed?.Invoke(); } }
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowGroupedColumns { get; set; }
    }

    // Rows are shown in the grid control's DataGridView; a row handle is the shown row's index.
    public class GridView : BaseView
    {
        const string CheckName = "\u0001check";
        DataGridView dgv; int lastFocus = InvalidRowHandle, dirtyRow = -1; bool binding, filtering, fitPending;
        object boundSource; string sortField; ListSortDirection sortDir;
        readonly HashSet<object> check = new HashSet<object>();
        Control editor; int editRow; GridColumn editCol;
        public GridView()
        {
            Columns = new GridColumnCollection(this);
            OptionsView.Changed = OptionsBehavior.Changed = ApplyOptions;
        }
        public GridView(IContainer c) : this() { c?.Add(this); }
        public GridColumnCollection Columns { get; }
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsLayout OptionsLayout { get; } = new GridOptionsLayout();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        /// <summary>
        /// Only kept in this stub, and rows are never filtered by it; in DevExpress the view shows
        /// only the rows that match this filter criteria string.
        /// </summary>
        public string ActiveFilterString { get; set; } = "";
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public string PreviewFieldName { get; set; } = "";

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        public event CellValueChangedEventHandler CellValueChanged;
        public event RowFilterEventHandler CustomRowFilter;
        public event CustomSummaryEventHandler CustomSummaryCalculate;
        public event RowStyleEventHandler RowStyle;
        public event RowCellStyleEventHandler RowCellStyle;
        public event ValidateRowEventHandler ValidateRow;
        public event RowDeletingEventHandler RowDeleting;
        public event RowDeletedEventHandler RowDeleted;
        public event EventHandler SelectionChanged;

        protected override void OnAttached()
        {
            if (GridControl == null || dgv == GridControl.Grid) return;
            dgv = GridControl.Grid;
            dgv.AllowUserToOrderColumns = true;
            // Views of the control other than its main view keep out of the shown rows.
            dgv.CurrentCellChanged += (s, e) => { if (IsMain && !binding && !filtering) { CheckRow(); CheckFocus(); } };
            dgv.SelectionChanged += (s, e) => { if (IsMain && !binding && !CheckMode) SelectionChanged?.Invoke(this, EventArgs.Empty); };
            dgv.DoubleClick += (s, e) => { if (IsMain) DoubleClick?.Invoke(this, e); };
            // Rows go only through the view's own delete calls, as the program handles the Delete key itself.
            dgv.KeyDown += (s, e) => { if (IsMain) KeyDown?.Invoke(this, e); };
            dgv.CellValueChanged += (s, e) =>
            {
                if (!IsMain || binding || e.RowIndex < 0 || ColumnOf(e.ColumnIndex) == null) return;
                dirtyRow = e.RowIndex;
                CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(e.RowIndex, ColumnOf(e.ColumnIndex), dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value));
                dgv.InvalidateRow(e.RowIndex);
            };
            dgv.CellParsing += Parse;
            dgv.CellFormatting += Format;
            // The grid makes its rows only once it is on a form: the filter, check marks and best fit wait for that.
            dgv.DataBindingComplete += (s, e) => { if (!IsMain || binding || filtering) return; ShowChecks(); ApplyFilter(); CheckFocus(); if (fitPending) BestFitColumns(); };
            dgv.CellBeginEdit += (s, e) => { if (IsMain && ColumnOf(e.ColumnIndex)?.ColumnEdit != null) { e.Cancel = true; ShowEditor(e.RowIndex, e.ColumnIndex); } };
            dgv.CellClick += (s, e) => { if (IsMain && e.RowIndex >= 0 && ColumnOf(e.ColumnIndex)?.ColumnEdit != null && !dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly) ShowEditor(e.RowIndex, e.ColumnIndex); };
            dgv.CellMouseClick += (s, e) =>
            {
                if (!IsMain || e.ColumnIndex < 0 || dgv.Columns[e.ColumnIndex].Name != CheckName) return;
                if (e.RowIndex >= 0) SetChecked(e.RowIndex, !IsChecked(e.RowIndex));
                else if (OptionsSelection.ShowCheckBoxSelectorInColumnHeader != DefaultBoolean.False) { if (SelectedRowsCount == RowCount) ClearSelection(); else SelectAll(); }
            };
            dgv.Scroll += (s, e) => { if (!IsMain) return; CloseEditor(true); GridControl.Footer.Invalidate(); };
            dgv.ColumnWidthChanged += (s, e) => { if (!IsMain) return; CloseEditor(true); GridControl.Footer.Invalidate(); };
            dgv.Paint += (s, e) => { if (IsMain && GridControl.Footer.Visible) GridControl.Footer.Invalidate(); };
            GridControl.Footer.Paint += PaintFooter;
            GridControl.NewRow.Click += (s, e) => { if (IsMain) AddNewRow(); };
            foreach (var a in new[] { Appearance.Row, Appearance.HeaderPanel, Appearance.SelectedRow, Appearance.FooterPanel }) a.Changed += (s, e) => ApplyLook();
            GridControl.Bind();
        }

        bool IsMain => GridControl?.MainView == this;
        GridColumn ColumnOf(int dgvIndex) => dgvIndex < 0 ? null : dgv.Columns[dgvIndex].Tag as GridColumn;
        bool CheckMode => OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == GridMultiSelectMode.CheckBoxRowSelect;
        bool Editable => OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;

        void ApplyLook()
        {
            if (dgv == null || !IsMain) return;
            // Rows and headers grow with their fonts, as the grid draws no text taller than its cell.
            if (Appearance.Row.FontSet && dgv.DefaultCellStyle.Font != Appearance.Row.Font)
            {
                dgv.DefaultCellStyle.Font = Appearance.Row.Font;
                dgv.RowTemplate.Height = Appearance.Row.Font.Height + 7;
                foreach (DataGridViewRow r in dgv.Rows) r.Height = dgv.RowTemplate.Height;
            }
            if (Appearance.HeaderPanel.FontSet)
            {
                dgv.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font;
                dgv.ColumnHeadersHeight = Math.Max(dgv.ColumnHeadersHeight, Appearance.HeaderPanel.Font.Height + 9);
            }
            // A see-through selection colour leaves selected rows in their own colours.
            var sel = Appearance.SelectedRow;
            if (sel.Options.UseBackColor) dgv.DefaultCellStyle.SelectionBackColor = sel.BackColor.A < 255 ? dgv.DefaultCellStyle.BackColor : sel.BackColor;
            if (sel.Options.UseBackColor && sel.BackColor.A < 255) dgv.DefaultCellStyle.SelectionForeColor = dgv.DefaultCellStyle.ForeColor;
            var f = GridControl.Footer;
            f.Font = Appearance.FooterPanel.FontSet ? Appearance.FooterPanel.Font : dgv.Font;
            f.Height = f.Font.Height + 8;
            f.Invalidate();
        }

        // Follows the options the program changes while rows are shown: editing, the new-item row, footer and column widths.
        void ApplyOptions()
        {
            if (dgv == null || binding || !IsMain) return;
            bool editable = Editable;
            var props = ListHelper.GetItemProperties(GridControl.DataSource, GridControl.DataMember);
            foreach (DataGridViewColumn dc in dgv.Columns)
            {
                if (!(dc.Tag is GridColumn c)) continue;
                var p = props.Find(c.FieldName, true);
                dc.ReadOnly = !editable || c.OptionsColumn.ReadOnly || !c.OptionsColumn.AllowEdit || p == null || p.IsReadOnly;
            }
            dgv.AllowUserToAddRows = dgv.AllowUserToDeleteRows = false;
            GridControl.NewRow.Visible = editable && OptionsBehavior.AllowAddRows == DefaultBoolean.True && OptionsView.NewItemRowPosition != NewItemRowPosition.None
                && ListHelper.GetList(GridControl.DataSource, GridControl.DataMember) is IBindingList bl && bl.AllowNew;
            dgv.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
            GridControl.Footer.Visible = OptionsView.ShowFooter;
        }

        void Format(object s, DataGridViewCellFormattingEventArgs e)
        {
            if (!IsMain) return;
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || dgv.Rows[e.RowIndex].IsNewRow) return;
            // A tick shows the row's mark as it is now, also for a row added to the bound list after binding
            // (Mono draws a check box from its cell's value, not the formatted one).
            if (dgv.Columns[e.ColumnIndex].Name == CheckName) { var on = IsChecked(e.RowIndex); if (!Equals(e.Value, on)) dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = on; return; }
            var col = ColumnOf(e.ColumnIndex);
            if (col == null) return;
            if (!string.IsNullOrEmpty(col.DisplayFormat.FormatString) && e.Value != null && !(e.Value is DBNull))
            { e.Value = col.DisplayFormat.Format(e.Value); e.FormattingApplied = true; }
            if (RowStyle == null && RowCellStyle == null || GridControl.Updating) return;
            var look = new AppearanceObject();
            RowStyle?.Invoke(this, new RowStyleEventArgs(e.RowIndex, look));
            RowCellStyle?.Invoke(this, new RowCellStyleEventArgs(e.RowIndex, col, look) { CellValue = dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value });
            var back = look.Options.UseBackColor ? look.BackColor : look.BackColor2;
            if (!back.IsEmpty) { e.CellStyle.BackColor = back; if (Appearance.SelectedRow.BackColor.A < 255 && Appearance.SelectedRow.Options.UseBackColor) e.CellStyle.SelectionBackColor = back; }
            if (look.Options.UseForeColor) e.CellStyle.ForeColor = e.CellStyle.SelectionForeColor = look.ForeColor;
            if (look.FontSet) e.CellStyle.Font = look.Font;
        }

        // Typed text is read back whatever display format (currency, percent) the cell was shown in.
        void Parse(object s, DataGridViewCellParsingEventArgs e)
        {
            if (!IsMain) return;
            var t = Nullable.GetUnderlyingType(e.DesiredType) ?? e.DesiredType;
            var text = Convert.ToString(e.Value)?.Trim();
            if (string.IsNullOrEmpty(text) || !(t == typeof(decimal) || t == typeof(double) || t == typeof(float) || t == typeof(int) || t == typeof(long) || t == typeof(short))) return;
            bool pct = text.EndsWith("%");
            if (decimal.TryParse(text.TrimEnd('%', ' '), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d))
            { e.Value = Convert.ChangeType(pct ? d / 100 : d, t); e.ParsingApplied = true; }
        }

        internal void ColumnsChanged() { if (dgv != null && !binding) Bind(); }

        internal void Bind()
        {
            if (dgv == null) return;
            CloseEditor(false);
            binding = true;
            try
            {
                var ds = GridControl.DataSource;
                if (!ReferenceEquals(ds, boundSource)) { check.Clear(); boundSource = ds; dirtyRow = -1; }
                if (Columns.Count == 0 && ds != null) PopulateFrom(ds, GridControl.DataMember);
                dgv.DataSource = null;
                dgv.Columns.Clear();
                if (CheckMode)
                    dgv.Columns.Add(new DataGridViewCheckBoxColumn { Name = CheckName, HeaderText = "", Width = 26, ReadOnly = true, Frozen = true, SortMode = DataGridViewColumnSortMode.NotSortable, AutoSizeMode = DataGridViewAutoSizeColumnMode.None });
                foreach (var c in Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                    dgv.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = c.FieldName, HeaderText = c.GetCaption(), Name = string.IsNullOrEmpty(c.Name) ? c.FieldName : c.Name, Width = c.Width, FillWeight = Math.Max(1, c.Width), Tag = c });
                dgv.MultiSelect = OptionsSelection.MultiSelect && !CheckMode;
                dgv.DataMember = GridControl.DataMember;
                dgv.DataSource = ds;
                ApplyLook();
            }
            finally { binding = false; }
            ApplyOptions();
            var sc = sortField == null ? null : dgv.Columns.Cast<DataGridViewColumn>().FirstOrDefault(d => (d.Tag as GridColumn)?.FieldName == sortField);
            if (sc != null) try { dgv.Sort(sc, sortDir); } catch (InvalidOperationException) { }
            ShowChecks();
            ApplyFilter();
            lastFocus = InvalidRowHandle;
            CheckFocus();
        }

        void PopulateFrom(object ds, string member)
        {
            var props = ListHelper.GetItemProperties(ds, member);
            int i = 0;
            foreach (PropertyDescriptor p in props)
            {
                if (typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(byte[])) continue;
                var c = new GridColumn { FieldName = p.Name, Name = "col" + p.Name, Caption = p.DisplayName };
                c.VisibleIndex = i++;
                Columns.AddSilently(c);
            }
        }

        // Rows the program's filter rejects are hidden; the row at the binding position must stay shown, so the position moves
        // first, and when no row is left the grid lets go of its rows until the next refresh.
        void ApplyFilter()
        {
            if (dgv == null || CustomRowFilter == null || dgv.DataSource == null) return;
            var rows = dgv.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).ToList();
            var show = rows.Select(r => { var a = new RowFilterEventArgs(SourceIndex(r.DataBoundItem, r.Index), true); CustomRowFilter(this, a); return !a.Handled || a.Visible; }).ToList();
            filtering = true;
            try
            {
                if (rows.Count > 0 && !show.Contains(true)) { binding = true; try { dgv.DataSource = null; } finally { binding = false; } return; }
                var cm = dgv.BindingContext?[dgv.DataSource, dgv.DataMember] as CurrencyManager;
                if (cm != null && cm.Position >= 0 && cm.Position < show.Count && !show[cm.Position]) cm.Position = show.IndexOf(true);
                for (int i = 0; i < rows.Count; i++) try { rows[i].Visible = show[i]; } catch (InvalidOperationException) { }
            }
            finally { filtering = false; GridControl.Footer.Invalidate(); }
        }

        // A changed row is validated when the focus leaves it; an invalid one takes the focus back unless the user gives up.
        void CheckRow()
        {
            int row = dirtyRow;
            if (row < 0 || row == FocusedRowHandle || ValidateRow == null || !Valid(row)) return;
            var a = new ValidateRowEventArgs(row, GetRow(row));
            ValidateRow(this, a);
            if (a.Valid) { dirtyRow = -1; return; }
            dgv.BeginInvoke((Action)(() =>
            {
                if (MessageBox.Show(a.ErrorText + "\n\nDo you want to correct the value?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Yes) { FocusedRowHandle = row; dgv.Focus(); }
                else dirtyRow = -1;
            }));
        }

        void CheckFocus()
        {
            int now = FocusedRowHandle;
            if (now == lastFocus) return;
            int prev = lastFocus; lastFocus = now;
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, now));
        }

        int SourceIndex(object item, int fallback)
        {
            if (item is DataRowView drv) return drv.Row.Table.Rows.IndexOf(drv.Row);
            var list = ListHelper.GetList(GridControl?.DataSource, GridControl?.DataMember);
            if (list != null && item != null) { int i = list.IndexOf(item); if (i >= 0) return i; }
            return fallback;
        }

        // The handles of the data rows shown (the new-item row and filtered rows left out).
        IEnumerable<int> Handles() => dgv == null ? Enumerable.Empty<int>() : dgv.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow && r.Visible).Select(r => r.Index);
        /// <summary>
        /// Handles here stay the same when the filter hides a row, and the new-item row has none.
        /// DevExpress numbers only the rows left after filtering, in their shown order, and gives
        /// the new-item row a handle of its own.
        /// </summary>
        bool Valid(int h) => dgv != null && h >= 0 && h < dgv.Rows.Count && !dgv.Rows[h].IsNewRow;
        public int RowCount => Handles().Count();
        public object GetRow(int handle) => Valid(handle) ? dgv.Rows[handle].DataBoundItem : null;
        public int GetDataSourceRowIndex(int handle) => Valid(handle) ? SourceIndex(dgv.Rows[handle].DataBoundItem, handle) : -1;
        public object GetRowCellValue(int handle, string field)
        {
            var row = GetRow(handle);
            if (row == null) return null;
            var p = TypeDescriptor.GetProperties(row).Find(field, true);
            return p?.GetValue(row);
        }
        public object GetRowCellValue(int handle, GridColumn col) => GetRowCellValue(handle, col.FieldName);
        public void SetRowCellValue(int handle, string field, object value)
        {
            var row = GetRow(handle);
            var p = row == null ? null : TypeDescriptor.GetProperties(row).Find(field, true);
            if (p == null) return;
            var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
            if (value is DBNull || (value == null && t.IsValueType)) value = p.PropertyType == typeof(object) || !t.IsValueType ? value : Activator.CreateInstance(t);
            else if (value is IConvertible && !t.IsInstanceOfType(value) && typeof(IConvertible).IsAssignableFrom(t))
                try { value = Convert.ChangeType(value, t); } catch (FormatException) { return; }
            p.SetValue(row, value);
            dirtyRow = handle;
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(handle, Columns.ColumnByFieldName(field), value));
            dgv.InvalidateRow(handle);
        }
        public void SetRowCellValue(int handle, GridColumn col, object value) => SetRowCellValue(handle, col.FieldName, value);
        public int FocusedRowHandle
        {
            get => dgv?.CurrentCell == null || dgv.CurrentCell.OwningRow.IsNewRow ? InvalidRowHandle : dgv.CurrentCell.RowIndex;
            set
            {
                if (!Valid(value) || !dgv.Rows[value].Visible) return;
                var cell = dgv.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible && c.OwningColumn.Name != CheckName);
                if (cell != null) dgv.CurrentCell = cell;
                CheckFocus();
            }
        }

        // Check-box selection keeps its marks in the selector field, or else for each row object.
        object Key(int h) { var o = GetRow(h); return o is DataRowView v ? v.Row : o; }
        bool IsChecked(int h)
        {
            if (string.IsNullOrEmpty(OptionsSelection.CheckBoxSelectorField)) return Key(h) != null && check.Contains(Key(h));
            var v = GetRowCellValue(h, OptionsSelection.CheckBoxSelectorField);
            return v != null && !(v is DBNull) && Convert.ToBoolean(v);
        }
        void SetChecked(int h, bool on, bool notify = true)
        {
            if (!Valid(h)) return;
            var field = OptionsSelection.CheckBoxSelectorField;
            var row = GetRow(h);
            var p = string.IsNullOrEmpty(field) ? null : TypeDescriptor.GetProperties(row).Find(field, true);
            if (p != null) p.SetValue(row, on);
            else if (on) check.Add(Key(h)); else check.Remove(Key(h));
            if (dgv.Columns.Contains(CheckName)) dgv.Rows[h].Cells[CheckName].Value = on;
            if (notify) SelectionChanged?.Invoke(this, EventArgs.Empty);
        }
        void ShowChecks()
        {
            if (dgv == null || !dgv.Columns.Contains(CheckName)) return;
            foreach (var h in Handles()) dgv.Rows[h].Cells[CheckName].Value = IsChecked(h);
        }
        public int SelectedRowsCount => GetSelectedRows().Length;
        public int[] GetSelectedRows()
        {
            if (dgv == null) return new int[0];
            if (CheckMode) return Handles().Where(IsChecked).ToArray();
            var sel = dgv.SelectedRows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow && r.Visible).Select(r => r.Index).OrderBy(i => i).ToArray();
            if (sel.Length == 0 && FocusedRowHandle >= 0) sel = new[] { FocusedRowHandle };
            return sel;
        }
        public void SelectRow(int handle) { if (CheckMode) SetChecked(handle, true); else if (Valid(handle)) dgv.Rows[handle].Selected = true; }
        public void ClearSelection() { if (CheckMode) { foreach (var h in Handles().ToList()) SetChecked(h, false, false); SelectionChanged?.Invoke(this, EventArgs.Empty); } else dgv?.ClearSelection(); }
        public void SelectAll() { if (CheckMode) { foreach (var h in Handles().ToList()) SetChecked(h, true, false); SelectionChanged?.Invoke(this, EventArgs.Empty); } else dgv?.SelectAll(); }
        public void DeleteSelectedRows()
        {
            CloseEditor(false);
            dirtyRow = -1;
            var list = ListHelper.GetList(GridControl?.DataSource, GridControl?.DataMember);
            foreach (var h in GetSelectedRows().OrderByDescending(i => i))
            {
                var row = GetRow(h);
                var a = new RowDeletingEventArgs(h, row);
                RowDeleting?.Invoke(this, a);
                if (a.Cancel) continue;
                var key = Key(h);
                binding = true;
                try { if (row is DataRowView drv) drv.Row.Delete(); else if (list != null && !list.IsReadOnly && !list.IsFixedSize) list.Remove(row); }
                finally { binding = false; }
                check.Remove(key);
                RowDeleted?.Invoke(this, new RowDeletedEventArgs(h, row));
            }
            RefreshData();
        }
        public void DeleteRow(int handle) { if (!Valid(handle)) return; ClearSelection(); SelectRow(handle); DeleteSelectedRows(); }
        public override void RefreshData()
        {
            if (dgv == null) return;
            CloseEditor(true);
            var cm = dgv.DataSource == null ? null : dgv.BindingContext?[dgv.DataSource, dgv.DataMember] as CurrencyManager;
            if (cm == null && GridControl.DataSource != null) { Bind(); return; }
            var sel = dgv.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).ToList();
            binding = true;
            try { cm?.Refresh(); foreach (var i in sel.Where(i => i < dgv.Rows.Count)) dgv.Rows[i].Selected = true; } catch (Exception) { } finally { binding = false; }
            dgv.Invalidate();
            ShowChecks();
            ApplyFilter();
            CheckFocus();
        }
        public void AddNewRow()
        {
            if (!(ListHelper.GetList(GridControl?.DataSource, GridControl?.DataMember) is IBindingList list) || !list.AllowNew || dgv == null) return;
            CloseEditor(true);
            var item = list.AddNew();
            (item as IEditableObject)?.EndEdit();
            (list as ICancelAddNew)?.EndNew(list.Count - 1);
            var r = dgv.Rows.Cast<DataGridViewRow>().LastOrDefault(x => x.DataBoundItem == item || (x.DataBoundItem as DataRowView)?.Row == (item as DataRowView)?.Row);
            var cell = r?.Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible && !c.ReadOnly && c.OwningColumn.Tag != null);
            dgv.Focus();
            if (cell != null) { dgv.CurrentCell = cell; dgv.BeginEdit(true); }
        }
        /// <summary>
        /// An empty body in this stub. DevExpress holds back the view's data updates from this call
        /// until EndDataUpdate.
        /// </summary>
        public void BeginDataUpdate() { }
        public void EndDataUpdate() => RefreshData();
        /// <summary>
        /// An empty body in this stub. DevExpress holds back the view's repainting from this call
        /// until EndUpdate. Here EndUpdate only refreshes the data.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() => RefreshData();
        public void BestFitColumns()
        {
            if (dgv == null || OptionsView.ColumnAutoWidth) return;
            fitPending = dgv.FindForm() == null;
            dgv.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
            foreach (DataGridViewColumn dc in dgv.Columns)
            {
                if (!(dc.Tag is GridColumn c)) continue;
                if (OptionsView.ShowFooter && c.Summary.Count > 0)
                    dc.Width = Math.Max(dc.Width, TextRenderer.MeasureText(string.Join(" ", c.Summary.Select(i => SummaryText(c, i))), GridControl.Footer.Font).Width + 8);
                c.Width = dc.Width;
            }
        }
        public void PopulateColumns() { binding = true; try { Columns.Clear(); } finally { binding = false; } Bind(); }
        public void Focus() => dgv?.Focus();
        public void CopyToClipboard()
        {
            if (dgv == null) return;
            var cols = dgv.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible && c.Tag != null).OrderBy(c => c.DisplayIndex).ToList();
            var text = string.Join("\t", cols.Select(c => c.HeaderText)) + string.Concat(GetSelectedRows().Select(h =>
                "\r\n" + string.Join("\t", cols.Select(c => Convert.ToString(dgv.Rows[h].Cells[c.Index].FormattedValue)))));
            if (text.Length > 0) Clipboard.SetText(text); // an empty grid copies nothing
        }
        public bool PostEditor() { CloseEditor(true); return dgv == null || dgv.EndEdit(); }
        public void CloseEditor() => PostEditor();
        public void ShowPrintPreview() => GridControl?.ShowPrintPreview();
        public void Print() => GridControl?.Print();

        // A column with a repository item is edited in that item's own editor, laid over the cell.
        void ShowEditor(int row, int col)
        {
            CloseEditor(true);
            var gc = ColumnOf(col);
            if (!Valid(row) || gc == null || dgv.Rows[row].Cells[col].ReadOnly) return;
            var ed = gc.ColumnEdit.CreateEditor();
            var be = (XtraEditors.BaseEdit)ed;
            be.EditValue = GetRowCellValue(row, gc.FieldName);
            ed.Bounds = dgv.GetCellDisplayRectangle(col, row, false);
            editor = ed; editRow = row; editCol = gc;
            if (!(ed is TextBox)) be.EditValueChanged += (s, e) => { if (editor == ed) Post(); };
            ed.Leave += (s, e) => { if (editor == ed) CloseEditor(true); };
            ed.KeyDown += (s, e) =>
            {
                if (e.KeyCode != Keys.Enter && e.KeyCode != Keys.Escape) return;
                CloseEditor(e.KeyCode == Keys.Enter); dgv.Focus(); e.Handled = true;
            };
            dgv.Controls.Add(ed);
            ed.Focus();
        }
        void Post()
        {
            var v = ((XtraEditors.BaseEdit)editor).EditValue;
            var old = GetRowCellValue(editRow, editCol.FieldName);
            if (Equals(old, v) || (v != null && old != null && Convert.ToString(v) == Convert.ToString(old))) return;
            SetRowCellValue(editRow, editCol.FieldName, v);
        }
        void CloseEditor(bool post)
        {
            var ed = editor;
            if (ed == null) return;
            try { if (post) Post(); }
            finally { editor = null; dgv.Controls.Remove(ed); ed.Dispose(); }
        }

        // The footer shows each column's summaries; custom ones come from CustomSummaryCalculate.
        void PaintFooter(object s, PaintEventArgs e)
        {
            if (!IsMain) return;
            if (dgv == null) return;
            var f = GridControl.Footer;
            var fore = Appearance.FooterPanel.Options.UseForeColor ? Appearance.FooterPanel.ForeColor : SystemColors.ControlText;
            foreach (DataGridViewColumn dc in dgv.Columns)
            {
                if (!(dc.Tag is GridColumn c) || c.Summary.Count == 0) continue;
                var r = dgv.GetColumnDisplayRectangle(dc.Index, false);
                if (r.Width <= 0) continue;
                var text = string.Join(" ", c.Summary.Select(i => SummaryText(c, i)));
                TextRenderer.DrawText(e.Graphics, text, f.Font, new Rectangle(r.X + 2, 0, r.Width - 4, f.Height), fore, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
        }
        string SummaryText(GridColumn c, GridSummaryItem it)
        {
            var v = Summarize(string.IsNullOrEmpty(it.FieldName) ? c.FieldName : it.FieldName, it);
            it.SummaryValue = v;
            try { return string.Format(string.IsNullOrEmpty(it.DisplayFormat) ? "{0}" : it.DisplayFormat, v); } catch (FormatException) { return Convert.ToString(v); }
        }
        object Summarize(string field, GridSummaryItem it)
        {
            var rows = Handles().ToList();
            if (it.SummaryType == SummaryItemType.Count) return rows.Count;
            if (it.SummaryType == SummaryItemType.Custom)
            {
                var a = new CustomSummaryEventArgs { Item = it, SummaryProcess = CustomSummaryProcess.Start };
                if (CustomSummaryCalculate == null) return null;
                CustomSummaryCalculate(this, a);
                a.SummaryProcess = CustomSummaryProcess.Calculate;
                foreach (var h in rows) { a.RowHandle = h; a.Row = GetRow(h); a.FieldValue = GetRowCellValue(h, field); CustomSummaryCalculate(this, a); }
                a.SummaryProcess = CustomSummaryProcess.Finalize;
                CustomSummaryCalculate(this, a);
                return a.TotalValue;
            }
            var vals = rows.Select(h => GetRowCellValue(h, field)).Where(v => v != null && !(v is DBNull)).ToList();
            switch (it.SummaryType)
            {
                case SummaryItemType.Sum: return vals.Sum(v => Convert.ToDecimal(v));
                case SummaryItemType.Average: return vals.Count == 0 ? (object)null : vals.Average(v => Convert.ToDecimal(v));
                case SummaryItemType.Min: return vals.OrderBy(v => v).FirstOrDefault();
                case SummaryItemType.Max: return vals.OrderBy(v => v).LastOrDefault();
                default: return null;
            }
        }

        // The layout file keeps each column's field, caption, place, width and visibility, and the sorted column.
        public void SaveLayoutToXml(string path, OptionsLayoutBase options)
        {
            if (dgv != null)
            {
                foreach (DataGridViewColumn dc in dgv.Columns) if (dc.Tag is GridColumn c) { c.Width = dc.Width; }
                int i = 0;
                binding = true;
                try { foreach (var dc in dgv.Columns.Cast<DataGridViewColumn>().OrderBy(d => d.DisplayIndex)) if (dc.Tag is GridColumn c) c.VisibleIndex = i++; }
                finally { binding = false; }
                sortField = (dgv.SortedColumn?.Tag as GridColumn)?.FieldName;
                sortDir = dgv.SortOrder == SortOrder.Descending ? ListSortDirection.Descending : ListSortDirection.Ascending;
            }
            var x = new XElement("GridLayout", Columns.Select(c => new XElement("Column", new XAttribute("FieldName", c.FieldName), new XAttribute("Caption", c.Caption ?? ""),
                new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width))));
            if (sortField != null) x.Add(new XElement("Sort", new XAttribute("FieldName", sortField), new XAttribute("Order", sortDir)));
            x.Save(path);
        }
        /// <summary>
        /// The options argument is ignored here too. Only a file in this stub's own GridLayout
        /// format can be read back, whereas DevExpress restores the settings its options select
        /// from its own layout format.
        /// </summary>
        public void RestoreLayoutFromXml(string path, OptionsLayoutBase options)
        {
            var x = XElement.Load(path);
            binding = true;
            try
            {
                foreach (var e in x.Elements("Column"))
                {
                    var c = Columns.ColumnByFieldName((string)e.Attribute("FieldName")) ?? Columns.AddField((string)e.Attribute("FieldName"));
                    c.Caption = (string)e.Attribute("Caption");
                    c.VisibleIndex = (int)e.Attribute("VisibleIndex");
                    c.Width = (int)e.Attribute("Width");
                }
                var sort = x.Element("Sort");
                sortField = (string)sort?.Attribute("FieldName");
                if (sort != null) sortDir = (ListSortDirection)Enum.Parse(typeof(ListSortDirection), (string)sort.Attribute("Order"));
            }
            finally { binding = false; }
            Bind();
        }
    }

    public class GridSummaryItemCollection : List<GridSummaryItem> { }
}
