// Stand-in for the Xceed component Xceed.SmartUI: the status bar, the explorer task pane and the
// checked list box, written from the project's callers.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.StatusBar
{
    public class SmartStatusBar : SmartControl
    {
        public SmartStatusBar() { Dock = DockStyle.Bottom; Height = 22; BackColor = SystemColors.Control; }
        public SmartStatusBar(IContainer container) : this() { container?.Add(this); }
    }

    /// <summary>A status bar panel that takes the room the other panels leave.</summary>
    public class SpringPanel : SmartItem
    {
        public SpringPanel() { }
        public SpringPanel(string text) : base(text) { }

        internal override bool Springs { get { return true; } }
    }
}

namespace Xceed.SmartUI.Controls.ExplorerTaskPane
{
    /// <summary>A column of groups; an expanded group shows its tasks below its header.</summary>
    public class SmartExplorerTaskPane : SmartControl
    {
        public SmartExplorerTaskPane() { BackColor = SystemColors.ControlLight; }
        public SmartExplorerTaskPane(IContainer container) : this() { container?.Add(this); }

        internal override bool Vertical { get { return true; } }

        public int MarginWidth { get { return Items.Margins.Left; } set { Items.Margins = new Margins(value, Items.Margins.Top, value, Items.Margins.Bottom); InvalidateLayout(); } }

        public int GroupSpacing { get; set; } = 8;

        internal override int GroupGap { get { return GroupSpacing; } }
    }

    /// <summary>A group of the pane: a click on the header folds or unfolds its tasks.</summary>
    public class Group : SmartItem
    {
        public Group() { }
        public Group(string text) : base(text) { }

        internal override bool ShowsItemsInline { get { return true; } }

        protected override void OnClick(SmartItemClickEventArgs e)
        {
            Expanded = !Expanded;
            base.OnClick(e);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            using (var b = new SolidBrush(SystemColors.ActiveCaption)) e.Graphics.FillRectangle(b, e.Bounds);
            base.PaintBackground(e);
        }

        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format)
        {
            Size s = base.CalculateSize(graphics, new Font(font, FontStyle.Bold), format);
            return new Size(s.Width, s.Height + 6);
        }
    }

    public class Task : SmartItem
    {
        public Task() { }
        public Task(string text) : base(text) { }
        public Task(string text, Image image) : base(text, image) { }
    }
}

namespace Xceed.SmartUI.Controls.CheckedListBox
{
    /// <summary>A column of check box items; a click toggles an item.</summary>
    public class SmartCheckedListBox : SmartControl
    {
        public SmartCheckedListBox() { BackColor = SystemColors.Window; }
        public SmartCheckedListBox(IContainer container) : this() { container?.Add(this); }

        internal override bool Vertical { get { return true; } }

        public event EventHandler SelectedItemChanged;

        /// <summary>The item last clicked or selected; null for none.</summary>
        public SmartItem SelectedItem
        {
            get { return m_selected; }
            set { if (m_selected == value) return; m_selected = value; SelectedItemChanged?.Invoke(this, EventArgs.Empty); Invalidate(); }
        }

        internal override void SelectItem(SmartItem item) { SelectedItem = item; }
    }

    /// <summary>A check box item of the list; a click also makes it the list's selected item.</summary>
    public class CheckedListBoxItem : CheckBoxItem
    {
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(string text) : base(text) { }

        protected override void OnClick(SmartItemClickEventArgs e)
        {
            Select();
            base.OnClick(e);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            if (Selected) e.Graphics.FillRectangle(SystemBrushes.ControlLight, e.Bounds);
            base.PaintBackground(e);
        }
    }

    public class CheckBoxItem : SmartItem
    {
        private bool m_checked;

        public CheckBoxItem() { }
        public CheckBoxItem(string text) : base(text) { }

        public event EventHandler CheckedChanged;

        public bool Checked
        {
            get { return m_checked; }
            set { if (m_checked == value) return; m_checked = value; CheckedChanged?.Invoke(this, EventArgs.Empty); Invalidate(); }
        }

        protected override void OnClick(SmartItemClickEventArgs e)
        {
            Checked = !Checked;
            base.OnClick(e);
        }

        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format)
        {
            Size s = base.CalculateSize(graphics, font, format);
            return new Size(s.Width + 18, s.Height);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            var box = new Rectangle(e.Bounds.X + 3, e.Bounds.Y + (e.Bounds.Height - 13) / 2, 13, 13);
            ControlPaint.DrawCheckBox(e.Graphics, box, m_checked ? ButtonState.Checked | ButtonState.Flat : ButtonState.Flat);
            base.PaintForeground(new SmartItemPaintEventArgs(this, e.Graphics, new Rectangle(e.Bounds.X + 18, e.Bounds.Y, Math.Max(0, e.Bounds.Width - 18), e.Bounds.Height), e.SmartPaint));
        }
    }
}
