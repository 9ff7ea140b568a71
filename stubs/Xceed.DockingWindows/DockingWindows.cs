// Stand-in for the Xceed component Xceed.DockingWindows, written from the project's callers:
// a DockLayoutManager docks its ToolWindows at the left of the host control, beside the client
// control that fills the rest. A window in AutoHide state folds to a thin strip and slides out
// over the client while the mouse is over the strip or the window.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.DockingWindows
{
    /// <summary>The key is kept as given; nothing is checked.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public enum ToolWindowState { Dock, AutoHide }

    public class CaptionAppearance
    {
        public int Height { get; set; } = 18;
        public Color BackColor { get; set; } = SystemColors.ActiveCaption;
        public Color BorderColor { get; set; } = SystemColors.ActiveBorder;
        public Color ForeColor { get; set; } = SystemColors.ActiveCaptionText;
        public Color InactiveBackColor { get; set; } = SystemColors.InactiveCaption;
        public Color InactiveBorderColor { get; set; } = SystemColors.InactiveBorder;
        public Color InactiveForeColor { get; set; } = SystemColors.InactiveCaptionText;
    }

    public class AutoHideFrameAppearance
    {
        public int AnimationDuration { get; set; }
        public Color BackColor { get; set; } = SystemColors.Control;
        public Color TabBackColor { get; set; } = SystemColors.Window;
        /// <summary>The width of the strip a folded window leaves.</summary>
        public int LeftRightWidth { get; set; } = 8;
    }

    /// <summary>A docked window with a caption; it joins a manager through its ToolWindows.</summary>
    public class ToolWindow : UserControl
    {
        private ToolWindowState m_state = ToolWindowState.Dock;
        internal DockLayoutManager m_manager;

        public ToolWindow() { }

        public ToolWindow(string key) { Key = key; Name = key; }

        public string Key { get; }

        public Color BorderColor { get; set; } = SystemColors.ControlDark;

        public DockLayoutManager DockLayoutManager { get { return m_manager; } }

        public ToolWindowState State
        {
            get { return m_state; }
            set { m_state = value; m_manager?.Arrange(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (m_manager == null) return;
            CaptionAppearance c = m_manager.CaptionAppearance;
            var caption = new Rectangle(0, 0, Width, c.Height);
            using (var b = new SolidBrush(c.BackColor)) e.Graphics.FillRectangle(b, caption);
            using (var f = new SolidBrush(c.ForeColor)) e.Graphics.DrawString(Text, Font, f, caption);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColor, ButtonBorderStyle.Solid);
        }
    }

    public class DockLayoutManager : IDisposable
    {
        private readonly Control m_host;
        private readonly Control m_client;
        private readonly Panel m_strip = new Panel { Dock = DockStyle.Left, Visible = false };
        private readonly Collection<ToolWindow> m_windows;
        private int m_suspended;

        public DockLayoutManager(Control hostControl, Control clientControl)
        {
            m_host = hostControl;
            m_client = clientControl;
            m_windows = new WindowList(this);
            m_strip.MouseEnter += (s, e) => SlideOut(true);
            m_host.Controls.Add(m_strip);
            if (m_client != null) m_client.Dock = DockStyle.Fill;
        }

        private sealed class WindowList : Collection<ToolWindow>
        {
            private readonly DockLayoutManager m_owner;
            public WindowList(DockLayoutManager owner) { m_owner = owner; }

            protected override void InsertItem(int index, ToolWindow item)
            {
                base.InsertItem(index, item);
                item.m_manager = m_owner;
                item.MouseLeave += (s, e) => m_owner.SlideBackIfAway(item);
                m_owner.m_host.Controls.Add(item);
                m_owner.Arrange();
            }
        }

        public Collection<ToolWindow> ToolWindows { get { return m_windows; } }

        public CaptionAppearance CaptionAppearance { get; } = new CaptionAppearance();

        public AutoHideFrameAppearance AutoHideFrameAppearance { get; } = new AutoHideFrameAppearance();

        public bool AllowHide { get; set; } = true;
        public bool AllowFloating { get; set; } = true;
        public bool AllowDocking { get; set; } = true;

        /// <summary>The control that fills the room the windows leave.</summary>
        public Control ClientHost { get { return m_client; } }

        public void SuspendLayout() { m_suspended++; m_host.SuspendLayout(); }

        public void ResumeLayout()
        {
            if (m_suspended > 0) m_suspended--;
            m_host.ResumeLayout();
            Arrange();
        }

        /// <summary>Takes the auto-hide strip out of the host; the windows stay with the host.</summary>
        public void Dispose()
        {
            m_host.Controls.Remove(m_strip);
            m_strip.Dispose();
        }

        /// <summary>Docks the windows at the left, or folds the AutoHide ones to the strip.</summary>
        internal void Arrange()
        {
            if (m_suspended > 0) return;
            bool anyHidden = false;
            foreach (ToolWindow w in m_windows)
            {
                if (w.State == ToolWindowState.Dock) { w.Dock = DockStyle.Left; w.Visible = true; }
                else { w.Visible = false; w.Dock = DockStyle.None; anyHidden = true; }
            }
            m_strip.Width = Math.Max(1, AutoHideFrameAppearance.LeftRightWidth);
            m_strip.BackColor = AutoHideFrameAppearance.BackColor;
            m_strip.Visible = anyHidden;
            m_client?.SendToBack();
            m_client?.BringToFront();
        }

        private void SlideOut(bool show)
        {
            foreach (ToolWindow w in m_windows)
            {
                if (w.State != ToolWindowState.AutoHide) continue;
                if (show)
                {
                    w.SetBounds(m_strip.Right, 0, w.Width, m_host.ClientSize.Height);
                    w.Visible = true;
                    w.BringToFront();
                }
                else w.Visible = false;
            }
        }

        private void SlideBackIfAway(ToolWindow w)
        {
            if (w.State != ToolWindowState.AutoHide) return;
            Point p = w.PointToClient(Control.MousePosition);
            if (!w.ClientRectangle.Contains(p)) SlideOut(false);
        }
    }
}
