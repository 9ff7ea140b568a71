/*
 * Lists the pages of the view's current blank as numbers starting at 1 and tells the view which
 * page to edit: Attach refills the list and selects the first entry, and every selection change
 * passes the zero-based index to IView.AttachPage.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class PageNumber : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cbPageNum;
        private Container components = null;
        public IView _Blank;

        public PageNumber()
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
        #region Код, автоматически созданный конструктором компонентов

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.cbPageNum = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(0, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(61, 16);
            this.label1.TabIndex = 0;
            this.label1.Text = "Страница:";
            // 
            // cbPageNum
            // 
            this.cbPageNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbPageNum.Location = new System.Drawing.Point(68, 0);
            this.cbPageNum.Name = "cbPageNum";
            this.cbPageNum.Size = new System.Drawing.Size(56, 21);
            this.cbPageNum.TabIndex = 1;
            this.cbPageNum.SelectedIndexChanged += new System.EventHandler(this.cbPageNum_SelectedIndexChanged);
            // 
            // PageNumber
            // 
            this.Controls.Add(this.cbPageNum);
            this.Controls.Add(this.label1);
            this.Name = "PageNumber";
            this.Size = new System.Drawing.Size(124, 24);
            this.Load += new System.EventHandler(this.PageNumber_Load);
            this.ResumeLayout(false);
        }
        #endregion
        /// <summary>
        /// Set blank for editing
        /// </summary>
        public void Attach(IView blank)
        {
            _Blank = blank;
            cbPageNum.Items.Clear();
            for (int idx = 1; idx <= _Blank.CurrentBlank.Pages.Count; idx++)
                cbPageNum.Items.Add(idx);
            // Items.Clear leaves no selection, so setting index 0 always raises
            // SelectedIndexChanged and attaches page 0; a blank with no pages makes this index out
            // of range.
            cbPageNum.SelectedIndex = 0;
            // Install master enable 
            this.Enabled = true;
        }

        /// <summary>
        /// Handle visibility
        /// </summary>
        private void PageNumber_Load(object sender, System.EventArgs e)
        {
            // Disabled until Attach has supplied a view.
            this.Enabled = _Blank != null;
        }

        /// <summary>
        /// Handle selecting page
        /// </summary>
        private void cbPageNum_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skips the -1 index reported while the list is empty; otherwise list item 3 maps to
            // page index 2.
            if (cbPageNum.SelectedIndex < 0) return;
            // Update dependant controls
            _Blank.AttachPage(cbPageNum.SelectedIndex);
        }
    }
}
