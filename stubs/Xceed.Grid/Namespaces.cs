// Stand-in for the Xceed component Xceed.Grid: the editors namespace, written from the project's callers.
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Grid.Editors
{
    /// <summary>A check box that, as a cell viewer, shows a Boolean value as a checked or unchecked box.</summary>
    public class GridCheckBox : CheckBox, ICellViewer
    {
        public bool PaintCellValue(GridPaintEventArgs e, Cell cell)
        {
            if (!(cell.Value is bool)) return false;
            Rectangle r = e.ClientRectangle;
            ControlPaint.DrawCheckBox(e.Graphics, new Rectangle(r.X + (r.Width - 13) / 2, r.Y + (r.Height - 13) / 2, 13, 13), (bool)cell.Value ? ButtonState.Checked | ButtonState.Flat : ButtonState.Flat);
            return true;
        }

        public int GetFittedHeight(Cell cell, AutoHeightMode mode) { return 17; }

        public int GetFittedWidth(Cell cell) { return 17; }
    }
}
