// Stand-in for the Xceed component Xceed.Grid: rows, written from the project's callers.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    public abstract class Row : GridElement, ISupportInitialize
    {
        private int m_height = -1;
        private bool m_canBeCurrent = true, m_canBeSelected = true;
        internal GridControl m_grid;
        internal GroupBase m_parentGroup;
        internal Row m_template;
        private readonly RowSelector m_rowSelector;

        protected Row() { m_rowSelector = new RowSelector(this); }

        protected Row(Row template) : base(template)
        {
            m_rowSelector = new RowSelector(this);
            m_rowSelector.CopyFrom(template.m_rowSelector);
            m_template = template;
            m_height = template.m_height;
            m_canBeCurrent = template.m_canBeCurrent;
            m_canBeSelected = template.m_canBeSelected;
            AutoHeightMode = template.AutoHeightMode;
            ShowTreeLine = template.ShowTreeLine;
            Click = template.Click;
            DoubleClick = template.DoubleClick;
            MouseMove = template.MouseMove;
            MouseLeave = template.MouseLeave;
            MouseDown = template.MouseDown;
            KeyDown = template.KeyDown;
        }

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event MouseEventHandler MouseMove;
        public event EventHandler MouseLeave;
        public event MouseEventHandler MouseDown;
        public event KeyEventHandler KeyDown;

        internal override GridElement ParentElement { get { return null; } }

        public override GridControl GridControl { get { return m_grid; } }

        public GroupBase ParentGroup { get { return m_parentGroup; } }

        /// <summary>The row's selector in the row selector pane.</summary>
        public RowSelector RowSelector { get { return m_rowSelector; } }

        public AutoHeightMode AutoHeightMode { get; set; }

        public bool ShowTreeLine { get; set; }

        public bool CanBeCurrent { get { return m_canBeCurrent; } set { m_canBeCurrent = value; } }

        public bool CanBeSelected { get { return m_canBeSelected; } set { m_canBeSelected = value; } }

        public int Height
        {
            get { return m_height >= 0 ? m_height : GetFittedHeight(); }
            set { m_height = value; Changed(true); }
        }

        public bool IsSelected
        {
            get { return m_grid != null && m_grid.SelectedRows.Contains(this); }
            set
            {
                if (m_grid == null || value == IsSelected) return;
                if (value) m_grid.SelectedRows.Add(this); else m_grid.SelectedRows.Remove(this);
            }
        }

        public bool IsCurrent { get { return m_grid != null && m_grid.CurrentRow == this; } }

        /// <summary>Paints the row anew; a data row first reads its item's values again.</summary>
        public void Invalidate()
        {
            if (m_grid == null) return;
            var data = this as DataRow;
            if (data != null) m_grid.ReadFromSource(data);
            m_grid.Invalidate();
        }

        /// <summary>Scrolls the grid so that the row is shown.</summary>
        public void BringIntoView() { if (m_grid != null) m_grid.BringIntoView(this); }

        /// <summary>The height the row needs to show its content.</summary>
        public virtual int GetFittedHeight()
        {
            return Font.Height + 6;
        }

        /// <summary>Makes a new row of this row's own class; the copy takes this row as template.</summary>
        protected abstract Row CreateInstance();

        internal Row Clone() { return CreateInstance(); }

        internal virtual void AttachTo(GridControl grid, GroupBase group)
        {
            m_grid = grid;
            m_parentGroup = group;
        }

        protected internal virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }
        internal void RaiseDoubleClick(EventArgs e) { DoubleClick?.Invoke(this, e); }
        internal void RaiseMouseMove(MouseEventArgs e) { MouseMove?.Invoke(this, e); }
        internal void RaiseMouseLeave(EventArgs e) { MouseLeave?.Invoke(this, e); }
        internal void RaiseMouseDown(MouseEventArgs e) { MouseDown?.Invoke(this, e); }
        internal void RaiseKeyDown(KeyEventArgs e) { KeyDown?.Invoke(this, e); }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A row made of one cell per column.</summary>
    public abstract class CellRow : Row
    {
        private readonly CellList m_cells;

        protected CellRow() { m_cells = new CellList(this); }

        protected CellRow(CellRow template) : base(template) { m_cells = new CellList(this); AllowCellNavigation = template.AllowCellNavigation; }

        public CellList Cells { get { return m_cells; } }

        /// <summary>False keeps the left and right keys from moving the current column in this row.</summary>
        public bool AllowCellNavigation { get; set; } = true;

        public bool ReadOnly { get; set; }

        protected abstract Cell CreateCell(Column parentColumn);

        /// <summary>Gives the row a cell for every column of the grid it lacks, in column order.</summary>
        internal void EnsureCells(ColumnList columns)
        {
            foreach (Column column in columns)
            {
                if (m_cells[column] != null) continue;
                Cell pending = m_cells.Pending(column.FieldName);
                if (pending != null) { pending.m_column = column; continue; }
                Cell cell = CreateCell(column);
                cell.m_column = column;
                var templateRow = m_template as CellRow;
                Cell templateCell = templateRow != null ? templateRow.Cells[column] : null;
                if (templateCell != null) cell.CopyFrom(templateCell);
                m_cells.AddCell(cell);
            }
        }

        internal void RemoveCell(Column column)
        {
            Cell cell = m_cells[column];
            if (cell != null) m_cells.RemoveCell(cell);
        }

        public override int GetFittedHeight()
        {
            int h = base.GetFittedHeight();
            if (AutoHeightMode == AutoHeightMode.AllContent || AutoHeightMode == AutoHeightMode.UseVisibleCells)
            {
                foreach (Cell cell in m_cells)
                    if (cell.ParentColumn != null && (cell.ParentColumn.Visible || AutoHeightMode == AutoHeightMode.AllContent))
                        h = Math.Max(h, cell.CellViewer != null ? cell.CellViewer.GetFittedHeight(cell, AutoHeightMode) : cell.GetFittedHeight(AutoHeightMode));
            }
            return h;
        }

        internal override void PaintElement(Graphics g, Rectangle bounds, bool printing)
        {
            m_bounds = bounds;
            var e = new GridPaintEventArgs(g, bounds, bounds, printing);
            PaintBackground(e);
            if (m_grid != null)
                foreach (Column column in m_grid.Columns.InVisibleOrder())
                {
                    Cell cell = m_cells[column];
                    if (cell == null) continue;
                    Rectangle r = new Rectangle(m_grid.ColumnLeft(column), bounds.Y, column.Width, bounds.Height);
                    if (r.Right < 0 || r.Left > m_grid.ClientSize.Width) continue;
                    Region clip = g.Clip;
                    g.SetClip(Rectangle.Intersect(r, bounds));
                    cell.PaintElement(g, r, printing);
                    g.Clip = clip;
                    if (m_grid.GridLineColor.A != 0)
                        using (var pen = new Pen(m_grid.GridLineColor) { DashStyle = m_grid.GridLineStyle })
                        {
                            g.DrawLine(pen, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1);
                            g.DrawLine(pen, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
                        }
                }
            PaintForeground(e);
        }
    }

    /// <summary>A row of values set by code, such as a footer of totals.</summary>
    public class ValueRow : CellRow
    {
        public ValueRow() { }
        protected ValueRow(ValueRow template) : base(template) { }

        protected override Row CreateInstance() { return new ValueRow(this); }

        protected override Cell CreateCell(Column parentColumn) { return new ValueCell(parentColumn); }

        private sealed class ValueCell : Cell
        {
            public ValueCell(Column parentColumn) : base(parentColumn) { }
        }
    }

    /// <summary>A row of data: bound to an item of the grid's data source, or added by code.</summary>
    public class DataRow : ValueRow
    {
        internal int m_index = -1;
        internal object m_source;

        public DataRow() { }

        protected DataRow(DataRow template) : base(template) { FitHeightToEditors = template.FitHeightToEditors; }

        /// <summary>Kept for the designer: the stand-in's rows never size to editors.</summary>
        public bool FitHeightToEditors { get; set; } = true;

        protected override Row CreateInstance() { return new DataRow(this); }

        protected override Cell CreateCell(Column parentColumn) { return new DataCell(parentColumn); }

        /// <summary>The position of the row's item in the data source, or of the row in DataRows when unbound.</summary>
        public int Index { get { return m_index >= 0 ? m_index : m_grid != null ? m_grid.DataRows.IndexOf(this) : -1; } }

        /// <summary>The item of the data source the row shows (a DataRowView for tables).</summary>
        public object SourceObject { get { return m_source; } }

        public bool IsBeingEdited { get; private set; }

        public void BeginEdit() { IsBeingEdited = true; }

        /// <summary>Ends editing: the row takes its place in the sort and the groups.</summary>
        public void EndEdit()
        {
            IsBeingEdited = false;
            if (m_grid != null) m_grid.InvalidateLayout(true);
        }

        public void CancelEdit() { IsBeingEdited = false; }

        /// <summary>Takes the row out of its grid.</summary>
        public void Remove() { if (m_grid != null) m_grid.DataRows.Remove(this); }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            Color back = BackColor;
            if (m_grid != null)
            {
                VisualGridElementStyle style = m_grid.StyleFor(this);
                if (style != null && style.BackColor != Color.Empty && !HasOwnBackColor) back = style.BackColor;
                if (IsSelected && m_grid.SelectionMode != SelectionMode.None && (m_grid.Focused || !m_grid.HideSelection))
                    back = m_grid.Focused ? m_grid.SelectionBackColor : m_grid.InactiveSelectionBackColor;
            }
            if (back.A == 0) return;
            using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, e.ClientRectangle);
        }
    }

    /// <summary>The row of column headers: a click on a header sorts by that column.</summary>
    public class ColumnManagerRow : CellRow
    {
        public ColumnManagerRow() { }

        protected ColumnManagerRow(ColumnManagerRow template) : base(template) { AllowSort = template.AllowSort; }

        public bool AllowSort { get; set; } = true;

        public bool AllowColumnReorder { get; set; } = true;

        protected override Row CreateInstance() { return new ColumnManagerRow(this); }

        protected override Cell CreateCell(Column parentColumn) { return new ColumnManagerCell(parentColumn); }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            Color c = HasOwnBackColor ? BackColor : SystemColors.Control;
            using (var b = new SolidBrush(c)) e.Graphics.FillRectangle(b, e.ClientRectangle);
        }
    }

    /// <summary>The header of a group: its title and a glyph; a click folds or unfolds the group.</summary>
    public class GroupManagerRow : Row
    {
        public GroupManagerRow() { }

        protected GroupManagerRow(GroupManagerRow template) : base(template) { TitleFormat = template.TitleFormat; }

        protected override Row CreateInstance() { return new GroupManagerRow(this); }

        /// <summary>How the title is made: %GroupTitle% stands for the group's value, %ColumnTitle% for the title of the column grouped by.</summary>
        public string TitleFormat { get; set; } = "%GroupTitle%";

        /// <summary>The title of the row's group, after TitleFormat.</summary>
        public string Title
        {
            get
            {
                var g = ParentGroup as Group;
                if (g == null) return string.Empty;
                Column c = GridControl != null ? GridControl.Columns[g.GroupBy] : null;
                string column = g.GroupByRowTitle ?? (c != null ? c.Title : g.GroupBy);
                return (TitleFormat ?? string.Empty).Replace("%GroupTitle%", g.Title).Replace("%ColumnTitle%", column);
            }
        }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            using (var b = new SolidBrush(HasOwnBackColor ? BackColor : SystemColors.ControlLight))
                e.Graphics.FillRectangle(b, e.ClientRectangle);
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            var group = ParentGroup as Group;
            if (group == null) return;
            Rectangle r = e.ClientRectangle;
            int indent = 4 + (group.Level) * GridControl.GroupIndent;
            var glyph = new Rectangle(r.X + indent, r.Y + (r.Height - 9) / 2, 9, 9);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, glyph);
            e.Graphics.DrawLine(SystemPens.ControlText, glyph.X + 2, glyph.Y + 4, glyph.X + 7, glyph.Y + 4);
            if (group.Collapsed) e.Graphics.DrawLine(SystemPens.ControlText, glyph.X + 4, glyph.Y + 2, glyph.X + 4, glyph.Y + 7);
            var textRect = new Rectangle(glyph.Right + 6, r.Y, Math.Max(0, r.Right - glyph.Right - 6), r.Height);
            using (var b = new SolidBrush(ForeColor))
            using (StringFormat sf = GetStringFormatToPaint())
                e.Graphics.DrawString(Title + " (" + group.GetSortedDataRows(true).Count + ")", new Font(Font, FontStyle.Bold), b, textRect, sf);
        }

        protected internal override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            var group = ParentGroup as Group;
            if (group != null) group.Collapsed = !group.Collapsed;
        }
    }

    /// <summary>The row that names the columns the grid is grouped by.</summary>
    public class GroupByRow : Row
    {
        public GroupByRow() { }

        protected GroupByRow(GroupByRow template) : base(template)
        {
            AllowGroupingModification = template.AllowGroupingModification;
            AllowSort = template.AllowSort;
            VisibleWhenCollapsed = template.VisibleWhenCollapsed;
        }

        /// <summary>Kept for the designer: the stand-in's group-by row takes no columns dragged onto it.</summary>
        public bool AllowGroupingModification { get; set; } = true;

        public bool AllowSort { get; set; } = true;

        public bool VisibleWhenCollapsed { get; set; } = true;

        protected override Row CreateInstance() { return new GroupByRow(this); }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            if (GridControl == null) return;
            var names = new System.Collections.Generic.List<string>();
            foreach (Group g in GridControl.GroupTemplates)
            {
                Column c = GridControl.Columns[g.GroupBy];
                names.Add(g.GroupByRowTitle ?? (c != null ? c.Title : g.GroupBy));
            }
            using (var b = new SolidBrush(SystemColors.GrayText))
            using (StringFormat sf = GetStringFormatToPaint())
                e.Graphics.DrawString(string.Join(" > ", names), Font, b, e.ClientRectangle, sf);
        }
    }
}
