// Stand-in for the Xceed component Xceed.SmartUI: the menu bar and its items, written from the
// project's callers. A menu item with sub-items opens them in a drop-down menu.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.MenuBar
{
    public class SmartMenuBar : SmartControl
    {
        public SmartMenuBar() { Dock = DockStyle.Top; Height = 24; BackColor = SystemColors.Control; }
        public SmartMenuBar(IContainer container) : this() { container?.Add(this); }
    }

    public class MenuItem : SmartItem
    {
        public MenuItem() { }
        public MenuItem(string text) : base(text) { }
        public MenuItem(string text, Image image) : base(text, image) { }
    }

    /// <summary>A menu item whose drop-down opens beside it, as a context menu does.</summary>
    public class PopupMenuItem : MenuItem
    {
        public PopupMenuItem() { }
        public PopupMenuItem(string text) : base(text) { }
        public PopupMenuItem(string text, Image image) : base(text, image) { }
    }

    /// <summary>A menu item that shows a check mark while Checked.</summary>
    public class CheckMenuItem : MenuItem
    {
        public CheckMenuItem() { }
        public CheckMenuItem(string text) : base(text) { }

        public bool Checked { get; set; }
    }

    public class SeparatorMenuItem : MenuItem
    {
        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format) { return new Size(6, 6); }

        protected override void PaintBackground(SmartItemPaintEventArgs e) { }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            int y = e.Bounds.Y + e.Bounds.Height / 2;
            e.Graphics.DrawLine(SystemPens.ControlDark, e.Bounds.X + 2, y, e.Bounds.Right - 3, y);
        }
    }
}
