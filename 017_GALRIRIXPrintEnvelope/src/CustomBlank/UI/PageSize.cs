/*
 * Shows the current blank's width and height in two millimetre spinners limited to 15..999 and
 * writes user edits back through IView.CurrentBlank. Attach subscribes to the blank's OnChange so
 * changes made elsewhere refresh the spinners through UpdateView. Writes come from ValueChanged or
 * from UpdateWidth/UpdateHeight on Enter or on leaving a spinner, and each opens a History
 * revision before writing. Ctrl+Z calls History.Instance.Rollback, and the undoMode flag keeps
 * these paths and the refresh from re-entering each other.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class PageSize : System.Windows.Forms.UserControl
    {
        private Container components = null;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.NumericUpDown numX;
        private System.Windows.Forms.NumericUpDown numY;
        private IView _View;
        public PageSize()
        {
            InitializeComponent();
        }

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
        /// True while a ValueChanged handler writes to the blank or the view is refreshed from it.
        /// UpdateWidth, UpdateHeight and the ValueChanged handlers return early during that time.
        /// </summary>
        bool undoMode = false;
        #region Код, автоматически созданный конструктором компонентов

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.numX = new System.Windows.Forms.NumericUpDown();
            this.numY = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(4, 30);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(73, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Высота (мм):";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label2.Location = new System.Drawing.Point(4, 6);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(74, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "Ширина (мм):";
            // 
            // numX
            // 
            this.numX.Location = new System.Drawing.Point(78, 4);
            this.numX.Maximum = new decimal(new int[] {
																  999,
																  0,
																  0,
																  0});
            this.numX.Minimum = new decimal(new int[] {
																  15,
																  0,
																  0,
																  0});
            this.numX.Name = "numX";
            this.numX.Size = new System.Drawing.Size(64, 20);
            this.numX.TabIndex = 2;
            this.numX.Value = new decimal(new int[] {
																  50,
																  0,
																  0,
																  0});
            this.numX.ValueChanged += new System.EventHandler(this.numX_ValueChanged);
            this.numX.Leave += new System.EventHandler(this.numX_Leave);
            this.numX.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numX_KeyDown);
            // 
            // numY
            // 
            this.numY.Location = new System.Drawing.Point(78, 28);
            this.numY.Maximum = new decimal(new int[] {
																  999,
																  0,
																  0,
																  0});
            this.numY.Minimum = new decimal(new int[] {
																  15,
																  0,
																  0,
																  0});
            this.numY.Name = "numY";
            this.numY.Size = new System.Drawing.Size(64, 20);
            this.numY.TabIndex = 3;
            this.numY.Value = new decimal(new int[] {
																  50,
																  0,
																  0,
																  0});
            this.numY.ValueChanged += new System.EventHandler(this.numY_ValueChanged);
            this.numY.Leave += new System.EventHandler(this.numY_Leave);
            this.numY.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numY_KeyDown);
            // 
            // PageSize
            // 
            this.Controls.Add(this.numY);
            this.Controls.Add(this.numX);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Name = "PageSize";
            this.Size = new System.Drawing.Size(144, 52);
            this.Load += new System.EventHandler(this.PageSize_Load);
            ((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        /// <summary>
        /// Set blank for editing
        /// </summary>
        public void Attach(IView blank)
        {
            _View = blank;
            _View.CurrentBlank.OnChange += new EventHandler(OnChange);
            UpdateView();
            this.Enabled = true;
        }

        /// <summary>
        /// Handle visibility
        /// </summary>
        private void PageSize_Load(object sender, System.EventArgs e)
        {
            // Outside the designer, disabled until Attach has supplied a view.
            if (DesignMode == false)
                this.Enabled = _View != null;
        }

        /// <summary>
        /// Handle value changes
        /// </summary>
        private void numX_ValueChanged(object sender, EventArgs e)
        {
            if (undoMode == true) return;
            undoMode = true;
            History.Instance.BeginRevision();
            _View.CurrentBlank.Width = (int)numX.Value;
            undoMode = false;
        }
        private void numY_ValueChanged(object sender, EventArgs e)
        {
            if (undoMode == true) return;
            undoMode = true;
            History.Instance.BeginRevision();
            _View.CurrentBlank.Height=(int)numY.Value;
            undoMode = false;
        }

        /// <summary>
        /// Handle blank changes
        /// </summary>
        private void OnChange(object sender, EventArgs e)
        {
            UpdateView();
        }

        private void UpdateView()
        {
            // The blank's width and height must lie within 15..999, or assigning Value throws. The
            // ValueChanged handlers are suppressed, so the refresh opens no revision.
            bool prevUndoMode = undoMode;
            // Restoring the previous flag instead of resetting it to false keeps undoMode set if
            // UpdateView runs inside a ValueChanged write, so the handler's own reset stays the
            // one that clears it.
            undoMode = true;
            try
            {
                numX.Value = _View.CurrentBlank.Width;
                numY.Value = _View.CurrentBlank.Height;
            }
            finally
            {
                undoMode = prevUndoMode;
            }
        }
        private void UpdateWidth()
        {
            if (undoMode == true) return;
            // Reads Text rather than Value, so digits typed but not yet committed by the spinner
            // are checked; a whole number within Minimum..Maximum opens a revision and becomes the
            // width, and anything else, e.g. "7" or "abc", puts the blank's current width back
            // into the text.
            if (StringUtil.IsNumeric(numX.Text) && StringUtil.ParseInt(numX.Text)<=numX.Maximum && StringUtil.ParseInt(numX.Text) >= numX.Minimum )
            {
                History.Instance.BeginRevision();
                _View.CurrentBlank.Width = StringUtil.ParseInt(numX.Text);
            }
            else
                numX.Text = StringUtil.FormatInt(_View.CurrentBlank.Width);
        }
        private void UpdateHeight()
        {
            // Same check as UpdateWidth, applied to the height spinner and the blank's Height.
            if (undoMode == true) return;
            if (StringUtil.IsNumeric(numY.Text) && StringUtil.ParseInt(numY.Text) <= numY.Maximum && StringUtil.ParseInt(numY.Text) >= numY.Minimum)
            {
                History.Instance.BeginRevision();
                _View.CurrentBlank.Height = StringUtil.ParseInt(numY.Text);
            }
            else
                numY.Text = StringUtil.FormatInt(_View.CurrentBlank.Height);
        }

        private void numX_KeyDown(object sender, KeyEventArgs e)
        {
            // Validate width value:
            if (e.KeyCode == Keys.Return)
            {
                // Enter applies or reverts the typed width without leaving the field.
                UpdateWidth();
            }
        }


        private void numY_KeyDown(object sender, KeyEventArgs e)
        {
            // Validate height value:
            if (e.KeyCode == Keys.Return)
            {
                UpdateHeight();
            }
        }
        /// <summary>
        /// GetKeyState results below zero are read as the key being held, so a key press while Ctrl
        /// and Z are both down rolls back the last History revision.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress (e);
            // Check CTRL+Z
            if ((CommonUtils.GetKeyState((int)Keys.ControlKey) < 0) &&
                (CommonUtils.GetKeyState((int)Keys.Z) < 0))
            {
                History.Instance.Rollback();
            }
        }

        private void numX_Leave(object sender, EventArgs e)
        {
            // Leaving a spinner applies or reverts its typed text the same way as Enter.
            UpdateWidth();
        }
        private void numY_Leave(object sender, EventArgs e)
        {
            UpdateHeight();
        }
    }
}
