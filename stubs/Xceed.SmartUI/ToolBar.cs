// Stand-in for the Xceed component Xceed.SmartUI: the toolbar and its tools, written from the
// project's callers. Text and combo tools host a real TextBox/ComboBox in their bounds.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.SmartUI.Controls.ToolBar
{
    public class SmartToolBar : SmartControl
    {
        public SmartToolBar() { Dock = DockStyle.Top; Height = 27; BackColor = SystemColors.Control; }
        public SmartToolBar(IContainer container) : this() { container?.Add(this); }
    }

    public class Tool : SmartItem
    {
        public Tool() { }
        public Tool(string text) : base(text) { }
        public Tool(string text, Image image) : base(text, image) { }
    }

    /// <summary>A tool that stays pressed while Checked; a click toggles it.</summary>
    public class CheckTool : Tool
    {
        private bool m_checked;

        public CheckTool() { }
        public CheckTool(string text) : base(text) { }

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

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            if (m_checked)
            {
                e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, e.Bounds);
                e.Graphics.DrawRectangle(SystemPens.Highlight, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1);
            }
            base.PaintBackground(e);
        }
    }

    public class LabelTool : Tool
    {
        private int m_width;

        public LabelTool() { }
        public LabelTool(string text) : base(text) { }

        /// <summary>A fixed width for the label; 0 sizes it to its text.</summary>
        public int Width { get { return m_width; } set { m_width = value; Changed(); } }

        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format)
        {
            Size s = base.CalculateSize(graphics, font, format);
            return m_width > 0 ? new Size(m_width, s.Height) : s;
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e)
        {
            if (BackColor != Color.Empty) using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, e.Bounds);
        }
    }

    public class SeparatorTool : Tool
    {
        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format) { return new Size(6, font.Height + 6); }

        protected override void PaintBackground(SmartItemPaintEventArgs e) { }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            int x = e.Bounds.X + e.Bounds.Width / 2;
            e.Graphics.DrawLine(SystemPens.ControlDark, x, e.Bounds.Y + 3, x, e.Bounds.Bottom - 4);
        }
    }

    /// <summary>A tool whose click opens its sub-items in a drop-down menu.</summary>
    public class MenuTool : Tool
    {
        public MenuTool() { }
        public MenuTool(string text) : base(text) { }
    }

    /// <summary>A tool with a body that raises Click and an arrow that opens its sub-items.</summary>
    public class MixedTool : Tool
    {
        public MixedTool() { }
        public MixedTool(string text) : base(text) { }

        public override SmartItemSection HitTest(Point point)
        {
            return point.X >= Bounds.Width - 12 ? SmartItemSection.Dropdown : SmartItemSection.Body;
        }
    }

    /// <summary>A tool that shows its Text as a caption followed by a text box.</summary>
    public class TextBoxTool : Tool
    {
        private readonly TextBox m_box = new TextBox();
        private int m_width = 120;

        public TextBoxTool() { }
        public TextBoxTool(string text) : base(text) { }

        public event EventHandler TextBoxChanged
        {
            add { m_box.TextChanged += value; }
            remove { m_box.TextChanged -= value; }
        }

        /// <summary>The text box the tool shows.</summary>
        public TextBox VirtualTextBox { get { return m_box; } }

        public int Width { get { return m_width; } set { m_width = value; Changed(); } }

        public bool Focused { get { return m_box.Focused; } }

        internal override Control HostedControl { get { return m_box; } }

        internal override Rectangle HostedBounds
        {
            get { Rectangle b = m_bounds; int w = Math.Min(m_width, b.Width); return new Rectangle(b.Right - w - 2, b.Y, w, b.Height); }
        }

        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format)
        {
            Size caption = Text.Length > 0 ? Size.Ceiling(graphics.MeasureString(Text, font)) : Size.Empty;
            int imgW = Image != null ? Image.Width + 4 : 0;
            return new Size(6 + imgW + caption.Width + (caption.Width > 0 ? 4 : 0) + m_width + 2, Math.Max(m_box.PreferredHeight, font.Height) + 4);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            Rectangle host = HostedBounds;
            var caption = new Rectangle(e.Bounds.X, e.Bounds.Y, Math.Max(0, host.X - m_bounds.X), e.Bounds.Height);
            if (Image != null) { e.Graphics.DrawImage(Image, caption.X + 3, caption.Y + (caption.Height - Image.Height) / 2, Image.Width, Image.Height); caption.X += Image.Width + 4; caption.Width -= Image.Width + 4; }
            using (var b = new SolidBrush(ForeColor))
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
                e.Graphics.DrawString(Text, Font, b, caption, sf);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e) { }
    }

    public class ComboBoxItem : SmartItem
    {
        public ComboBoxItem() { }
        public ComboBoxItem(string text) : base(text) { }

        /// <summary>A clicked item becomes its tool's selected item, then raises Click.</summary>
        protected override void OnClick(SmartItemClickEventArgs e)
        {
            var tool = ParentItem as ComboBoxTool;
            if (tool != null) tool.SelectedItem = this;
            base.OnClick(e);
        }

        public override string ToString() { return Text; }
    }

    /// <summary>A tool that shows its sub-items (ComboBoxItem) in a drop-down list box.</summary>
    public class ComboBoxTool : Tool
    {
        private readonly ComboBox m_box = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private int m_width = 150;
        private bool m_byCode;

        /// <summary>An item the user chooses in the box raises its own Click (its command); a selection set by code raises none.</summary>
        public ComboBoxTool()
        {
            m_box.DropDown += (s, e) => Fill();
            m_box.SelectedIndexChanged += (s, e) =>
            {
                SelectedItemChanged?.Invoke(this, EventArgs.Empty);
                if (!m_byCode) SelectedItem?.DoClick(ClickSource.User);
            };
        }

        public ComboBoxTool(string text) : this() { Text = text; }

        public event EventHandler SelectedItemChanged;

        public int Width { get { return m_width; } set { m_width = value; Changed(); } }

        /// <summary>The selected sub-item; setting it selects that item in the box.</summary>
        public SmartItem SelectedItem
        {
            get { return m_box.SelectedItem as SmartItem; }
            set { ByCode(() => { Fill(); m_box.SelectedItem = value; }); }
        }

        public int SelectedIndex
        {
            get { return m_box.SelectedIndex; }
            set { ByCode(() => { Fill(); m_box.SelectedIndex = value; }); }
        }

        private void Fill()
        {
            if (m_box.Items.Count == Items.Count) return;
            object selected = m_box.SelectedItem;
            ByCode(() =>
            {
                m_box.Items.Clear();
                foreach (SmartItem i in Items) m_box.Items.Add(i);
                if (selected != null && m_box.Items.Contains(selected)) m_box.SelectedItem = selected;
            });
        }

        private void ByCode(Action change)
        {
            bool was = m_byCode;
            m_byCode = true;
            try { change(); } finally { m_byCode = was; }
        }

        internal override Control HostedControl { get { Fill(); return m_box; } }

        public override bool HasDropDown { get { return false; } }

        internal override Rectangle HostedBounds
        {
            get { Rectangle b = m_bounds; int w = Math.Min(Math.Max(m_width, b.Width - CaptionWidth), b.Width); return new Rectangle(b.Right - w - 2, b.Y, w, b.Height); }
        }

        private int CaptionWidth { get { return Text.Length > 0 ? TextRenderer.MeasureText(Text, Font).Width + 6 : 0; } }

        protected override Size CalculateSize(System.Drawing.Graphics graphics, Font font, StringFormat format)
        {
            return new Size(CaptionWidth + m_width + 4, Math.Max(m_box.PreferredHeight, font.Height) + 4);
        }

        protected override void PaintForeground(SmartItemPaintEventArgs e)
        {
            var caption = new Rectangle(e.Bounds.X + 3, e.Bounds.Y, CaptionWidth, e.Bounds.Height);
            using (var b = new SolidBrush(ForeColor))
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
                e.Graphics.DrawString(Text, Font, b, caption, sf);
        }

        protected override void PaintBackground(SmartItemPaintEventArgs e) { }
    }
}
