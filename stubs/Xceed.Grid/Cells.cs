// Stand-in for the Xceed component Xceed.Grid: cells, written from the project's callers.
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public abstract class Cell : VisualGridElement
    {
        internal Column m_column;
        internal CellRow m_row;
        internal string m_fieldName;
        private object m_value;
        private bool m_readOnly;
        private ICellViewer m_viewer;
        private string m_format;

        protected Cell() { }

        protected Cell(Column parentColumn) { m_column = parentColumn; }

        protected Cell(Cell template) : base(template) { CopyEvents(template); m_readOnly = template.m_readOnly; m_viewer = template.m_viewer; }

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseDown;
        public event EventHandler ValueChanged;
        public event KeyEventHandler KeyDown;

        /// <summary>Names the column of a cell made by the designer before the row joins a grid.</summary>
        public void Initialize(string fieldName) { m_fieldName = fieldName; }

        /// <summary>The field name of the cell's column.</summary>
        public string FieldName { get { return m_column != null ? m_column.FieldName : m_fieldName; } }

        /// <summary>The format of the cell's value; by default its column's.</summary>
        public string FormatSpecifier
        {
            get { return m_format ?? (m_column != null ? m_column.FormatSpecifier : null); }
            set { m_format = value; Changed(false); }
        }

        internal void CopyFrom(Cell template)
        {
            CopyLookFrom(template);
            CopyEvents(template);
            m_readOnly = template.m_readOnly;
            m_viewer = template.m_viewer;
            m_format = template.m_format;
        }

        private void CopyEvents(Cell t)
        {
            Click = t.Click; DoubleClick = t.DoubleClick; MouseMove = t.MouseMove; MouseDown = t.MouseDown;
            CopyMouseEvents(t); ValueChanged = t.ValueChanged; KeyDown = t.KeyDown;
        }

        internal override GridElement ParentElement { get { return m_row; } }

        public override GridControl GridControl { get { return m_row != null ? m_row.GridControl : null; } }

        public Column ParentColumn { get { return m_column; } }

        public CellRow ParentRow { get { return m_row; } }

        /// <summary>The field name of the cell's column.</summary>
        public string AccessibleName { get { return FieldName; } }

        /// <summary>The bounds of the cell in the grid control's client coordinates, as last shown.</summary>
        public Rectangle Bounds { get { return m_bounds; } }

        public event EventHandler VisibleChanged;

        protected override void OnVisibleChanged() { VisibleChanged?.Invoke(this, EventArgs.Empty); }

        internal void RaiseVisibleChanged() { OnVisibleChanged(); }

        public override bool Visible
        {
            get { return base.Visible && (m_column == null || m_column.Visible); }
            set { base.Visible = value; }
        }

        public bool ReadOnly
        {
            get { return m_readOnly || (m_column != null && m_column.ReadOnly) || (m_row != null && m_row.ReadOnly) || (GridControl != null && GridControl.ReadOnly); }
            set { m_readOnly = value; }
        }

        public ICellViewer CellViewer
        {
            get { return m_viewer ?? (m_column != null ? m_column.CellViewer : null); }
            set { m_viewer = value; Changed(true); }
        }

        /// <summary>The editor while the cell is edited in place, else Nothing.</summary>
        public ICellEditor CurrentEditor { get { return GridControl != null ? GridControl.EditorOf(this) : null; } }

        public bool IsBeingEdited { get { return CurrentEditor != null; } }

        public virtual object Value
        {
            get { return m_value; }
            set
            {
                if (Equals(m_value, value)) return;
                m_value = value;
                OnValueChanged();
            }
        }

        internal void SetValueSilently(object value) { m_value = value; }

        public object GetValue() { return Value; }

        protected virtual void OnValueChanged()
        {
            ValueChanged?.Invoke(this, EventArgs.Empty);
            Changed(false);
        }

        public virtual string GetTextToPaint()
        {
            object v = Value;
            if (v == null || v is DBNull) return m_column != null ? m_column.NullText : string.Empty;
            string format = FormatSpecifier;
            var f = v as IFormattable;
            if (f != null && !string.IsNullOrEmpty(format)) return f.ToString(format, CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        public virtual int GetFittedHeight(AutoHeightMode mode)
        {
            int width = m_column != null ? m_column.Width : 100;
            using (var bmp = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(bmp))
            {
                SizeF size = g.MeasureString(GetTextToPaint(), Font, Math.Max(1, width - 4));
                return (int)Math.Ceiling(size.Height) + 6;
            }
        }

        public virtual int GetFittedWidth()
        {
            using (var bmp = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(bmp))
                return (int)Math.Ceiling(g.MeasureString(GetTextToPaint(), Font).Width) + 8;
        }

        /// <summary>Paints the cell in its own coordinates: the graphics moved to its place, its bounds from 0, 0.</summary>
        internal override void PaintElement(Graphics g, Rectangle bounds, bool printing)
        {
            m_bounds = bounds;
            System.Drawing.Drawing2D.GraphicsState saved = g.Save();
            g.TranslateTransform(bounds.X, bounds.Y);
            var e = new GridPaintEventArgs(g, new Rectangle(Point.Empty, bounds.Size), new Rectangle(Point.Empty, bounds.Size), printing);
            PaintBackground(e);
            PaintForeground(e);
            g.Restore(saved);
        }

        protected override void PaintBackground(GridPaintEventArgs e)
        {
            if (!HasOwnBackColor) return;
            if (m_row != null && m_row.IsSelected && GridControl != null && GridControl.SelectionMode != SelectionMode.None) return;
            using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, e.ClientRectangle);
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            ICellEditor editor = CurrentEditor;
            if (editor != null && editor.InPlace) return;
            ICellViewer viewer = CellViewer;
            if (viewer != null && viewer.PaintCellValue(e, this)) return;
            object v = Value;
            if (v is bool)
            {
                var box = new Rectangle(e.ClientRectangle.X + (e.ClientRectangle.Width - 13) / 2, e.ClientRectangle.Y + (e.ClientRectangle.Height - 13) / 2, 13, 13);
                ControlPaint.DrawCheckBox(e.Graphics, box, (bool)v ? ButtonState.Checked | ButtonState.Flat : ButtonState.Normal | ButtonState.Flat);
                return;
            }
            var image = v as Image;
            if (image != null)
            {
                e.Graphics.DrawImage(image, e.ClientRectangle.X + 2, e.ClientRectangle.Y + (e.ClientRectangle.Height - image.Height) / 2, image.Width, image.Height);
                return;
            }
            Color fore = ForeColor;
            if (m_row != null && m_row.IsSelected && GridControl != null && GridControl.SelectionMode != SelectionMode.None && m_row is DataRow)
                fore = GridControl.Focused ? GridControl.SelectionForeColor : GridControl.InactiveSelectionForeColor;
            Rectangle r = Rectangle.Inflate(e.ClientRectangle, -2, 0);
            using (var b = new SolidBrush(fore))
            using (StringFormat sf = GetStringFormatToPaint())
                e.Graphics.DrawString(GetTextToPaint(), Font, b, r, sf);
        }

        internal void RaiseClick(EventArgs e) { Click?.Invoke(this, e); }
        internal void RaiseDoubleClick(EventArgs e) { DoubleClick?.Invoke(this, e); }
        internal void RaiseMouseMove(MouseEventArgs e) { MouseMove?.Invoke(this, e); }
        internal void RaiseMouseDown(MouseEventArgs e) { MouseDown?.Invoke(this, e); }
        internal void RaiseKeyDown(KeyEventArgs e) { KeyDown?.Invoke(this, e); }
    }

    /// <summary>A cell of a data row: its value is written back to the row's source item.</summary>
    public class DataCell : Cell
    {
        public DataCell() { }

        public DataCell(Column parentColumn) : base(parentColumn) { }

        protected DataCell(DataCell template) : base(template) { }

        protected override void OnValueChanged()
        {
            var row = ParentRow as DataRow;
            if (row != null && row.m_source != null && ParentColumn != null && GridControl != null)
                GridControl.WriteToSource(row, ParentColumn, Value);
            base.OnValueChanged();
        }
    }

    /// <summary>A column header: shows the column's title and sort order; a click sorts by the column.</summary>
    public class ColumnManagerCell : Cell
    {
        private static readonly Xceed.UI.Theme s_theme = new Xceed.UI.Theme();

        public ColumnManagerCell() { }

        public ColumnManagerCell(Column parentColumn) : base(parentColumn) { }

        protected ColumnManagerCell(ColumnManagerCell template) : base(template) { }

        public bool HotTracking { get; set; } = true;

        public ColumnManagerCellMouseState MouseState { get; internal set; }

        protected Xceed.UI.Theme Theme { get { return s_theme; } }

        public override object Value
        {
            get { return ParentColumn != null ? ParentColumn.Title : base.Value; }
            set { if (ParentColumn != null) ParentColumn.Title = Convert.ToString(value); else base.Value = value; }
        }

        protected override void PaintForeground(GridPaintEventArgs e)
        {
            base.PaintForeground(e);
            if (ParentColumn == null || ParentColumn.SortDirection == SortDirection.None) return;
            Rectangle r = e.ClientRectangle;
            int x = r.Right - 12, y = r.Y + r.Height / 2;
            Point[] tri = ParentColumn.SortDirection == SortDirection.Ascending
                ? new[] { new Point(x, y + 3), new Point(x + 8, y + 3), new Point(x + 4, y - 3) }
                : new[] { new Point(x, y - 3), new Point(x + 8, y - 3), new Point(x + 4, y + 3) };
            e.Graphics.FillPolygon(SystemBrushes.ControlDark, tri);
        }
    }
}
