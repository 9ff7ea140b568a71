/*
 * A fixed-size modal dialog for editing a letter's extra fields. The embedded user control loads
 * and saves its own fields from an IPostLetterFields, while the form itself handles only the
 * postal identifier text box. OK and Cancel close it through DialogResult, so callers check that
 * result before calling DataSave.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.PrintEnvelope.CustomBlank;
using GALRIRIX.PrintEnvelope.CustomBlank.UI;


namespace GALRIRIX.PrintEnvelope
{
	public class FormPostLetterFields : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblPostNumber;
		private System.Windows.Forms.TextBox txtPostNumber;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		private GALRIRIX.PrintEnvelope.CustomBlank.UI.UCPostLetterFields ucPostLetterFields;
		
		public FormPostLetterFields()
		{
			InitializeComponent();
		}

        public void DataLoad(IPostLetterFields plf)
        {
            this.ucPostLetterFields.DataLoad(plf);
            this.txtPostNumber.Text = plf.PostalNumber;
        }

        public void DataSave(IPostLetterFields plf)
        {
            this.ucPostLetterFields.DataSave(plf);
            // Surrounding whitespace is removed on save but not on load.
            plf.PostalNumber = this.txtPostNumber.Text.Trim();
        }
			
        protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.lblPostNumber = new System.Windows.Forms.Label();
			this.txtPostNumber = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.ucPostLetterFields = new GALRIRIX.PrintEnvelope.CustomBlank.UI.UCPostLetterFields();

			this.SuspendLayout();
			
			this.lblPostNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Left)));
			this.lblPostNumber.AutoSize = true;
			this.lblPostNumber.Location = new System.Drawing.Point(15, 258);
			this.lblPostNumber.Name = "lblPostNumber";
			this.lblPostNumber.Size = new System.Drawing.Size(141, 13);
			this.lblPostNumber.TabIndex = 0;
			this.lblPostNumber.Text = "Почтовый идентификатор:";

			this.txtPostNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right));
			this.txtPostNumber.Location = new System.Drawing.Point(181, 256);
			this.txtPostNumber.Name = "txtPostNumber";
			this.txtPostNumber.Size = new System.Drawing.Size(340, 20);
			this.txtPostNumber.TabIndex = 2;

			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(367, 288);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "ОК";
			this.btnOK.UseVisualStyleBackColor = true;

			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(448, 288);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "Отмена";
			this.btnCancel.UseVisualStyleBackColor = true;
			
			this.ucPostLetterFields.Anchor = ((System.Windows.Forms.AnchorStyles)((AnchorStyles.Top| AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right)); 
			this.ucPostLetterFields.Location = new System.Drawing.Point(12, 12);
			this.ucPostLetterFields.Name = "ucPostLetterFields";
			this.ucPostLetterFields.Size = new System.Drawing.Size(511, 239);
			this.ucPostLetterFields.TabIndex = 1;
			
			this.AcceptButton = this.btnOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(535, 323);
			
			this.Controls.Add(this.ucPostLetterFields);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtPostNumber);
			this.Controls.Add(this.lblPostNumber);

			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "FormPostLetterFields";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Дополнительные поля";

			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
