/*
 * User control with a single text box bound to the name of the blank held by an IView. Attach
 * stores the view, subscribes to the blank's OnChange and copies the name into the box. Typing
 * writes the text back to the blank. Changes coming from the blank are copied into the box with
 * m_Flag set, so the TextChanged handler does not write the same value back. The control is
 * disabled at load until a view is attached, and ValidateControls marks the box when the name is
 * empty or already taken.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using GALRIRIX.Common;

using log4net;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    /// <summary>
    /// Summary description for BlankName.
    /// </summary>
    public class BlankName : System.Windows.Forms.UserControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        private Label lblName;
        private TextBox txtName;

        /// <summary>
        /// Null until Attach is called; the text and change handlers dereference it.
        /// </summary>
        private IView m_Blank;
        /// <summary>
        /// True only while RestoreView is pushing the blank's name into the text box, so that write
        /// does not loop back into the blank.
        /// </summary>
        private bool m_Flag = false;

        public BlankName()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblName = new Label();
            this.txtName = new TextBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.lblName.AutoSize = true;
            this.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lblName.Location = new System.Drawing.Point(4, 4);
            this.lblName.Name = "label1";
            this.lblName.Size = new System.Drawing.Size(59, 16);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Название:";
            // 
            // txtNameBlank
            // 
            this.txtName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtName.Location = new System.Drawing.Point(112, 2);
            this.txtName.Name = "txtNameBlank";
            this.txtName.Size = new System.Drawing.Size(132, 20);
            this.txtName.TabIndex = 0;
            this.txtName.Text = "";
            this.txtName.TextChanged += new System.EventHandler(this.TextChanged_txtName);

            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblName);
            this.Name = "BlankName";
            this.Size = new System.Drawing.Size(248,24);
            this.Load += new EventHandler(BlankName_Load);
            this.ResumeLayout(false);
        }
        #endregion

        public void Attach(IView blank)
        {
            m_Blank = blank;
            // Later renames of the blank made elsewhere are mirrored into the text box through
            // this handler.
            m_Blank.CurrentBlank.OnChange += new EventHandler(CurrentBlank_OnChange);
            RestoreView();
            this.Enabled = true;
        }

        private void BlankName_Load(object sender, EventArgs e)
        {
            // Outside the designer, a control that loads before Attach stays disabled; Attach
            // enables it later.
            if (!DesignMode)
                this.Enabled = m_Blank != null;
        }

        private void CurrentBlank_OnChange(object sender, EventArgs e)
        {
            RestoreView();
        }

        private void TextChanged_txtName(object sender, EventArgs e)
        {
            if (m_Flag) return;
            // Every keystroke renames the blank immediately.
            m_Blank.CurrentBlank.Name = txtName.Text;
        }

        private void RestoreView()
        {
            m_Flag = true;
            txtName.Text = m_Blank.CurrentBlank.Name;
            m_Flag = false;
        }

        public void InitializeValidation(EventHandler handler)
        {
            // The external handler is added after TextChanged_txtName, so it runs after the blank
            // has already taken the new name.
            txtName.TextChanged += handler;
        }

        public delegate bool NameAlreadyExists(String name);
        public void ValidateControls(ValidationContext validator, NameAlreadyExists CheckIfNameAlreadyExists)
        {
            // The duplicate-name check runs even when the required check fails, so an empty name
            // is also passed to CheckIfNameAlreadyExists.
            validator.ValidateRequired(txtName);
            if (CheckIfNameAlreadyExists(txtName.Text))
            {
                validator.MarkError(txtName, "Бланк с таким именем уже существует");
            }
        }
    }
}
