// Stand-in for the Xceed component Xceed.Grid: the grid control, written from the project's callers.
// It shows the rows of its DataSource/DataMember (or the DataRows added by code) under fixed header
// rows, sorts them by SortedColumns, groups them by GroupTemplates, keeps a current row and a
// selection, edits cells in place with a TextBox (a click toggles a Boolean cell) and writes edits
// back to the source items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    /// <summary>The part of a grid that holds columns.</summary>
    public abstract class DetailGrid : Control
    {
        public abstract ColumnList Columns { get; }
    }

    public class GridControl : DetailGrid, ISupportInitialize
    {
        internal const int GroupIndent = 20;

        private readonly ColumnList m_columns;
        private readonly SortedColumnList m_sortedColumns;
        private readonly DataRowList m_dataRows;
        private readonly RowList m_fixedHeaderRows, m_fixedFooterRows, m_headerRows, m_footerRows;
        private readonly Collection<Group> m_groupTemplates;
        private readonly SelectedRowList m_selectedRows;
        private readonly List<VisualGridElementStyle> m_styles = new List<VisualGridElementStyle>();
        private readonly RowSelectorPane m_rowSelectorPane;
        private readonly VScrollBar m_vScroll = new VScrollBar();
        private readonly HScrollBar m_hScroll = new HScrollBar();
        private readonly List<Group> m_groups = new List<Group>();
        private List<DataRow> m_sortedRows = new List<DataRow>();
        private readonly List<Row> m_body = new List<Row>();
        private readonly List<int> m_bodyTop = new List<int>();
        private int m_bodyHeight;
        private readonly List<Row> m_painted = new List<Row>();
        private DataRow m_dataRowTemplate;
        private object m_dataSource;
        private string m_dataMember = string.Empty;
        private IBindingList m_boundList;
        private PropertyDescriptorCollection m_props;
        private int m_initializing;
        private bool m_needRebuild = true, m_needLayout = true, m_loading, m_writing, m_rowsPending, m_raisingGrouping;
        private Row m_currentRow, m_hoverRow, m_anchorRow;
        private Cell m_hoverCell;
        private Column m_currentColumn;
        private TextBox m_editBox;
        private Cell m_editCell;
        private BorderStyle m_borderStyle = BorderStyle.Fixed3D;

        public GridControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            m_columns = new ColumnList(this);
            m_sortedColumns = new SortedColumnList(this);
            m_dataRows = new DataRowList(this);
            m_fixedHeaderRows = new RowList(this);
            m_fixedFooterRows = new RowList(this);
            m_headerRows = new RowList(this);
            m_footerRows = new RowList(this);
            m_groupTemplates = new TemplateList(this);
            m_selectedRows = new SelectedRowList(this);
            m_rowSelectorPane = new RowSelectorPane(this);
            BackColor = SystemColors.Window;
            ForeColor = SystemColors.WindowText;
            m_vScroll.Dock = DockStyle.Right;
            m_hScroll.Dock = DockStyle.Bottom;
            m_vScroll.Visible = m_hScroll.Visible = false;
            m_vScroll.Scroll += (s, e) => { EndEdit(true); Invalidate(); };
            m_hScroll.Scroll += (s, e) => { EndEdit(true); Invalidate(); FirstVisibleColumnChanged?.Invoke(this, EventArgs.Empty); };
            Controls.Add(m_vScroll);
            Controls.Add(m_hScroll);
        }

        private sealed class TemplateList : Collection<Group>
        {
            private readonly GridControl m_grid;
            public TemplateList(GridControl grid) { m_grid = grid; }
            protected override void InsertItem(int index, Group item) { base.InsertItem(index, item); m_grid.InvalidateLayout(true, true); }
            protected override void RemoveItem(int index) { base.RemoveItem(index); m_grid.InvalidateLayout(true, true); }
            protected override void ClearItems() { base.ClearItems(); m_grid.InvalidateLayout(true, true); }
        }

        private sealed class TextEditor : ICellEditor
        {
            public bool InPlace { get { return true; } }
        }

        private static readonly ICellEditor s_textEditor = new TextEditor();

        #region Events

        public event EventHandler SelectedRowsChanged;
        public event EventHandler CurrentRowChanged;
        public event EventHandler CurrentColumnChanged;
        public event EventHandler DataSourceChanged;
        public event EventHandler FirstVisibleColumnChanged;
        public event EventHandler GroupingUpdated;
        public event AddingDataRowEventHandler AddingDataRow;
        public event GroupAddedEventHandler GroupAdded;

        #endregion

        #region Properties

        public override ColumnList Columns { get { return m_columns; } }
        public SortedColumnList SortedColumns { get { return m_sortedColumns; } }
        public DataRowList DataRows { get { return m_dataRows; } }
        public RowList FixedHeaderRows { get { return m_fixedHeaderRows; } }
        public RowList FixedFooterRows { get { return m_fixedFooterRows; } }
        public RowList HeaderRows { get { return m_headerRows; } }
        public RowList FooterRows { get { return m_footerRows; } }
        public Collection<Group> GroupTemplates { get { return m_groupTemplates; } }
        public SelectedRowList SelectedRows { get { return m_selectedRows; } }
        public List<VisualGridElementStyle> DataRowTemplateStyles { get { return m_styles; } }
        public RowSelectorPane RowSelectorPane { get { return m_rowSelectorPane; } }

        /// <summary>The groups of the first level, made from the first group template.</summary>
        public IList<Group> Groups { get { EnsureBuilt(); return m_groups.AsReadOnly(); } }

        public DataRow DataRowTemplate
        {
            get { return m_dataRowTemplate; }
            set { m_dataRowTemplate = value; if (value != null) Attach(value, null); }
        }

        public object DataSource
        {
            get { return m_dataSource; }
            set { m_dataSource = value; Reload(); }
        }

        public string DataMember
        {
            get { return m_dataMember; }
            set { m_dataMember = value ?? string.Empty; Reload(); }
        }

        public bool ReadOnly { get; set; }
        public bool HideSelection { get; set; }
        public bool WordWrap { get; set; }

        /// <summary>False hides the columns that stand for no field of the data source.</summary>
        public bool ShowUnlinkedColumns { get; set; } = true;

        /// <summary>False keeps the grid from taking the focus.</summary>
        public new bool CanSelect
        {
            get { return GetStyle(ControlStyles.Selectable) && base.CanSelect; }
            set { SetStyle(ControlStyles.Selectable, value); }
        }
        public System.Reflection.Assembly ResourceAssembly { get; set; }
        public bool AllowCellNavigation { get; set; } = true;
        public SelectionMode SelectionMode { get; set; } = SelectionMode.MultiExtended;
        public Color SelectionBackColor { get; set; } = SystemColors.Highlight;
        public Color SelectionForeColor { get; set; } = SystemColors.HighlightText;
        public Color InactiveSelectionBackColor { get; set; } = SystemColors.ControlDark;
        public Color InactiveSelectionForeColor { get; set; } = SystemColors.HighlightText;
        public Color GridLineColor { get; set; } = SystemColors.ControlLight;
        public Color GridLineBackColor { get; set; } = SystemColors.Window;
        public DashStyle GridLineStyle { get; set; } = DashStyle.Solid;
        public Color TreeLineColor { get; set; } = SystemColors.ControlDark;
        public bool ShowFocusRectangle { get; set; } = true;
        public bool ShowTreeLines { get; set; }
        public bool SynchronizeDetailGrids { get; set; }
        public StringTrimming Trimming { get; set; } = StringTrimming.EllipsisCharacter;
        public Xceed.UI.UIStyle UIStyle { get; set; }
        public string Title { get; set; }
        public GridScrollBars ScrollBars { get; set; } = GridScrollBars.Both;

        public BorderStyle BorderStyle
        {
            get { return m_borderStyle; }
            set { m_borderStyle = value; Invalidate(); }
        }

        public Row CurrentRow
        {
            get { return m_currentRow; }
            set
            {
                if (value == m_currentRow || (value != null && !value.CanBeCurrent)) return;
                EndEdit(true);
                m_currentRow = value;
                if (value != null) BringIntoView(value);
                CurrentRowChanged?.Invoke(this, EventArgs.Empty);
                Invalidate();
            }
        }

        public Column CurrentColumn
        {
            get { return m_currentColumn; }
            set
            {
                if (value == m_currentColumn) return;
                m_currentColumn = value;
                CurrentColumnChanged?.Invoke(this, EventArgs.Empty);
                Invalidate();
            }
        }

        /// <summary>The cell of the current row in the current column.</summary>
        public Cell CurrentCell
        {
            get
            {
                var row = m_currentRow as CellRow;
                if (row == null) return null;
                Column col = m_currentColumn ?? m_columns.InVisibleOrder().FirstOrDefault();
                return col != null ? row.Cells[col] : null;
            }
        }

        /// <summary>The first row shown at the top of the scrolled rows; setting it scrolls there.</summary>
        public Row FirstVisibleRow
        {
            get
            {
                EnsureLayout();
                int offset = m_vScroll.Visible ? m_vScroll.Value : 0;
                for (int i = 0; i < m_body.Count; i++)
                    if (m_bodyTop[i] + m_body[i].Height > offset) return m_body[i];
                return null;
            }
            set
            {
                EnsureLayout();
                int i = m_body.IndexOf(value);
                if (i < 0) return;
                UpdateScrollBars();
                if (m_vScroll.Visible) m_vScroll.Value = Math.Min(m_bodyTop[i], MaxVScroll);
                Invalidate();
            }
        }

        #endregion

        #region Initialization and data

        public void BeginInit() { m_initializing++; }

        public void EndInit()
        {
            if (m_initializing > 0 && --m_initializing == 0 && m_rowsPending) Reload(false);
        }

        /// <summary>Empties the grid: data source, columns, rows, row templates and group templates.</summary>
        public void Clear()
        {
            EndEdit(false);
            if (m_boundList != null) m_boundList.ListChanged -= OnListChanged;
            m_boundList = null;
            m_props = null;
            m_dataSource = null;
            m_dataMember = string.Empty;
            m_rowsPending = false;
            m_dataRows.Clear();
            m_columns.Clear();
            m_fixedHeaderRows.Clear();
            m_fixedFooterRows.Clear();
            m_headerRows.Clear();
            m_footerRows.Clear();
            m_groupTemplates.Clear();
            m_dataRowTemplate = null;
            CurrentRow = null;
        }

        internal bool IsLinked(Column column) { return m_props == null || m_props.Find(column.FieldName, true) != null; }

        private void Reload() { Reload(true); }

        /// <summary>Reads the data source anew: columns added for new fields at once, one DataRow per item
        /// (after EndInit while the grid is being initialized).</summary>
        private void Reload(bool columns)
        {
            EndEdit(false);
            if (m_boundList != null) m_boundList.ListChanged -= OnListChanged;
            m_boundList = null;
            m_props = null;
            IList list = null;
            if (m_dataSource != null)
            {
                list = ResolveList(m_dataSource, m_dataMember);
                var typed = list as ITypedList;
                m_props = typed != null ? typed.GetItemProperties(null) : list != null && list.Count > 0 ? TypeDescriptor.GetProperties(list[0]) : null;
            }
            m_loading = true;
            try
            {
                // The old source's rows go first: a column added below reads its value from each row.
                m_dataRows.Clear();
                if (columns && m_props != null)
                    foreach (PropertyDescriptor p in m_props)
                    {
                        if (typeof(IList).IsAssignableFrom(p.PropertyType)) continue;
                        Type type = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                        // A column made before the binding, with no type of its own, takes its field's.
                        if (m_columns[p.Name] != null) { if (m_columns[p.Name].DataType == typeof(object)) m_columns[p.Name].DataType = type; continue; }
                        m_columns.Add(new Column(p.Name, type));
                    }
                m_rowsPending = m_initializing > 0;
                if (m_rowsPending) return;
                if (list != null)
                    for (int i = 0; i < list.Count; i++)
                    {
                        DataRow row = NewDataRow();
                        row.m_index = i;
                        row.m_source = list[i];
                        Attach(row, null);
                        ReadFromSource(row);
                        AddingDataRow?.Invoke(this, new AddingDataRowEventArgs(row));
                        m_dataRows.Add(row);
                    }
            }
            finally { m_loading = false; }
            m_boundList = list as IBindingList;
            if (m_boundList != null) m_boundList.ListChanged += OnListChanged;
            InvalidateLayout(true, true);
            EnsureBuilt();
            DataSourceChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>The list a data source and member stand for: a table's default view, a DataSet's table, or the list itself.</summary>
        private static IList ResolveList(object source, string member)
        {
            var set = source as DataSet;
            if (set != null) return string.IsNullOrEmpty(member) ? (set.Tables.Count > 0 ? set.Tables[0].DefaultView : null) : set.Tables[member]?.DefaultView;
            var table = source as DataTable;
            if (table != null) return table.DefaultView;
            var listSource = source as IListSource;
            if (listSource != null) return listSource.GetList();
            return source as IList;
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (m_writing) return;
            if (e.ListChangedType == ListChangedType.ItemChanged && e.NewIndex >= 0)
            {
                DataRow row = m_dataRows.FirstOrDefault(r => r.m_index == e.NewIndex);
                if (row != null) { ReadFromSource(row); Invalidate(); return; }
            }
            bool schema = e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorChanged || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted;
            if (schema || e.ListChangedType == ListChangedType.ItemChanged || e.ListChangedType == ListChangedType.ItemAdded || e.ListChangedType == ListChangedType.ItemDeleted || e.ListChangedType == ListChangedType.Reset || e.ListChangedType == ListChangedType.ItemMoved)
                Reload(schema);
        }

        internal void ReadFromSource(DataRow row)
        {
            if (m_props == null || row.m_source == null) return;
            foreach (Cell cell in row.Cells)
            {
                PropertyDescriptor p = cell.ParentColumn != null ? m_props.Find(cell.ParentColumn.FieldName, true) : null;
                if (p != null) cell.SetValueSilently(p.GetValue(row.m_source));
            }
        }

        internal void WriteToSource(DataRow row, Column column, object value)
        {
            if (m_loading || m_props == null) return;
            PropertyDescriptor p = m_props.Find(column.FieldName, true);
            if (p == null || p.IsReadOnly) return;
            m_writing = true;
            try
            {
                var view = row.m_source as DataRowView;
                p.SetValue(row.m_source, value ?? (view != null ? (object)DBNull.Value : null));
                if (view != null) view.EndEdit();
            }
            finally { m_writing = false; }
        }

        internal DataRow NewDataRow()
        {
            return (m_dataRowTemplate != null ? m_dataRowTemplate.Clone() as DataRow : null) ?? new DataRow();
        }

        internal void Attach(Row row, GroupBase group)
        {
            row.AttachTo(this, group);
            var cellRow = row as CellRow;
            if (cellRow != null) cellRow.EnsureCells(m_columns);
            InvalidateLayout(true);
        }

        private IEnumerable<CellRow> AllCellRows()
        {
            var rows = new List<Row>();
            if (m_dataRowTemplate != null) rows.Add(m_dataRowTemplate);
            rows.AddRange(m_fixedHeaderRows); rows.AddRange(m_fixedFooterRows);
            rows.AddRange(m_headerRows); rows.AddRange(m_footerRows);
            rows.AddRange(m_dataRows);
            foreach (Group g in AllGroups(m_groups)) { rows.AddRange(g.HeaderRows); rows.AddRange(g.FooterRows); }
            return rows.OfType<CellRow>();
        }

        private static IEnumerable<Group> AllGroups(IEnumerable<Group> groups)
        {
            foreach (Group g in groups)
            {
                yield return g;
                foreach (Group sub in AllGroups(g.m_groups)) yield return sub;
            }
        }

        internal void OnColumnAdded(Column column)
        {
            foreach (CellRow row in AllCellRows())
            {
                row.EnsureCells(m_columns);
                var data = row as DataRow;
                PropertyDescriptor p = m_props != null ? m_props.Find(column.FieldName, true) : null;
                if (data != null && data.m_source != null && p != null) data.Cells[column].SetValueSilently(p.GetValue(data.m_source));
            }
            if (column.SortDirection != SortDirection.None && !m_sortedColumns.Contains(column)) m_sortedColumns.Add(column);
            InvalidateLayout(true, true);
        }

        internal void OnColumnRemoved(Column column)
        {
            foreach (CellRow row in AllCellRows()) row.RemoveCell(column);
            m_sortedColumns.Remove(column);
            if (m_currentColumn == column) m_currentColumn = null;
            column.m_grid = null;
            InvalidateLayout(true, true);
        }

        /// <summary>The cells of a column hidden or shown raise VisibleChanged.</summary>
        internal void OnColumnVisibleChanged(Column column)
        {
            foreach (CellRow row in AllCellRows()) row.Cells[column]?.RaiseVisibleChanged();
        }

        internal void OnRowRemoved(DataRow row)
        {
            if (m_editCell != null && m_editCell.ParentRow == row) EndEdit(false);
            m_selectedRows.Remove(row);
            if (m_currentRow == row) CurrentRow = null;
            InvalidateLayout(true, true);
        }

        internal void OnRowsCleared()
        {
            EndEdit(false);
            m_selectedRows.Clear();
            if (m_currentRow is DataRow) CurrentRow = null;
            InvalidateLayout(true, true);
        }

        internal void OnSelectionChanged()
        {
            SelectedRowsChanged?.Invoke(this, EventArgs.Empty);
            Invalidate();
        }

        internal VisualGridElementStyle StyleFor(DataRow row)
        {
            if (m_styles.Count == 0) return null;
            int i = m_sortedRows.IndexOf(row);
            return m_styles[Math.Max(0, i) % m_styles.Count];
        }

        internal ICellEditor EditorOf(Cell cell) { return m_editCell == cell ? s_textEditor : null; }

        #endregion

        #region Sorting, grouping and layout

        internal void InvalidateLayout(bool layout) { InvalidateLayout(layout, false); }

        internal void InvalidateLayout(bool layout, bool rebuild)
        {
            if (rebuild) m_needRebuild = true;
            if (layout || rebuild) m_needLayout = true;
            Invalidate();
        }

        /// <summary>Lays the rows out anew, for instance after a row's look changed with the mouse.</summary>
        public void UpdateRectangles()
        {
            InvalidateLayout(true);
        }

        /// <summary>All data rows in the order shown, through every group.</summary>
        public ReadOnlyDataRowList GetSortedDataRows(bool recursive)
        {
            EnsureBuilt();
            if (m_groups.Count == 0) return new ReadOnlyDataRowList(m_sortedRows);
            var rows = new List<DataRow>();
            foreach (Group g in m_groups) g.Collect(rows, recursive);
            return new ReadOnlyDataRowList(rows);
        }

        private int Compare(DataRow a, DataRow b)
        {
            foreach (Column c in m_sortedColumns)
            {
                if (c.SortDirection == SortDirection.None) continue;
                int r = CompareValues(a.Cells[c]?.Value, b.Cells[c]?.Value, c.DataComparer);
                if (r != 0) return c.SortDirection == SortDirection.Descending ? -r : r;
            }
            return 0;
        }

        private static int CompareValues(object x, object y, IComparer comparer)
        {
            if (comparer != null) return comparer.Compare(x, y);
            bool xn = x == null || x is DBNull, yn = y == null || y is DBNull;
            if (xn || yn) return xn == yn ? 0 : xn ? -1 : 1;
            if (x.GetType() == y.GetType() && x is IComparable) return ((IComparable)x).CompareTo(y);
            return string.Compare(Convert.ToString(x), Convert.ToString(y), StringComparison.CurrentCulture);
        }

        /// <summary>Groups the rows anew by the group templates.</summary>
        public void UpdateGrouping()
        {
            InvalidateLayout(true, true);
            EnsureBuilt();
        }

        /// <summary>Sorts and groups the rows when they changed; with group templates, GroupingUpdated
        /// follows, and what its handlers change (a column's DataComparer) is applied at once.</summary>
        private void EnsureBuilt()
        {
            if (!m_needRebuild) return;
            Build();
            if (m_groupTemplates.Count == 0 || m_raisingGrouping || GroupingUpdated == null) return;
            m_raisingGrouping = true;
            try { GroupingUpdated(this, EventArgs.Empty); }
            finally { m_raisingGrouping = false; }
            if (m_needRebuild) Build();
        }

        private void Build()
        {
            m_needRebuild = false;
            var position = new Dictionary<DataRow, int>();
            for (int i = 0; i < m_dataRows.Count; i++) position[m_dataRows[i]] = i;
            m_sortedRows = m_dataRows.ToList();
            m_sortedRows.Sort((a, b) => { int c = Compare(a, b); return c != 0 ? c : position[a].CompareTo(position[b]); });
            var old = new Dictionary<string, Group>();
            foreach (Group g in AllGroups(m_groups)) old[PathOf(g)] = g;
            m_groups.Clear();
            foreach (DataRow r in m_sortedRows) r.m_parentGroup = null;
            if (m_groupTemplates.Count > 0) BuildGroups(m_groups, null, m_sortedRows, 0, old);
            m_needLayout = true;
        }

        private static string PathOf(Group g)
        {
            return (g.m_parentGroup != null ? PathOf(g.m_parentGroup) + "\u0001" : "") + g.Level + ":" + Convert.ToString(g.Key);
        }

        private void BuildGroups(List<Group> target, Group parent, List<DataRow> rows, int level, Dictionary<string, Group> old)
        {
            Group template = m_groupTemplates[level];
            Column column = m_columns[template.GroupBy];
            var keys = new List<object>();
            var byKey = new Dictionary<object, List<DataRow>>();
            var nullKey = new object();
            foreach (DataRow r in rows)
            {
                object k = column != null ? r.Cells[column]?.Value : null;
                object key = k == null || k is DBNull ? nullKey : k;
                List<DataRow> list;
                if (!byKey.TryGetValue(key, out list)) { byKey[key] = list = new List<DataRow>(); keys.Add(key); }
                list.Add(r);
            }
            keys.Sort((a, b) => (column != null && column.SortDirection == SortDirection.Descending ? -1 : 1) * CompareValues(a == nullKey ? null : a, b == nullKey ? null : b, column?.DataComparer));
            foreach (object key in keys)
            {
                object value = key == nullKey ? null : key;
                string path = (parent != null ? PathOf(parent) + "\u0001" : "") + level + ":" + Convert.ToString(value);
                Group g;
                bool added = !old.TryGetValue(path, out g) || g.m_template != template;
                if (added)
                {
                    g = template.Clone();
                    g.Key = value;
                    g.Title = Convert.ToString(value);
                }
                g.m_grid = this;
                g.m_parentGroup = parent;
                g.m_groups.Clear();
                g.m_rows.Clear();
                foreach (Row hr in g.HeaderRows) Attach(hr, g);
                foreach (Row fr in g.FooterRows) Attach(fr, g);
                target.Add(g);
                List<DataRow> members = byKey[key];
                if (level + 1 < m_groupTemplates.Count) BuildGroups(g.m_groups, g, members, level + 1, old);
                else { g.m_rows.AddRange(members); foreach (DataRow r in members) r.m_parentGroup = g; }
                if (added) GroupAdded?.Invoke(this, new GroupAddedEventArgs(g, members[0]));
            }
        }

        private void EnsureLayout()
        {
            EnsureBuilt();
            if (!m_needLayout) return;
            m_needLayout = false;
            m_body.Clear();
            m_bodyTop.Clear();
            foreach (Row r in m_headerRows) AddBody(r);
            if (m_groups.Count > 0) foreach (Group g in m_groups) AddGroup(g);
            else foreach (DataRow r in m_sortedRows) AddBody(r);
            foreach (Row r in m_footerRows) AddBody(r);
            UpdateScrollBars();
        }

        private void AddGroup(Group g)
        {
            if (!g.Visible) return;
            foreach (Row r in g.HeaderRows) AddBody(r);
            if (!g.Collapsed)
            {
                if (g.m_groups.Count > 0) foreach (Group sub in g.m_groups) AddGroup(sub);
                else foreach (DataRow r in g.m_rows) AddBody(r);
            }
            foreach (Row r in g.FooterRows) AddBody(r);
        }

        private void AddBody(Row r)
        {
            if (!r.Visible) return;
            int top = m_body.Count == 0 ? 0 : m_bodyTop[m_body.Count - 1] + m_body[m_body.Count - 1].Height;
            m_body.Add(r);
            m_bodyTop.Add(top);
            m_bodyHeight = top + r.Height;
        }

        private int FixedHeight(RowList rows) { return rows.Where(r => r.Visible).Sum(r => r.Height); }

        private int Inset { get { return m_borderStyle == BorderStyle.None ? 0 : 1; } }

        private Rectangle BodyArea
        {
            get
            {
                int top = Inset + FixedHeight(m_fixedHeaderRows);
                int bottom = ClientSize.Height - Inset - (m_hScroll.Visible ? m_hScroll.Height : 0) - FixedHeight(m_fixedFooterRows);
                int right = ClientSize.Width - Inset - (m_vScroll.Visible ? m_vScroll.Width : 0);
                return new Rectangle(Inset, top, Math.Max(0, right - Inset), Math.Max(0, bottom - top));
            }
        }

        private int ColumnsWidth { get { return m_columns.InVisibleOrder().Sum(c => c.Width); } }

        private int ColumnsLeft
        {
            get { return Inset + m_rowSelectorPane.ActualWidth + m_groupTemplates.Count * GroupIndent - (m_hScroll.Visible ? m_hScroll.Value : 0); }
        }

        internal int ColumnLeft(Column column)
        {
            int x = ColumnsLeft;
            foreach (Column c in m_columns.InVisibleOrder())
            {
                if (c == column) return x;
                x += c.Width;
            }
            return x;
        }

        private int MaxVScroll { get { return Math.Max(0, m_bodyHeight - BodyArea.Height); } }

        private void UpdateScrollBars()
        {
            bool vAllowed = ScrollBars == GridScrollBars.Both || ScrollBars == GridScrollBars.Vertical;
            bool hAllowed = ScrollBars == GridScrollBars.Both;
            int fixedH = FixedHeight(m_fixedHeaderRows) + FixedHeight(m_fixedFooterRows) + 2 * Inset;
            int contentW = m_rowSelectorPane.ActualWidth + m_groupTemplates.Count * GroupIndent + ColumnsWidth + 2 * Inset;
            bool v = vAllowed && m_bodyHeight + fixedH > ClientSize.Height;
            bool h = hAllowed && contentW > ClientSize.Width - (v ? m_vScroll.Width : 0);
            if (!v && vAllowed && h) v = m_bodyHeight + fixedH > ClientSize.Height - m_hScroll.Height;
            m_vScroll.Visible = v;
            m_hScroll.Visible = h;
            // Laid out here as their Dock would lay them, which Mono leaves undone.
            if (v) m_vScroll.Bounds = new Rectangle(ClientSize.Width - m_vScroll.Width, 0, m_vScroll.Width, ClientSize.Height - (h ? m_hScroll.Height : 0));
            if (h) m_hScroll.Bounds = new Rectangle(0, ClientSize.Height - m_hScroll.Height, ClientSize.Width, m_hScroll.Height);
            if (v)
            {
                int page = Math.Max(1, BodyArea.Height);
                m_vScroll.LargeChange = page;
                m_vScroll.SmallChange = 20;
                m_vScroll.Maximum = Math.Max(0, m_bodyHeight - 1);
                m_vScroll.Value = Math.Min(m_vScroll.Value, MaxVScroll);
            }
            else m_vScroll.Value = 0;
            if (h)
            {
                int page = Math.Max(1, ClientSize.Width - (v ? m_vScroll.Width : 0));
                m_hScroll.LargeChange = page;
                m_hScroll.SmallChange = 20;
                m_hScroll.Maximum = Math.Max(0, contentW - 1);
                m_hScroll.Value = Math.Min(m_hScroll.Value, Math.Max(0, contentW - page));
            }
            else m_hScroll.Value = 0;
        }

        internal void BringIntoView(Column column)
        {
            EnsureLayout();
            UpdateScrollBars();
            if (!m_hScroll.Visible || !column.Visible) return;
            int x = ColumnLeft(column) + m_hScroll.Value, minX = Inset + m_rowSelectorPane.ActualWidth, maxX = BodyArea.Right;
            int scroll = m_hScroll.Value;
            if (x - scroll < minX) scroll = x - minX;
            else if (x + column.Width - scroll > maxX) scroll = x + column.Width - maxX;
            m_hScroll.Value = Math.Max(0, Math.Min(scroll, m_hScroll.Maximum - m_hScroll.LargeChange + 1));
            Invalidate();
            FirstVisibleColumnChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void BringIntoView(Row row)
        {
            EnsureLayout();
            int i = m_body.IndexOf(row);
            if (i < 0 || !m_vScroll.Visible) return;
            Rectangle body = BodyArea;
            int top = m_bodyTop[i], bottom = top + row.Height;
            if (top < m_vScroll.Value) m_vScroll.Value = top;
            else if (bottom > m_vScroll.Value + body.Height) m_vScroll.Value = Math.Min(MaxVScroll, bottom - body.Height);
        }

        #endregion

        #region Painting

        protected override void OnResize(EventArgs e)
        {
            m_needLayout = true;
            base.OnResize(e);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout();
            UpdateScrollBars();
            Graphics g = e.Graphics;
            g.Clear(BackColor);
            m_painted.Clear();
            Rectangle body = BodyArea;
            int right = body.Right;
            int y = Inset;
            foreach (Row r in m_fixedHeaderRows.Where(r => r.Visible)) { PaintRow(g, r, y, right); y += r.Height; }
            Region clip = g.Clip;
            g.SetClip(body);
            int offset = m_vScroll.Visible ? m_vScroll.Value : 0;
            for (int i = 0; i < m_body.Count; i++)
            {
                int top = body.Top + m_bodyTop[i] - offset;
                if (top + m_body[i].Height < body.Top) continue;
                if (top > body.Bottom) break;
                PaintRow(g, m_body[i], top, right);
            }
            g.Clip = clip;
            y = body.Bottom;
            foreach (Row r in m_fixedFooterRows.Where(r => r.Visible)) { PaintRow(g, r, y, right); y += r.Height; }
            if (m_borderStyle != BorderStyle.None)
                ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }

        /// <summary>The colour of the margin of a group's rows: its margin's, else the group's, else its parent group's.</summary>
        private static Color MarginColor(Group group)
        {
            for (Group g = group; g != null; g = g.ParentGroup)
            {
                if (g.Margin != null && g.Margin.BackColor != Color.Empty) return g.Margin.BackColor;
                if (g.BackColor != Color.Empty) return g.BackColor;
            }
            return Color.Empty;
        }

        private void PaintRow(Graphics g, Row row, int top, int right)
        {
            int h = row.Height;
            int left = Inset + m_rowSelectorPane.ActualWidth;
            var group = row.ParentGroup as Group;
            if (row is GroupManagerRow || (group != null && !(row is DataRow))) left += (group != null ? group.Level : 0) * GroupIndent;
            else if (row is DataRow) left += m_groupTemplates.Count * GroupIndent - (m_hScroll.Visible ? m_hScroll.Value : 0);
            else left += m_groupTemplates.Count * GroupIndent - (m_hScroll.Visible ? m_hScroll.Value : 0);
            int width = row is CellRow ? ColumnsWidth : Math.Max(0, right - left);
            if (row is CellRow && !(row is DataRow) && !(row is ColumnManagerRow)) width = Math.Max(width, right - left);
            var bounds = new Rectangle(left, top, width, h);
            int marginLeft = Inset + m_rowSelectorPane.ActualWidth;
            Color margin = MarginColor(group);
            if (margin.A != 0 && left > marginLeft)
                using (var b = new SolidBrush(margin)) g.FillRectangle(b, marginLeft, top, left - marginLeft, h);
            m_painted.Add(row);
            row.PaintElement(g, bounds, false);
            row.RowSelector.m_bounds = new Rectangle(Inset, top, m_rowSelectorPane.ActualWidth, h);
            if (m_rowSelectorPane.ActualWidth > 0)
            {
                var sel = new Rectangle(Inset, top, m_rowSelectorPane.ActualWidth, h);
                using (var b = new SolidBrush(m_rowSelectorPane.BackColor)) g.FillRectangle(b, sel);
                ControlPaint.DrawBorder(g, sel, SystemColors.ControlDark, ButtonBorderStyle.Solid);
                if (row == m_currentRow)
                {
                    int cy = top + h / 2;
                    g.FillPolygon(SystemBrushes.ControlText, new[] { new Point(sel.X + 5, cy - 4), new Point(sel.X + 5, cy + 4), new Point(sel.X + 9, cy) });
                }
            }
            if (ShowFocusRectangle && Focused && row == m_currentRow)
                ControlPaint.DrawFocusRectangle(g, Rectangle.Intersect(bounds, ClientRectangle));
        }

        #endregion

        #region Mouse, keyboard and editing

        private void HitTest(Point p, out Row row, out Cell cell)
        {
            row = null; cell = null;
            for (int i = m_painted.Count - 1; i >= 0; i--)
            {
                Row r = m_painted[i];
                if (!r.ClientRectangle.Contains(p)) continue;
                if (r.m_grid != this) continue;
                row = r;
                var cr = r as CellRow;
                if (cr != null)
                    foreach (Column c in m_columns.InVisibleOrder())
                    {
                        int x = ColumnLeft(c);
                        if (p.X >= x && p.X < x + c.Width) { cell = cr.Cells[c]; break; }
                    }
                return;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (CanSelect) Focus();
            Row row; Cell cell;
            HitTest(e.Location, out row, out cell);
            Row target = row ?? SelectorAt(e.Location);
            if (target != null && e.Button == MouseButtons.Left && target is DataRow)
            {
                if (cell != null && cell.ParentColumn != null) CurrentColumn = cell.ParentColumn;
                CurrentRow = target;
                Select(target, ModifierKeys);
            }
            cell?.RaiseMouseDown(e);
            row?.RaiseMouseDown(e);
            base.OnMouseDown(e);
        }

        private void Select(Row row, Keys modifiers)
        {
            if (SelectionMode == SelectionMode.None || !row.CanBeSelected) return;
            bool multi = SelectionMode == SelectionMode.MultiExtended || SelectionMode == SelectionMode.MultiSimple;
            if (multi && (modifiers & Keys.Control) != 0)
            {
                if (row.IsSelected) m_selectedRows.Remove(row); else m_selectedRows.Add(row);
                m_anchorRow = row;
            }
            else if (multi && (modifiers & Keys.Shift) != 0 && m_anchorRow is DataRow && row is DataRow)
            {
                ReadOnlyDataRowList order = GetSortedDataRows(true);
                int a = order.IndexOf((DataRow)m_anchorRow), b = order.IndexOf((DataRow)row);
                m_selectedRows.Clear();
                for (int i = Math.Min(a, b); i <= Math.Max(a, b); i++) if (i >= 0) m_selectedRows.Add(order[i]);
            }
            else
            {
                if (m_selectedRows.Count == 1 && m_selectedRows[0] == row) return;
                m_selectedRows.Clear();
                m_selectedRows.Add(row);
                m_anchorRow = row;
            }
        }

        private Row SelectorAt(Point p)
        {
            for (int i = m_painted.Count - 1; i >= 0; i--)
                if (m_painted[i].RowSelector.ClientRectangle.Contains(p)) return m_painted[i];
            return null;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            Row row; Cell cell;
            HitTest(e.Location, out row, out cell);
            var header = cell as ColumnManagerCell;
            if (header != null && e.Button == MouseButtons.Left && header.ParentColumn != null
                && ((ColumnManagerRow)header.ParentRow).AllowSort && header.ParentColumn.CanBeSorted)
                ToggleSort(header.ParentColumn, (ModifierKeys & Keys.Shift) != 0);
            if (cell != null && e.Button == MouseButtons.Left && cell.ParentRow is DataRow && cell.Value is bool && !cell.ReadOnly)
                cell.Value = !(bool)cell.Value;
            cell?.RaiseClick(e);
            row?.OnClick(e);
            if (e.Button == MouseButtons.Left) SelectorAt(e.Location)?.RowSelector.RaiseClick(e);
            base.OnMouseClick(e);
        }

        private void ToggleSort(Column column, bool keepOthers)
        {
            SortDirection next = column.SortDirection == SortDirection.Ascending ? SortDirection.Descending : SortDirection.Ascending;
            if (!keepOthers)
                foreach (Column c in m_sortedColumns.ToList()) if (c != column) c.SortDirection = SortDirection.None;
            column.SortDirection = next;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            Row row; Cell cell;
            HitTest(e.Location, out row, out cell);
            cell?.RaiseDoubleClick(e);
            row?.RaiseDoubleClick(e);
            base.OnMouseDoubleClick(e);
            if (cell != null && e.Button == MouseButtons.Left && cell.ParentRow is DataRow && !(cell.Value is bool)) BeginEdit(cell);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            Row row; Cell cell;
            HitTest(e.Location, out row, out cell);
            if (m_hoverCell != null && m_hoverCell != cell) m_hoverCell.RaiseMouseLeave(EventArgs.Empty);
            if (m_hoverRow != null && m_hoverRow != row) m_hoverRow.RaiseMouseLeave(EventArgs.Empty);
            if (cell != null && cell != m_hoverCell) cell.RaiseMouseEnter(EventArgs.Empty);
            m_hoverCell = cell; m_hoverRow = row;
            cell?.RaiseMouseMove(e);
            row?.RaiseMouseMove(e);
            base.OnMouseMove(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            m_hoverCell?.RaiseMouseLeave(e);
            m_hoverRow?.RaiseMouseLeave(e);
            m_hoverCell = null; m_hoverRow = null;
            base.OnMouseLeave(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (m_vScroll.Visible)
            {
                m_vScroll.Value = Math.Max(0, Math.Min(MaxVScroll, m_vScroll.Value - Math.Sign(e.Delta) * 3 * m_vScroll.SmallChange));
                Invalidate();
            }
            base.OnMouseWheel(e);
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            CurrentCell?.RaiseKeyDown(e);
            if (!e.Handled) m_currentRow?.RaiseKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right)
            {
                var cellRow = m_currentRow as CellRow;
                List<Column> columns = m_columns.InVisibleOrder().ToList();
                if (!AllowCellNavigation || cellRow == null || !cellRow.AllowCellNavigation || columns.Count == 0) return;
                int c = columns.IndexOf(m_currentColumn ?? columns[0]) + (e.KeyCode == Keys.Left ? -1 : 1);
                CurrentColumn = columns[Math.Max(0, Math.Min(columns.Count - 1, c))];
                BringIntoView(CurrentColumn);
                e.Handled = true;
                return;
            }
            List<Row> rows = m_body.Where(r => r is DataRow && r.CanBeCurrent).ToList();
            if (rows.Count == 0) return;
            int i = rows.IndexOf(m_currentRow), page = Math.Max(1, BodyArea.Height / Math.Max(1, rows[0].Height));
            int next = i;
            switch (e.KeyCode)
            {
                case Keys.Up: next = i - 1; break;
                case Keys.Down: next = i + 1; break;
                case Keys.PageUp: next = i - page; break;
                case Keys.PageDown: next = i + page; break;
                case Keys.Home: next = 0; break;
                case Keys.End: next = rows.Count - 1; break;
                case Keys.F2: if (CurrentCell != null) BeginEdit(CurrentCell); return;
                default: return;
            }
            next = Math.Max(0, Math.Min(rows.Count - 1, next));
            CurrentRow = rows[next];
            Select(rows[next], e.Modifiers);
            e.Handled = true;
        }

        private void BeginEdit(Cell cell)
        {
            if (cell.ReadOnly || !AllowEdit(cell)) return;
            EndEdit(true);
            m_editCell = cell;
            Rectangle r = new Rectangle(ColumnLeft(cell.ParentColumn), cell.ParentRow.ClientRectangle.Y, cell.ParentColumn.Width, cell.ParentRow.ClientRectangle.Height);
            object v = cell.Value;
            m_editBox = new TextBox { Bounds = r, Font = cell.Font, BorderStyle = BorderStyle.None, Text = v == null || v is DBNull ? "" : Convert.ToString(v) };
            m_editBox.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { EndEdit(true); Focus(); e.Handled = true; }
                else if (e.KeyCode == Keys.Escape) { EndEdit(false); Focus(); e.Handled = true; }
            };
            m_editBox.LostFocus += (s, e) => EndEdit(true);
            Controls.Add(m_editBox);
            m_editBox.Focus();
            m_editBox.SelectAll();
            Invalidate();
        }

        private static bool AllowEdit(Cell cell) { return cell.ParentColumn != null && cell.ParentRow is DataRow; }

        private void EndEdit(bool commit)
        {
            if (m_editBox == null) return;
            TextBox box = m_editBox;
            Cell cell = m_editCell;
            m_editBox = null;
            m_editCell = null;
            if (commit)
            {
                try
                {
                    Type t = cell.ParentColumn.DataType ?? typeof(string);
                    object value;
                    if (box.Text.Length == 0 && t != typeof(string)) value = null;
                    else if (t == typeof(object) || t == typeof(string)) value = box.Text;
                    else value = TypeDescriptor.GetConverter(t).ConvertFromString(null, System.Globalization.CultureInfo.CurrentCulture, box.Text);
                    cell.Value = value;
                }
                catch (Exception ex) when (ex is FormatException || ex is NotSupportedException || ex.InnerException is FormatException)
                {
                    // A value the column's type does not take leaves the cell as it was.
                }
            }
            Controls.Remove(box);
            box.Dispose();
            Invalidate();
        }

        #endregion
    }
}
