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

    public class ViewCollection : IEnumerable<BaseView>
    {
        readonly List<BaseView> list = new List<BaseView>();
        public void Add(BaseView v) => list.Add(v);
        public void AddRange(BaseView[] vs) => list.AddRange(vs);
        public int Count => list.Count;
        public IEnumerator<BaseView> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    // The grid control: shows its main view's rows in a DataGridView.
    public class GridControl : Panel, ISupportInitialize
    {
        internal readonly DataGridView Grid = new DataGridView
        {
            Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersWidth = 24, BackgroundColor = SystemColors.Window
        };
        object source; string member = ""; BaseView main; int update;
        public GridControl()
        {
            Controls.Add(Grid);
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
        public bool UseEmbeddedNavigator { get; set; }
        public bool IsPrintingAvailable => true;
        internal void Bind() { if (update == 0) (main as GridView)?.Bind(); }
        public void BeginUpdate() => update++;
        public void EndUpdate() { if (update > 0 && --update == 0) Bind(); }
        public void ForceInitialize() => Bind();
        public void RefreshDataSource() => main?.RefreshData();
        public void BeginInit() => update++;
        public void EndInit() { if (update > 0) update--; Bind(); }

        PrintDocument MakeDocument()
        {
            var doc = new PrintDocument { DocumentName = Name };
            int row = 0;
            doc.BeginPrint += (s, e) => row = 0;
            doc.PrintPage += (s, e) =>
            {
                var f = Grid.DefaultCellStyle.Font ?? Font;
                float y = e.MarginBounds.Top, x;
                var cols = Grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
                float w = cols.Count == 0 ? 0 : e.MarginBounds.Width / (float)cols.Count, h = f.GetHeight(e.Graphics) + 4;
                using (var bold = new Font(f, FontStyle.Bold))
                {
                    x = e.MarginBounds.Left;
                    foreach (var c in cols) { e.Graphics.DrawString(c.HeaderText, bold, Brushes.Black, new RectangleF(x, y, w, h)); x += w; }
                }
                y += h;
                for (; row < Grid.Rows.Count && y + h <= e.MarginBounds.Bottom; row++, y += h)
                {
                    if (!Grid.Rows[row].Visible) { y -= h; continue; }
                    x = e.MarginBounds.Left;
                    foreach (var c in cols) { e.Graphics.DrawString(Convert.ToString(Grid.Rows[row].Cells[c.Index].FormattedValue), f, Brushes.Black, new RectangleF(x, y, w, h)); x += w; }
                }
                e.HasMorePages = row < Grid.Rows.Count;
            };
            return doc;
        }
        public void Print() { using (var d = MakeDocument()) d.Print(); }
        public void ShowPrintPreview() { using (var d = MakeDocument()) using (var p = new PrintPreviewDialog { Document = d }) p.ShowDialog(FindForm()); }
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
        public bool FixedWidth { get; set; }
    }
    public class GridColumnSummaryItemCollection : IEnumerable<GridSummaryItem>
    {
        readonly List<GridSummaryItem> list = new List<GridSummaryItem>();
        public void Add(GridSummaryItem i) => list.Add(i);
        public void AddRange(GridSummaryItem[] items) => list.AddRange(items);
        public int Count => list.Count;
        public GridSummaryItem this[int i] => list[i];
        public IEnumerator<GridSummaryItem> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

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
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public object Tag { get; set; }
        public GridView View { get; internal set; }
        public int AbsoluteIndex => View == null ? -1 : View.Columns.IndexOf(this);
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
        public GridColumn ColumnByName(string n) => list.FirstOrDefault(c => c.Name == n);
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
        public bool HighPriority { get; set; }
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
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
    }
    public class GridOptionsBehavior
    {
        public DefaultBoolean AlignGroupSummaryInGroupRow { get; set; }
        public DefaultBoolean AllowAddRows { get; set; }
        public DefaultBoolean AllowDeleteRows { get; set; }
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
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
        public bool ColumnAutoWidth { get; set; } = true;
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public bool ShowFooter { get; set; }
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowGroupedColumns { get; set; }
        public bool ShowIndicator { get; set; } = true;
    }

    // Rows are shown in the grid control's DataGridView; a row handle is the shown row's index.
    public class GridView : BaseView
    {
        DataGridView dgv; int lastFocus = InvalidRowHandle; bool binding;
        public GridView() { Columns = new GridColumnCollection(this); }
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
        public string ActiveFilterString { get; set; } = "";
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public string PreviewFieldName { get; set; } = "";
        public GridSummaryItemCollection GroupSummary { get; } = new GridSummaryItemCollection();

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
            dgv.CurrentCellChanged += (s, e) => { if (!binding) CheckFocus(); };
            dgv.SelectionChanged += (s, e) => { if (!binding) SelectionChanged?.Invoke(this, EventArgs.Empty); };
            dgv.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
            dgv.KeyDown += (s, e) => KeyDown?.Invoke(this, e);
            dgv.CellValueChanged += (s, e) => { if (!binding && e.RowIndex >= 0 && e.ColumnIndex >= 0) CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(e.RowIndex, ColumnOf(e.ColumnIndex), dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)); };
            dgv.RowValidating += (s, e) =>
            {
                if (binding || ValidateRow == null || e.RowIndex < 0 || !dgv.IsCurrentRowDirty) return;
                var a = new ValidateRowEventArgs(e.RowIndex, GetRow(e.RowIndex));
                ValidateRow(this, a);
                if (!a.Valid) { e.Cancel = true; if (!string.IsNullOrEmpty(a.ErrorText)) MessageBox.Show(a.ErrorText); }
            };
            dgv.UserDeletingRow += (s, e) => { var a = new RowDeletingEventArgs(e.Row.Index, e.Row.DataBoundItem); RowDeleting?.Invoke(this, a); e.Cancel = a.Cancel; };
            dgv.UserDeletedRow += (s, e) => RowDeleted?.Invoke(this, new RowDeletedEventArgs(e.Row.Index, e.Row.DataBoundItem));
            dgv.CellFormatting += Format;
            foreach (var a in new[] { Appearance.Row, Appearance.HeaderPanel, Appearance.SelectedRow }) a.Changed += (s, e) => ApplyLook();
            GridControl.Bind();
        }

        GridColumn ColumnOf(int dgvIndex) => dgv.Columns[dgvIndex].Tag as GridColumn;

        void ApplyLook()
        {
            if (dgv == null) return;
            if (Appearance.Row.FontSet) dgv.DefaultCellStyle.Font = Appearance.Row.Font;
            if (Appearance.HeaderPanel.FontSet) dgv.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font;
            if (Appearance.SelectedRow.Options.UseBackColor) dgv.DefaultCellStyle.SelectionBackColor = Appearance.SelectedRow.BackColor;
        }

        void Format(object s, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var col = ColumnOf(e.ColumnIndex);
            if (col != null && !string.IsNullOrEmpty(col.DisplayFormat.FormatString) && e.Value != null && !(e.Value is DBNull))
            { e.Value = col.DisplayFormat.Format(e.Value); e.FormattingApplied = true; }
            if (RowStyle == null && RowCellStyle == null) return;
            var look = new AppearanceObject();
            RowStyle?.Invoke(this, new RowStyleEventArgs(e.RowIndex, look));
            RowCellStyle?.Invoke(this, new RowCellStyleEventArgs(e.RowIndex, col, look) { CellValue = dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value });
            if (look.Options.UseBackColor) e.CellStyle.BackColor = look.BackColor;
            if (look.Options.UseForeColor) e.CellStyle.ForeColor = look.ForeColor;
            if (look.FontSet) e.CellStyle.Font = look.Font;
        }

        internal void ColumnsChanged() { if (dgv != null && !binding) Bind(); }

        internal void Bind()
        {
            if (dgv == null) return;
            binding = true;
            try
            {
                var ds = GridControl.DataSource;
                if (Columns.Count == 0 && ds != null) PopulateFrom(ds, GridControl.DataMember);
                dgv.DataSource = null;
                dgv.Columns.Clear();
                bool editable = OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
                foreach (var c in Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                {
                    var dc = new DataGridViewTextBoxColumn { DataPropertyName = c.FieldName, HeaderText = c.GetCaption(), Name = string.IsNullOrEmpty(c.Name) ? c.FieldName : c.Name, Width = c.Width, Tag = c };
                    dc.ReadOnly = !editable || c.OptionsColumn.ReadOnly || !c.OptionsColumn.AllowEdit;
                    dgv.Columns.Add(dc);
                }
                dgv.ReadOnly = !editable;
                dgv.MultiSelect = OptionsSelection.MultiSelect;
                dgv.AllowUserToDeleteRows = OptionsBehavior.AllowDeleteRows == DefaultBoolean.True;
                dgv.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
                dgv.DataMember = GridControl.DataMember;
                dgv.DataSource = ds;
                ApplyLook();
            }
            finally { binding = false; }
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
                c.View = this; c.VisibleIndex = i++;
                Columns.AddSilently(c);
            }
        }

        void ApplyFilter()
        {
            if (dgv == null || CustomRowFilter == null) return;
            var cm = dgv.DataSource == null ? null : dgv.BindingContext?[dgv.DataSource, dgv.DataMember] as CurrencyManager;
            cm?.SuspendBinding();
            try
            {
                foreach (DataGridViewRow r in dgv.Rows)
                {
                    if (r.IsNewRow) continue;
                    var a = new RowFilterEventArgs(SourceIndex(r.DataBoundItem, r.Index), true);
                    CustomRowFilter(this, a);
                    try { r.Visible = !a.Handled || a.Visible; } catch (InvalidOperationException) { }
                }
            }
            finally { cm?.ResumeBinding(); }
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

        bool Valid(int h) => dgv != null && h >= 0 && h < RowCount;
        public int RowCount => dgv == null ? 0 : dgv.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow);
        public int DataRowCount => RowCount;
        public object GetRow(int handle) => Valid(handle) ? dgv.Rows[handle].DataBoundItem : null;
        public DataRow GetDataRow(int handle) => (GetRow(handle) as DataRowView)?.Row;
        public int GetDataSourceRowIndex(int handle) => Valid(handle) ? SourceIndex(dgv.Rows[handle].DataBoundItem, handle) : -1;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public object GetRowCellValue(int handle, string field)
        {
            var row = GetRow(handle);
            if (row == null) return null;
            var p = TypeDescriptor.GetProperties(row).Find(field, true);
            return p?.GetValue(row);
        }
        public object GetRowCellValue(int handle, GridColumn col) => GetRowCellValue(handle, col.FieldName);
        public object GetFocusedRowCellValue(string field) => GetRowCellValue(FocusedRowHandle, field);
        public void SetRowCellValue(int handle, string field, object value)
        {
            var row = GetRow(handle);
            var p = row == null ? null : TypeDescriptor.GetProperties(row).Find(field, true);
            if (p == null) return;
            p.SetValue(row, value);
            dgv.InvalidateRow(handle);
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(handle, Columns.ColumnByFieldName(field), value));
        }
        public void SetRowCellValue(int handle, GridColumn col, object value) => SetRowCellValue(handle, col.FieldName, value);
        public int FocusedRowHandle
        {
            get => dgv?.CurrentCell == null ? InvalidRowHandle : dgv.CurrentCell.RowIndex;
            set
            {
                if (!Valid(value)) return;
                var cell = dgv.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                if (cell != null && dgv.Rows[value].Visible) dgv.CurrentCell = cell;
                CheckFocus();
            }
        }
        public GridColumn FocusedColumn { get => dgv?.CurrentCell == null ? null : ColumnOf(dgv.CurrentCell.ColumnIndex); set { } }
        public int SelectedRowsCount => GetSelectedRows().Length;
        public int[] GetSelectedRows()
        {
            if (dgv == null) return new int[0];
            var sel = dgv.SelectedRows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => r.Index).OrderBy(i => i).ToArray();
            if (sel.Length == 0 && dgv.CurrentCell != null) sel = new[] { dgv.CurrentCell.RowIndex };
            return sel;
        }
        public bool IsRowSelected(int handle) => GetSelectedRows().Contains(handle);
        public void SelectRow(int handle) { if (Valid(handle)) dgv.Rows[handle].Selected = true; }
        public void UnselectRow(int handle) { if (Valid(handle)) dgv.Rows[handle].Selected = false; }
        public void ClearSelection() => dgv?.ClearSelection();
        public void SelectAll() => dgv?.SelectAll();
        public void DeleteSelectedRows()
        {
            var list = ListHelper.GetList(GridControl?.DataSource, GridControl?.DataMember);
            foreach (var h in GetSelectedRows().OrderByDescending(i => i))
            {
                var row = GetRow(h);
                var a = new RowDeletingEventArgs(h, row);
                RowDeleting?.Invoke(this, a);
                if (a.Cancel) continue;
                if (row is DataRowView drv) drv.Row.Delete(); else if (list != null && !list.IsReadOnly && !list.IsFixedSize) list.Remove(row);
                RowDeleted?.Invoke(this, new RowDeletedEventArgs(h, row));
            }
            RefreshData();
        }
        public void DeleteRow(int handle) { if (!Valid(handle)) return; ClearSelection(); SelectRow(handle); dgv.CurrentCell = null; DeleteSelectedRows(); }
        public override void RefreshData()
        {
            if (dgv == null) return;
            var cm = dgv.DataSource == null ? null : dgv.BindingContext?[dgv.DataSource, dgv.DataMember] as CurrencyManager;
            binding = true;
            try { cm?.Refresh(); } catch (Exception) { } finally { binding = false; }
            dgv.Invalidate();
            ApplyFilter();
            CheckFocus();
        }
        public void RefreshRow(int handle) { if (Valid(handle)) dgv.InvalidateRow(handle); }
        public void BeginDataUpdate() { }
        public void EndDataUpdate() => RefreshData();
        public void BeginUpdate() { }
        public void EndUpdate() => RefreshData();
        public void BestFitColumns() => dgv?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        public void PopulateColumns() { Columns.Clear(); if (GridControl?.DataSource != null) { PopulateFrom(GridControl.DataSource, GridControl.DataMember); Bind(); } }
        public void Focus() => dgv?.Focus();
        public void CopyToClipboard()
        {
            if (dgv == null) return;
            dgv.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText;
            var content = dgv.GetClipboardContent();
            if (content != null) Clipboard.SetDataObject(content);
        }
        public bool PostEditor() => dgv == null || dgv.EndEdit();
        public bool UpdateCurrentRow() => PostEditor();
        public void CloseEditor() => dgv?.EndEdit();
        public void ExpandAllGroups() { }
        public void ShowPrintPreview() => GridControl?.ShowPrintPreview();
        public void Print() => GridControl?.Print();

        // The layout file keeps each column's field, caption, place and width.
        public void SaveLayoutToXml(string path) => SaveLayoutToXml(path, OptionsLayoutBase.FullLayout);
        public void SaveLayoutToXml(string path, OptionsLayoutBase options)
        {
            if (dgv != null) foreach (DataGridViewColumn dc in dgv.Columns) if (dc.Tag is GridColumn c) c.Width = dc.Width;
            new XElement("GridLayout", Columns.Select(c => new XElement("Column", new XAttribute("FieldName", c.FieldName), new XAttribute("Caption", c.Caption ?? ""),
                new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width)))).Save(path);
        }
        public void RestoreLayoutFromXml(string path) => RestoreLayoutFromXml(path, OptionsLayoutBase.FullLayout);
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
            }
            finally { binding = false; }
            Bind();
        }
    }

    public class GridSummaryItemCollection : IEnumerable<GridSummaryItem>
    {
        readonly List<GridSummaryItem> list = new List<GridSummaryItem>();
        public void Add(GridSummaryItem i) => list.Add(i);
        public void AddRange(GridSummaryItem[] items) => list.AddRange(items);
        public int Count => list.Count;
        public IEnumerator<GridSummaryItem> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}
