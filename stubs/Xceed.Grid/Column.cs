// Stand-in for the Xceed component Xceed.Grid: columns, written from the project's callers.
using System;
using System.Linq;

namespace Xceed.Grid
{
    public class Column
    {
        private string m_title;
        private int m_width = 75;
        private bool m_visible = true;
        private int m_visibleIndex = -1;
        private SortDirection m_sortDirection = SortDirection.None;
        private ICellViewer m_viewer;
        private System.Collections.IComparer m_comparer;
        internal GridControl m_grid;

        public Column() { }

        public Column(string fieldName) { FieldName = fieldName; }

        public Column(string fieldName, Type dataType) { FieldName = fieldName; DataType = dataType; }

        /// <summary>Names the column and its type, as the designer does after creating it.</summary>
        public void Initialize(string fieldName, Type dataType)
        {
            FieldName = fieldName;
            DataType = dataType;
        }

        public string FieldName { get; private set; }

        public Type DataType { get; set; } = typeof(object);

        public GridControl ParentGrid { get { return m_grid; } }

        public GridControl GridControl { get { return m_grid; } }

        public event EventHandler WidthChanged;
        public event EventHandler VisibleIndexChanged;
        public event EventHandler SortDirectionChanged;

        /// <summary>Compares the column's values when the grid sorts or groups by it; Nothing compares them plainly.</summary>
        public System.Collections.IComparer DataComparer
        {
            get { return m_comparer; }
            set { m_comparer = value; if (m_grid != null) m_grid.InvalidateLayout(true, true); }
        }

        public HorizontalAlignment HorizontalAlignment { get; set; }

        /// <summary>Scrolls the grid sideways so that the column is shown.</summary>
        public void BringIntoView() { if (m_grid != null) m_grid.BringIntoView(this); }

        /// <summary>The width that shows the title and every value of the column.</summary>
        public int GetFittedWidth()
        {
            int w = 20;
            if (m_grid == null) return w;
            foreach (Cell c in m_grid.FixedHeaderRows.OfType<CellRow>().Select(r => r.Cells[this]).Concat(m_grid.DataRows.Select(r => r.Cells[this])))
                if (c != null) w = System.Math.Max(w, c.CellViewer != null ? c.CellViewer.GetFittedWidth(c) : c.GetFittedWidth());
            return w;
        }

        public string Title
        {
            get { return m_title ?? FieldName; }
            set { m_title = value; Changed(false); }
        }

        public int Width
        {
            get { return m_width; }
            set { m_width = Math.Max(0, value); Changed(true); WidthChanged?.Invoke(this, EventArgs.Empty); }
        }

        public bool Visible
        {
            get { return m_visible; }
            set
            {
                bool changed = m_visible != value;
                m_visible = value;
                Changed(true);
                if (changed && m_grid != null) m_grid.OnColumnVisibleChanged(this);
            }
        }

        /// <summary>The position among the columns as shown; by default the position in Columns.</summary>
        public int VisibleIndex
        {
            get { return m_visibleIndex >= 0 ? m_visibleIndex : Index; }
            set { m_visibleIndex = value; Changed(true); VisibleIndexChanged?.Invoke(this, EventArgs.Empty); }
        }

        public int Index { get { return m_grid != null ? m_grid.Columns.IndexOf(this) : -1; } }

        public bool ReadOnly { get; set; }

        public string FormatSpecifier { get; set; }

        public string NullText { get; set; } = string.Empty;

        public bool CanBeSorted { get; set; } = true;

        public ICellViewer CellViewer
        {
            get { return m_viewer; }
            set { m_viewer = value; Changed(true); }
        }

        /// <summary>Sorting by this column; the grid keeps its sorted columns in SortedColumns.</summary>
        public SortDirection SortDirection
        {
            get { return m_sortDirection; }
            set
            {
                bool changed = m_sortDirection != value;
                m_sortDirection = value;
                if (m_grid != null)
                {
                    if (value == SortDirection.None) m_grid.SortedColumns.Remove(this);
                    else if (!m_grid.SortedColumns.Contains(this)) m_grid.SortedColumns.Add(this);
                    m_grid.InvalidateLayout(true, true);
                }
                if (changed) SortDirectionChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        private void Changed(bool layout)
        {
            if (m_grid != null) m_grid.InvalidateLayout(layout);
        }
    }
}
