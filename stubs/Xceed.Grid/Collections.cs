// Stand-in for the Xceed component Xceed.Grid: the collections of columns, rows, cells and groups,
// written from the project's callers.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Xceed.Grid.Collections
{
    public class ColumnList : Collection<Column>
    {
        private readonly GridControl m_grid;

        internal ColumnList(GridControl grid) { m_grid = grid; }

        /// <summary>The column of that field name (exact case first), or Nothing.</summary>
        public Column this[string fieldName]
        {
            get
            {
                return this.FirstOrDefault(c => c.FieldName == fieldName)
                    ?? this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
            }
        }

        public void AddRange(Column[] columns) { foreach (Column c in columns) Add(c); }

        /// <summary>The position of the column of that field name, or -1.</summary>
        public int IndexOf(string fieldName)
        {
            Column c = this[fieldName];
            return c != null ? IndexOf(c) : -1;
        }

        internal IEnumerable<Column> InVisibleOrder()
        {
            return this.Where(c => c.Visible && (m_grid.ShowUnlinkedColumns || m_grid.IsLinked(c))).OrderBy(c => c.VisibleIndex).ThenBy(c => IndexOf(c));
        }

        protected override void InsertItem(int index, Column item)
        {
            base.InsertItem(index, item);
            item.m_grid = m_grid;
            m_grid.OnColumnAdded(item);
        }

        protected override void RemoveItem(int index)
        {
            Column c = this[index];
            base.RemoveItem(index);
            m_grid.OnColumnRemoved(c);
        }

        protected override void ClearItems()
        {
            List<Column> all = this.ToList();
            base.ClearItems();
            foreach (Column c in all) m_grid.OnColumnRemoved(c);
        }
    }

    /// <summary>The columns the grid sorts by, first one first.</summary>
    public class SortedColumnList : Collection<Column>
    {
        private readonly GridControl m_grid;

        internal SortedColumnList(GridControl grid) { m_grid = grid; }

        public void AddRange(Column[] columns) { foreach (Column c in columns) if (!Contains(c)) Add(c); }

        /// <summary>Sorts next by the column of that field name, ascending or descending.</summary>
        public void Add(string fieldName, bool ascending)
        {
            Column c = m_grid.Columns[fieldName];
            if (c == null) return;
            c.SortDirection = ascending ? SortDirection.Ascending : SortDirection.Descending;
            if (!Contains(c)) Add(c);
        }

        protected override void InsertItem(int index, Column item)
        {
            base.InsertItem(index, item);
            if (item.SortDirection == SortDirection.None) item.SortDirection = SortDirection.Ascending;
            m_grid.InvalidateLayout(true, true);
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            m_grid.InvalidateLayout(true, true);
        }
    }

    /// <summary>Rows owned by a grid (header and footer rows) or by a group template.</summary>
    public class RowList : Collection<Row>
    {
        private readonly GridControl m_grid;
        private readonly GroupBase m_group;

        internal RowList() { }

        internal RowList(GridControl grid) { m_grid = grid; }

        internal RowList(GroupBase group, bool header) { m_group = group; }

        protected override void InsertItem(int index, Row item)
        {
            base.InsertItem(index, item);
            GridControl grid = m_grid ?? m_group?.m_grid;
            if (grid != null) grid.Attach(item, m_group);
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            GridControl grid = m_grid ?? m_group?.m_grid;
            if (grid != null) grid.InvalidateLayout(true);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            GridControl grid = m_grid ?? m_group?.m_grid;
            if (grid != null) grid.InvalidateLayout(true);
        }
    }

    /// <summary>The selected rows of a grid; changes raise SelectedRowsChanged.</summary>
    public class SelectedRowList : RowList
    {
        private readonly GridControl m_grid;

        internal SelectedRowList(GridControl grid) { m_grid = grid; }

        protected override void InsertItem(int index, Row item)
        {
            if (item == null || Contains(item) || !item.CanBeSelected) return;
            base.InsertItem(index, item);
            m_grid.OnSelectionChanged();
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            m_grid.OnSelectionChanged();
        }

        protected override void ClearItems()
        {
            if (Count == 0) return;
            base.ClearItems();
            m_grid.OnSelectionChanged();
        }

        protected override void SetItem(int index, Row item)
        {
            base.SetItem(index, item);
            m_grid.OnSelectionChanged();
        }
    }

    /// <summary>The data rows of a grid, in the order they were added.</summary>
    public class DataRowList : ReadOnlyDataRowList
    {
        private readonly GridControl m_grid;

        internal DataRowList(GridControl grid) { m_grid = grid; }

        /// <summary>Adds a new unbound row made from the grid's DataRowTemplate.</summary>
        public DataRow AddNew()
        {
            DataRow row = m_grid.NewDataRow();
            Add(row);
            row.BeginEdit();
            return row;
        }

        protected override void InsertItem(int index, DataRow item)
        {
            base.InsertItem(index, item);
            m_grid.Attach(item, null);
            m_grid.InvalidateLayout(true, true);
        }

        protected override void RemoveItem(int index)
        {
            DataRow row = this[index];
            base.RemoveItem(index);
            m_grid.OnRowRemoved(row);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            m_grid.OnRowsCleared();
        }
    }

    /// <summary>Data rows to read; the grid's own DataRows derive from it and may be changed.</summary>
    public class ReadOnlyDataRowList : Collection<DataRow>
    {
        internal ReadOnlyDataRowList() { }

        internal ReadOnlyDataRowList(IList<DataRow> rows) : base(new ReadOnlyCollection<DataRow>(rows)) { }
    }

    /// <summary>The cells of a row, found by position, field name or column.</summary>
    public class CellList : IEnumerable<Cell>, System.Collections.IEnumerable
    {
        private readonly CellRow m_row;
        private readonly List<Cell> m_cells = new List<Cell>();

        internal CellList(CellRow row) { m_row = row; }

        public int Count { get { return m_cells.Count; } }

        public Cell this[int index] { get { return m_cells[index]; } }

        public Cell this[string fieldName]
        {
            get
            {
                return m_cells.FirstOrDefault(c => c.FieldName == fieldName)
                    ?? m_cells.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
            }
        }

        public Cell this[Column column] { get { return m_cells.FirstOrDefault(c => c.ParentColumn == column); } }

        public int IndexOf(Cell cell) { return m_cells.IndexOf(cell); }

        /// <summary>The position of the cell of that field name, or -1.</summary>
        public int IndexOf(string fieldName)
        {
            Cell cell = this[fieldName];
            return cell != null ? m_cells.IndexOf(cell) : -1;
        }

        internal Cell Pending(string fieldName) { return m_cells.FirstOrDefault(c => c.ParentColumn == null && c.m_fieldName == fieldName); }

        /// <summary>Adds a cell made by the designer; it joins its column when the row joins a grid.</summary>
        public void Add(Cell cell) { AddCell(cell); }

        internal void AddCell(Cell cell)
        {
            cell.m_row = m_row;
            m_cells.Add(cell);
        }

        internal void RemoveCell(Cell cell) { m_cells.Remove(cell); }

        public IEnumerator<Cell> GetEnumerator() { return m_cells.GetEnumerator(); }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return m_cells.GetEnumerator(); }
    }
}
