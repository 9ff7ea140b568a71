/*
 * User control with a name box and a password box for 1C login. DataLoad puts the two strings into
 * the boxes, and DataSave copies the current texts back through ref parameters. The Accept and
 * Cancel buttons carry DialogResult OK and Cancel, and a click applies that value to whatever form
 * hosts the control.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	/// <summary>
	/// Summary description for uc1CLogIn.
	/// </summary>
	public class uc1CLogIn : System.Windows.Forms.UserControl
	{
		
		private System.Windows.Forms.TextBox tboxName;
		private System.Windows.Forms.TextBox tboxPwd;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Label lblPwd;
		private System.Windows.Forms.GroupBox gbUser;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button button2;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null; 
		public string DialogName = "Идентификация пользователя";

		public uc1CLogIn()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		public void DataLoad(string UserName,string UserPwd)
		{
			tboxName.Text = UserName;
			tboxPwd.Text = UserPwd;
		}

		/// <summary>
		/// Both ref arguments are overwritten even when the boxes are empty, so the caller gets
		/// empty strings rather than its old values.
		/// </summary>
		public void DataSave(ref string UserName, ref string UserPwd)
		{
			UserName = tboxName.Text;
			UserPwd = tboxPwd.Text;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.tboxName = new System.Windows.Forms.TextBox();
			this.tboxPwd = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.lblPwd = new System.Windows.Forms.Label();
			this.gbUser = new System.Windows.Forms.GroupBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.button2 = new System.Windows.Forms.Button();
			this.gbUser.SuspendLayout();
			this.SuspendLayout();
			// 
			// tboxName
			// 
			this.tboxName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tboxName.Location = new System.Drawing.Point(72, 24);
			this.tboxName.Name = "tboxName";
			this.tboxName.Size = new System.Drawing.Size(184, 20);
			this.tboxName.TabIndex = 0;
			this.tboxName.Text = "";
			// 
			// tboxPwd
			// 
			this.tboxPwd.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tboxPwd.Location = new System.Drawing.Point(72, 56);
			this.tboxPwd.Name = "tboxPwd";
			this.tboxPwd.PasswordChar = '*';
			this.tboxPwd.Size = new System.Drawing.Size(184, 20);
			this.tboxPwd.TabIndex = 1;
			this.tboxPwd.Text = "";
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(8, 24);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(48, 23);
			this.lblName.TabIndex = 2;
			this.lblName.Text = "Имя:";
			this.lblName.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// lblPwd
			// 
			this.lblPwd.Location = new System.Drawing.Point(8, 56);
			this.lblPwd.Name = "lblPwd";
			this.lblPwd.Size = new System.Drawing.Size(48, 23);
			this.lblPwd.TabIndex = 3;
			this.lblPwd.Text = "Пароль:";
			this.lblPwd.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// gbUser
			// 
			this.gbUser.Controls.Add(this.lblName);
			this.gbUser.Controls.Add(this.lblPwd);
			this.gbUser.Controls.Add(this.tboxName);
			this.gbUser.Controls.Add(this.tboxPwd);
			this.gbUser.Location = new System.Drawing.Point(8, 8);
			this.gbUser.Name = "gbUser";
			this.gbUser.Size = new System.Drawing.Size(272, 90);
			this.gbUser.TabIndex = 0;
			this.gbUser.TabStop = false;
			this.gbUser.Text = "Пользователь:";
			// 
			// btnOk
			// 
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(120, 104);
			this.btnOk.Name = "btnOk";
			this.btnOk.TabIndex = 1;
			this.btnOk.Text = "Принять";
			// 
			// button2
			// 
			this.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.button2.Location = new System.Drawing.Point(205, 104);
			this.button2.Name = "button2";
			this.button2.TabIndex = 2;
			this.button2.Text = "Отменить";
			// 
			// uc1CLogIn
			// 
			this.Controls.Add(this.button2);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.gbUser);
			this.Name = "uc1CLogIn";
			this.Size = new System.Drawing.Size(288, 136);
			this.gbUser.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
} 
