/*
 * Applies one zoom mode, actual size or fit to screen, to a set of IView objects. Attach
 * subscribes each view that already has a blank to its blank's OnChange and to its own
 * OnChangePage. Each such event and each radio-button toggle reapplies the checked mode through
 * SetZoom. Views without a blank are skipped both when subscribing and when zooming.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class PageZoom : System.Windows.Forms.UserControl
    {
        private Container components = null;
        private System.Windows.Forms.Label lblPicture;
        private System.Windows.Forms.RadioButton rbReal;
        private System.Windows.Forms.RadioButton rbScreen;
        // view
        private IEnumerable _Views = null;

        #region Код, автоматически созданный конструктором компонентов

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPicture = new System.Windows.Forms.Label();
            this.rbReal = new System.Windows.Forms.RadioButton();
            this.rbScreen = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // lblPicture
            // 
            this.lblPicture.AutoSize = true;
            this.lblPicture.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblPicture.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblPicture.Location = new System.Drawing.Point(4, 4);
            this.lblPicture.Name = "lblZoom";
            this.lblPicture.Size = new System.Drawing.Size(56, 16);
            this.lblPicture.TabIndex = 1;
            this.lblPicture.Text = "Масштаб:";
            // 
            // rbReal
            // 
            this.rbReal.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.rbReal.Location = new System.Drawing.Point(60, 0);
            this.rbReal.Name = "rbReal";
            this.rbReal.Size = new System.Drawing.Size(52, 24);
            this.rbReal.TabIndex = 0;
            this.rbReal.Text = "100%";
            this.rbReal.CheckedChanged += new System.EventHandler(this.rbReal_CheckedChanged);
            // 
            // rbScreen
            // 
            this.rbScreen.Checked = true;
            this.rbScreen.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.rbScreen.Location = new System.Drawing.Point(112, 0);
            this.rbScreen.Name = "rbScreen";
            this.rbScreen.Size = new System.Drawing.Size(148, 24);
            this.rbScreen.TabIndex = 0;
            this.rbScreen.TabStop = true;
            this.rbScreen.Text = "Вписать в экран";
            this.rbScreen.CheckedChanged += new System.EventHandler(this.rbScreen_CheckedChanged);
            // 
            // PageZoom
            // 
            this.Controls.Add(this.rbScreen);
            this.Controls.Add(this.rbReal);
            this.Controls.Add(this.lblPicture);
            this.Name = "PageZoom";
            this.Size = new System.Drawing.Size(224, 24);
            this.Load += new System.EventHandler(this.PageZoom_Load);
            this.ResumeLayout(false);
        }
        #endregion
        public PageZoom()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Attach control to views
        /// </summary>
        public void Attach(IEnumerable views)
        {
            // Save reference
            _Views = views;
            // Subscribe on change content of view
            foreach (IView view in _Views)
            {
                // A view whose CurrentBlank is null here gets no subscription, so it is zoomed
                // later only when another view's event or a toggle calls SetZoom.
                if (view.CurrentBlank != null)
                {
                    view.CurrentBlank.OnChange += new EventHandler(OnChange);
                    view.OnChangePage += new EventHandler(OnChange);
                }
            }
            // Update main enable state 
            this.Enabled = true;
            // Install initial zoom
            SetZoom();
        }

        /// <summary>
        /// Handle loading
        /// </summary>
        private void PageZoom_Load(object sender, EventArgs e)
        {
            if (DesignMode == false)
                this.Enabled = _Views != null;
        }

        /// <summary>
        /// Handle changing view
        /// </summary>
        private void OnChange(object sender, EventArgs e)
        {
            SetZoom();
        }

        /// <summary>
        /// Set zoom for views
        /// </summary>
        public void SetZoom()
        {
            // Does nothing while the control is disabled, which is why Attach enables it before
            // its first SetZoom call; Load disables it when no views were attached.
            if (this.Enabled == true)
            foreach (IView view in _Views)
            {
                if (view.CurrentBlank != null)
                {
                    if (rbReal.Checked == true)
                        view.ZoomReal();
                    if (rbScreen.Checked == true)
                        view.ZoomAdapt();
                }
            }
        }

        private void rbReal_CheckedChanged(object sender, EventArgs e)
        {
            // Switching modes raises CheckedChanged on both buttons, so SetZoom runs once per
            // button; each run applies whichever button is checked at that moment.
            SetZoom();
        }

        private void rbScreen_CheckedChanged(object sender, EventArgs e)
        {
            SetZoom();
        }
    }
}
