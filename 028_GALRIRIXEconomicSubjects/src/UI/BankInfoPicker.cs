/*
 * Edit control for a bank's BIK, correspondent account and RKC name that passes loading, saving,
 * validation and read-only switching on to a BankInfoPickerTool. Its text boxes are private, so
 * the constructor hands them to the tool directly instead of having them bound by name. EditLeft
 * lets a parent line its edit fields up at a given left position.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Common;
namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for BankInfoPicker.
	/// </summary>
	public class BankInfoPicker : System.Windows.Forms.UserControl, IEditLeftLayoutable
	{
		#region Controls

		private System.Windows.Forms.Label lBIK;
		private System.Windows.Forms.Label lKS;
		private System.Windows.Forms.Label lRKC;
		private System.Windows.Forms.TextBox txtBIK;
		private System.Windows.Forms.TextBox txtKS;
		private System.Windows.Forms.TextBox txtRKC;

		#endregion

		private System.ComponentModel.Container components;

		#region Constructor

		public BankInfoPicker()
		{
			// Required for Windows Form Designer support
			this.InitializeComponent();
			// The text boxes must be assigned before InitHandlers, which subscribes to their
			// TextChanged events and would fail on a null field.
			tool = new BankInfoPickerTool();
			tool.BIK = this.txtBIK;
			tool.KS = this.txtKS;
			tool.RKC = this.txtRKC;
			tool.InitHandlers();
		}

		#endregion

		#region DataSet handling Methods

		public void DataLoad( IBankInfo b )
		{
			tool.DataLoad( b );
		}

		public void DataSave( IBankInfo b )
		{
			tool.DataSave( b );
		}

		#endregion

		public BankInfoPickerTool tool;

		/// <summary>
		/// Set-only; passes the flag to the tool, which makes each text box read-only.
		/// </summary>
		public bool ReadOnly
		{
			set
			{
				this.tool.ReadOnly = value;
			}
		}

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

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lBIK = new System.Windows.Forms.Label();
			this.lKS = new System.Windows.Forms.Label();
			this.lRKC = new System.Windows.Forms.Label();
			this.txtBIK = new System.Windows.Forms.TextBox();
			this.txtKS = new System.Windows.Forms.TextBox();
			this.txtRKC = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lBIK
			// 
			this.lBIK.Location = new System.Drawing.Point(0, 4);
			this.lBIK.Name = "lBIK";
			this.lBIK.Size = new System.Drawing.Size(85, 20);
			this.lBIK.TabIndex = 0;
			this.lBIK.Text = "БИК:";
			this.lBIK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lKS
			// 
			this.lKS.Location = new System.Drawing.Point(163, 4);
			this.lKS.Name = "lKS";
			this.lKS.Size = new System.Drawing.Size(25, 20);
			this.lKS.TabIndex = 1;
			this.lKS.Text = "К/c:";
			this.lKS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lRKC
			// 
			this.lRKC.Location = new System.Drawing.Point(0, 28);
			this.lRKC.Name = "lRKC";
			this.lRKC.Size = new System.Drawing.Size(85, 20);
			this.lRKC.TabIndex = 2;
			this.lRKC.Text = "Название РКЦ:";
			this.lRKC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtBIK
			// 
			this.txtBIK.Location = new System.Drawing.Point(91, 4);
			this.txtBIK.MaxLength = 9;
			this.txtBIK.Name = "txtBIK";
			this.txtBIK.Size = new System.Drawing.Size(69, 20);
			this.txtBIK.TabIndex = 3;
			// 
			// txtKS
			// 
			this.txtKS.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtKS.Location = new System.Drawing.Point(192, 4);
			this.txtKS.MaxLength = 20;
			this.txtKS.Name = "txtKS";
			this.txtKS.Size = new System.Drawing.Size(138, 20);
			this.txtKS.TabIndex = 4;
			// 
			// txtRKC
			// 
			this.txtRKC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtRKC.Location = new System.Drawing.Point(91, 28);
			this.txtRKC.Name = "txtRKC";
			this.txtRKC.Size = new System.Drawing.Size(239, 20);
			this.txtRKC.TabIndex = 5;
			// 
			// BankInfoPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(324, 52);
			this.Controls.Add(this.txtRKC);
			this.Controls.Add(this.txtKS);
			this.Controls.Add(this.txtBIK);
			this.Controls.Add(this.lRKC);
			this.Controls.Add(this.lKS);
			this.Controls.Add(this.lBIK);
			this.Name = "BankInfoPicker";
			this.Size = new System.Drawing.Size(330, 52);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		/// <summary>
		/// The RKC box serves as the reference for the edit column. A value of -1, the default,
		/// leaves the layout unchanged; any other value goes with the RKC box to EditLeftLayout to
		/// move the BIK box, the KS label and the KS box and to resize the RKC box.
		/// </summary>
		[DefaultValue(-1)]
			public int EditLeft
		{
			get
			{
				return this.txtRKC.Left;
			}
			set
			{
				if (-1 != value)
				{
					EditLeftLayout.MovePosAfter(this.txtRKC, this.txtBIK, value);
					EditLeftLayout.MovePosAfter(this.txtRKC, this.lKS, value);
					EditLeftLayout.MovePosSizeAfter(this.txtRKC, this.txtKS, value);
					EditLeftLayout.MoveSize(this.txtRKC, value);
				}
			}
		}

		/// <summary>
		/// Checks the BIK and KS formats through the tool; the RKC text is not checked.
		/// </summary>
		public void ValidateControls(ValidationContext m_Validator)
		{
			tool.ValidateControls(m_Validator);
		}
	}
}
