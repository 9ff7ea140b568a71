using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for MinimumBank.
	/// </summary>
	public class MinimumBank : System.Windows.Forms.UserControl
	{
		private LegalNamePicker legalNamePicker;
		private BankInfoPicker bankInfoPicker;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		public MinimumBank()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// The designer shows the picker with isToVisible true; it is switched off here, after
			// InitializeComponent, so the runtime value wins.
			legalNamePicker.isToVisible = false;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region ReadOnly
		/// <summary>
		/// Write-only: sets both pickers together, so the editor has no way to read the current
		/// state back.
		/// </summary>
		public bool ReadOnly {
			set{
				legalNamePicker.ReadOnly = value;
				bankInfoPicker.ReadOnly = value;
			}
		}
		#endregion

		#region Manipulation
		public void DataLoad(IBank bank){
			// The bank is loaded as a legal person for the name picker.
			legalNamePicker.DataLoad(bank);
			bankInfoPicker.DataLoad(bank.BankInfo);
		}
		/// <summary>
		/// Writes both pickers back into the same bank object; bank.BankInfo must be non-null.
		/// </summary>
		public void DataSave(IBank bank){
			legalNamePicker.DataSave(bank);
			bankInfoPicker.DataSave(bank.BankInfo);
		}
		#endregion
		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.legalNamePicker = new LegalNamePicker();
			this.bankInfoPicker = new BankInfoPicker();
			this.SuspendLayout();
			// 
			// legalNamePicker
			// 
			this.legalNamePicker.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))));
			this.legalNamePicker.AutoScroll = true;
			this.legalNamePicker.isToVisible = true;
			this.legalNamePicker.Location = new System.Drawing.Point(8, 8);
			this.legalNamePicker.Name = "legalNamePicker";
			this.legalNamePicker.Size = new System.Drawing.Size(324, 72);
			this.legalNamePicker.TabIndex = 0;
			// 
			// bankInfoPicker
			// 
			this.bankInfoPicker.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))));
			this.bankInfoPicker.AutoScroll = true;
			this.bankInfoPicker.AutoScrollMinSize = new System.Drawing.Size(324, 52);
			this.bankInfoPicker.EditLeft = 91;
			this.bankInfoPicker.Location = new System.Drawing.Point(8, 72);
			this.bankInfoPicker.Name = "bankInfoPicker";
			this.bankInfoPicker.Size = new System.Drawing.Size(324, 52);
			this.bankInfoPicker.TabIndex = 1;
			this.bankInfoPicker.Load += new System.EventHandler(this.OnLoad);
			// 
			// MinimumBank
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(336, 128);
			this.Controls.Add(this.bankInfoPicker);
			this.Controls.Add(this.legalNamePicker);
			this.Name = "MinimumBank";
			this.Size = new System.Drawing.Size(336, 128);
			this.ResumeLayout(false);

		}
		#endregion

		private void OnLoad(object sender, EventArgs e)
		{
		
		}
	}
}
