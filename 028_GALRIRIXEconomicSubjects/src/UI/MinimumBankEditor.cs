/*
 * Modal dialog that wraps a MinimumBank control with OK and Cancel buttons. DataLoad, DataSave and
 * ReadOnly are passed straight to that control. Both buttons set DialogResult directly, so the
 * dialog closes without any validation. The caller loads a bank, shows the dialog, and calls
 * DataSave only if the result is OK.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for MinimumBankEditor.
	/// </summary>
	public class MinimumBankEditor : System.Windows.Forms.Form
	{
		private MinimumBank mnBank;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public MinimumBankEditor()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Manipulation
		/// <summary>
		/// Loads the bank into the wrapped MinimumBank control without reading any of its fields
		/// here.
		/// </summary>
		public void DataLoad(IBank bank){
			mnBank.DataLoad(bank);
		}
		public void DataSave(IBank bank){
			mnBank.DataSave(bank);
		}
		#endregion
		#region ReadOnly
		/// <summary>
		/// Write-only; setting it switches the wrapped pickers between editable and read-only.
		/// </summary>
		public bool ReadOnly{
			set{
				mnBank.ReadOnly = value;
			}
		}
		#endregion


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mnBank = new MinimumBank();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// minimumBank
			// 
			this.mnBank.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.mnBank.AutoScroll = true;
			this.mnBank.AutoScrollMinSize = new System.Drawing.Size(336, 128);
			this.mnBank.Location = new System.Drawing.Point(0, 0);
			this.mnBank.Name = "minimumBank";
			this.mnBank.Size = new System.Drawing.Size(336, 128);
			this.mnBank.TabIndex = 0;
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(176, 136);
			this.btnOk.Name = "btnOk";
			this.btnOk.TabIndex = 1;
			this.btnOk.Text = "ОК";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(256, 136);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Отмена";
			// 
			// MinimumBankEditor
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(344, 165);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.mnBank);
			this.MinimumSize = new System.Drawing.Size(352, 192);
			this.Name = "MinimumBankEditor";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Банк";
			this.ResumeLayout(false);

		}
		#endregion

	}
}
