/*
 * Edit control for one bank account: account number, bank name, BIK, correspondent account and RKC
 * name. Its constructor binds the public text boxes by name into a BankAccountPickerTool, which
 * does the loading and saving.
 */
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.UI.Bank
{
	/// <summary>
	/// Summary description for BankAccountPicker.
	/// </summary>
	public class BankAccountPicker : UserControl
	{
		#region Controls

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// The text boxes are public because ControlBindings finds them through public-field
		/// reflection and matches their names, minus the "txt" prefix, to the tool's fields.
		/// </summary>
		public TextBox txtNameBank;
		private System.Windows.Forms.Label lblNameBank;
		public TextBox txtRS;
		private System.Windows.Forms.Label lblRS;
		public TextBox txtRKC;
		public TextBox txtKS;
		public TextBox txtBIK;
		private System.Windows.Forms.Label lRKC;
		private System.Windows.Forms.Label lKS;
		private System.Windows.Forms.Label lBIK;
		#endregion

		private BankAccountPickerTool tool = new BankAccountPickerTool();

		#region Control Constructors
		public BankAccountPicker()
		{
			// Required for Windows Form Designer support
			InitializeComponent();
			// Throws when any text box field of the tool or of its nested bank-info tool stays
			// unbound, then hooks change events.
			tool.BindControlsByNamesAndCheck( this );
		}
		#endregion

		#region DataSet handling Methods

		public void DataLoad( IBankAccount ba )
		{
			tool.DataLoad( ba );
		}

		public void DataSave( IBankAccount ba )
		{
			tool.DataSave( ba );
		}
		#endregion

		#region Dispose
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
		#endregion

		#region Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.txtNameBank = new System.Windows.Forms.TextBox();
			this.lblNameBank = new System.Windows.Forms.Label();
			this.txtRS = new System.Windows.Forms.TextBox();
			this.lblRS = new System.Windows.Forms.Label();
			this.txtRKC = new System.Windows.Forms.TextBox();
			this.txtKS = new System.Windows.Forms.TextBox();
			this.txtBIK = new System.Windows.Forms.TextBox();
			this.lRKC = new System.Windows.Forms.Label();
			this.lKS = new System.Windows.Forms.Label();
			this.lBIK = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// txtNameBank
			// 
			this.txtNameBank.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtNameBank.Location = new System.Drawing.Point(98, 23);
			this.txtNameBank.Name = "txtNameBank";
			this.txtNameBank.Size = new System.Drawing.Size(343, 20);
			this.txtNameBank.TabIndex = 11;
			// 
			// lblNameBank
			// 
			this.lblNameBank.AutoSize = true;
			this.lblNameBank.Location = new System.Drawing.Point(1, 26);
			this.lblNameBank.Name = "lblNameBank";
			this.lblNameBank.Size = new System.Drawing.Size(50, 13);
			this.lblNameBank.TabIndex = 10;
			this.lblNameBank.Text = "В банке:";
			// 
			// txtRS
			// 
			this.txtRS.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtRS.Location = new System.Drawing.Point(98, 0);
			this.txtRS.MaxLength = 20;
			this.txtRS.Name = "txtRS";
			this.txtRS.Size = new System.Drawing.Size(343, 20);
			this.txtRS.TabIndex = 9;
			// 
			// lblRS
			// 
			this.lblRS.AutoSize = true;
			this.lblRS.Location = new System.Drawing.Point(1, 3);
			this.lblRS.Name = "lblRS";
			this.lblRS.Size = new System.Drawing.Size(90, 13);
			this.lblRS.TabIndex = 8;
			this.lblRS.Text = "Расчетный счет:";
			// 
			// txtRKC
			// 
			this.txtRKC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtRKC.Location = new System.Drawing.Point(98, 71);
			this.txtRKC.Name = "txtRKC";
			this.txtRKC.Size = new System.Drawing.Size(343, 20);
			this.txtRKC.TabIndex = 18;
			// 
			// txtKS
			// 
			this.txtKS.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtKS.Location = new System.Drawing.Point(199, 47);
			this.txtKS.MaxLength = 20;
			this.txtKS.Name = "txtKS";
			this.txtKS.Size = new System.Drawing.Size(242, 20);
			this.txtKS.TabIndex = 17;
			// 
			// txtBIK
			// 
			this.txtBIK.Location = new System.Drawing.Point(98, 47);
			this.txtBIK.MaxLength = 9;
			this.txtBIK.Name = "txtBIK";
			this.txtBIK.Size = new System.Drawing.Size(69, 20);
			this.txtBIK.TabIndex = 16;
			// 
			// lRKC
			// 
			this.lRKC.Location = new System.Drawing.Point(1, 71);
			this.lRKC.Name = "lRKC";
			this.lRKC.Size = new System.Drawing.Size(85, 20);
			this.lRKC.TabIndex = 15;
			this.lRKC.Text = "Название РКЦ:";
			this.lRKC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lKS
			// 
			this.lKS.Location = new System.Drawing.Point(170, 47);
			this.lKS.Name = "lKS";
			this.lKS.Size = new System.Drawing.Size(25, 20);
			this.lKS.TabIndex = 14;
			this.lKS.Text = "К/c:";
			this.lKS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lBIK
			// 
			this.lBIK.Location = new System.Drawing.Point(1, 47);
			this.lBIK.Name = "lBIK";
			this.lBIK.Size = new System.Drawing.Size(85, 20);
			this.lBIK.TabIndex = 13;
			this.lBIK.Text = "БИК:";
			this.lBIK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// BankAccountPicker
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.txtRKC);
			this.Controls.Add(this.txtKS);
			this.Controls.Add(this.txtBIK);
			this.Controls.Add(this.lRKC);
			this.Controls.Add(this.lKS);
			this.Controls.Add(this.lBIK);
			this.Controls.Add(this.txtNameBank);
			this.Controls.Add(this.lblNameBank);
			this.Controls.Add(this.txtRS);
			this.Controls.Add(this.lblRS);
			this.Name = "BankAccountPicker";
			this.Size = new System.Drawing.Size(441, 94);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
