// Stand-in for the Xceed component Xceed.Grid: the base of rows and cells, written from the
// project's callers. Elements keep their bounds in the grid control's client coordinates.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public abstract class GridElement
    {
        private Color m_backColor = Color.Empty, m_foreColor = Color.Empty;
        private Font m_font;
        private bool m_visible = true;
        private HorizontalAlignment? m_hAlign;
        private VerticalAlignment? m_vAlign;
        private StringTrimming? m_trimming;
        private bool? m_wordWrap;
        internal Rectangle m_bounds;

        protected GridElement() { }

        protected GridElement(GridElement template)
        {
            CopyLookFrom(template);
        }

        internal void CopyLookFrom(GridElement template)
        {
            m_backColor = template.m_backColor;
            m_foreColor = template.m_foreColor;
            m_font = template.m_font;
            m_visible = template.m_visible;
            m_hAlign = template.m_hAlign;
            m_vAlign = template.m_vAlign;
            m_trimming = template.m_trimming;
            m_wordWrap = template.m_wordWrap;
            Tag = template.Tag;
        }

        /// <summary>The element that lends its look when this one sets none.</summary>
        internal abstract GridElement ParentElement { get; }

        public abstract GridControl GridControl { get; }

        public GridControl ParentGrid { get { return GridControl; } }

        public object Tag { get; set; }

        public bool WordWrap
        {
            get { return m_wordWrap ?? (ParentElement != null ? ParentElement.WordWrap : GridControl != null && GridControl.WordWrap); }
            set { m_wordWrap = value; Changed(true); }
        }

        public virtual bool Visible
        {
            get { return m_visible; }
            set { if (m_visible != value) { m_visible = value; Changed(true); OnVisibleChanged(); } }
        }

        public Color BackColor
        {
            get { return m_backColor != Color.Empty ? m_backColor : ParentElement != null ? ParentElement.BackColor : GridControl != null ? GridControl.BackColor : SystemColors.Window; }
            set { m_backColor = value; Changed(false); }
        }

        internal bool HasOwnBackColor { get { return m_backColor != Color.Empty; } }

        /// <summary>Drops the element's own colour: it shows its parent's again.</summary>
        public void ResetBackColor() { BackColor = Color.Empty; }

        public void ResetForeColor() { ForeColor = Color.Empty; }

        public Color ForeColor
        {
            get { return m_foreColor != Color.Empty ? m_foreColor : ParentElement != null ? ParentElement.ForeColor : GridControl != null ? GridControl.ForeColor : SystemColors.WindowText; }
            set { m_foreColor = value; Changed(false); }
        }

        public Font Font
        {
            get { return m_font ?? (ParentElement != null ? ParentElement.Font : GridControl != null ? GridControl.Font : Control.DefaultFont); }
            set { m_font = value; Changed(true); }
        }

        public HorizontalAlignment HorizontalAlignment
        {
            get { return m_hAlign ?? (ParentElement != null ? ParentElement.HorizontalAlignment : HorizontalAlignment.Left); }
            set { m_hAlign = value; Changed(false); }
        }

        public VerticalAlignment VerticalAlignment
        {
            get { return m_vAlign ?? (ParentElement != null ? ParentElement.VerticalAlignment : VerticalAlignment.Center); }
            set { m_vAlign = value; Changed(false); }
        }

        public StringTrimming Trimming
        {
            get { return m_trimming ?? (ParentElement != null ? ParentElement.Trimming : GridControl != null ? GridControl.Trimming : StringTrimming.EllipsisCharacter); }
            set { m_trimming = value; Changed(false); }
        }

        /// <summary>The alignment of the content as one value.</summary>
        public ContentAlignment Alignment
        {
            get
            {
                int h = (int)HorizontalAlignment, v = (int)VerticalAlignment;
                return (ContentAlignment)(1 << (v * 4 + h));
            }
        }

        /// <summary>The bounds of the element in the grid control's client coordinates.</summary>
        public Rectangle ClientRectangle { get { return m_bounds; } }

        public Point PointToClient(Point screenPoint)
        {
            return GridControl != null ? GridControl.PointToClient(screenPoint) : screenPoint;
        }

        public Rectangle RectangleToScreen(Rectangle rectangle)
        {
            return GridControl != null ? GridControl.RectangleToScreen(rectangle) : rectangle;
        }

        protected virtual void OnVisibleChanged() { }

        internal void Changed(bool layout)
        {
            if (GridControl != null) GridControl.InvalidateLayout(layout);
        }

        public Color GetForeColorToPaint()
        {
            return ForeColor;
        }

        public StringFormat GetStringFormatToPaint()
        {
            var sf = new StringFormat();
            sf.Alignment = HorizontalAlignment == HorizontalAlignment.Left ? StringAlignment.Near : HorizontalAlignment == HorizontalAlignment.Center ? StringAlignment.Center : StringAlignment.Far;
            sf.LineAlignment = VerticalAlignment == VerticalAlignment.Top ? StringAlignment.Near : VerticalAlignment == VerticalAlignment.Center ? StringAlignment.Center : StringAlignment.Far;
            sf.Trimming = Trimming;
            if (!WordWrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
            return sf;
        }

        /// <summary>Paints the element into its bounds: background, then foreground.</summary>
        internal virtual void PaintElement(Graphics g, Rectangle bounds, bool printing)
        {
            m_bounds = bounds;
            var e = new GridPaintEventArgs(g, bounds, bounds, printing);
            PaintBackground(e);
            PaintForeground(e);
        }

        protected virtual void PaintBackground(GridPaintEventArgs e)
        {
            Color c = BackColor;
            if (c.A == 0) return;
            using (var b = new SolidBrush(c)) e.Graphics.FillRectangle(b, e.ClientRectangle);
        }

        protected virtual void PaintForeground(GridPaintEventArgs e)
        {
        }
    }

    /// <summary>A grid element that the mouse acts on: the base of the cells.</summary>
    public abstract class VisualGridElement : GridElement
    {
        protected VisualGridElement() { }

        protected VisualGridElement(VisualGridElement template) : base(template) { }

        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;

        internal void CopyMouseEvents(VisualGridElement template) { MouseEnter = template.MouseEnter; MouseLeave = template.MouseLeave; }

        internal void RaiseMouseEnter(EventArgs e) { MouseEnter?.Invoke(this, e); }

        internal void RaiseMouseLeave(EventArgs e) { MouseLeave?.Invoke(this, e); }
    }
}
