// Stand-in for the Xceed component Xceed.Grid (enums, event arguments, small helpers),
// written from the project's callers: only the members they use.
using System;
using System.Drawing;

namespace Xceed.Grid
{
    /// <summary>The key is kept as given; nothing is checked.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public enum SortDirection { None, Ascending, Descending }

    public enum AutoHeightMode { None, Minimum, AllContent, UseVisibleCells }

    public enum HorizontalAlignment { Left, Center, Right }

    public enum VerticalAlignment { Top, Center, Bottom }

    public enum GridScrollBars { Both = 0, Vertical = 2 }

    public enum ColumnManagerCellMouseState { None, Down, Up }

    /// <summary>Paints a cell's value; returns False to let the cell paint its text itself.</summary>
    public interface ICellViewer
    {
        bool PaintCellValue(GridPaintEventArgs e, Cell cell);
        int GetFittedHeight(Cell cell, AutoHeightMode mode);
        int GetFittedWidth(Cell cell);
    }

    /// <summary>The in-place editor of a cell while it is edited.</summary>
    public interface ICellEditor
    {
        bool InPlace { get; }
    }

    public class GridPaintEventArgs : EventArgs
    {
        public GridPaintEventArgs(Graphics graphics, Rectangle clientRectangle, Rectangle displayRectangle, bool printing)
        {
            Graphics = graphics;
            ClientRectangle = clientRectangle;
            DisplayRectangle = displayRectangle;
            Printing = printing;
        }

        public Graphics Graphics { get; }
        public Rectangle ClientRectangle { get; }
        public Rectangle DisplayRectangle { get; }
        public bool Printing { get; }
    }

    public class AddingDataRowEventArgs : EventArgs
    {
        public AddingDataRowEventArgs(DataRow dataRow) { DataRow = dataRow; }
        public DataRow DataRow { get; }
    }

    public delegate void AddingDataRowEventHandler(object sender, AddingDataRowEventArgs e);

    public class GroupAddedEventArgs : EventArgs
    {
        public GroupAddedEventArgs(Group group, DataRow dataRow) { Group = group; DataRow = dataRow; }
        public Group Group { get; }
        /// <summary>The data row whose value opened the group.</summary>
        public DataRow DataRow { get; }
    }

    public delegate void GroupAddedEventHandler(object sender, GroupAddedEventArgs e);

    /// <summary>Alternating look of data rows: row i takes style i mod count.</summary>
    public class VisualGridElementStyle
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
    }

    /// <summary>The pane of row selectors at the left of the rows.</summary>
    public class RowSelectorPane
    {
        private readonly GridControl m_grid;
        private bool m_visible = true;
        private int m_width = 17;

        internal RowSelectorPane(GridControl grid) { m_grid = grid; }

        public bool Visible { get { return m_visible; } set { m_visible = value; m_grid.InvalidateLayout(false); } }
        public int Width { get { return m_width; } set { m_width = value; m_grid.InvalidateLayout(false); } }
        public Color BackColor { get; set; } = SystemColors.Control;
        internal int ActualWidth { get { return m_visible ? m_width : 0; } }
    }

    /// <summary>The selector of a row in the row selector pane; a click on it raises Click.</summary>
    public class RowSelector : GridElement
    {
        private readonly Row m_row;

        internal RowSelector(Row row) { m_row = row; }

        public event EventHandler Click;

        public Row Row { get { return m_row; } }

        public bool AllowDrop { get; set; } = true;

        internal override GridElement ParentElement { get { return m_row; } }

        public override GridControl GridControl { get { return m_row.GridControl; } }

        internal void CopyFrom(RowSelector template)
        {
            CopyLookFrom(template);
            Click = template.Click;
            AllowDrop = template.AllowDrop;
        }

        internal void RaiseClick(EventArgs e) { Click?.Invoke(this, e); }
    }
}
