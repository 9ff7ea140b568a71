/*
 * Hosts a progress control in a panel that fills the 600 by 420 view; both are public, so code
 * holding this step can reach the progress display directly.
 */
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Import
{
	public class Step_ImportProcess : UserControl
	{
		public System.Windows.Forms.Panel pnl;
		public GALRIRIX.Common.UCProgress ucImportProcess;
		private System.ComponentModel.Container components = null;
		public bool WasLoaded = true;

		public Step_ImportProcess()
		{
			InitializeComponent();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.ucImportProcess = new GALRIRIX.Common.UCProgress();
			this.pnl = new System.Windows.Forms.Panel();
			this.pnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// ucImportProcess
			// 
			this.ucImportProcess.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.ucImportProcess.AutoScroll = true;
			this.ucImportProcess.AutoScrollMinSize = new System.Drawing.Size(500, 192);
			this.ucImportProcess.Location = new System.Drawing.Point(0, 0);
			this.ucImportProcess.Name = "ucImportProcess";
			this.ucImportProcess.Size = new System.Drawing.Size(600, 420);
			this.ucImportProcess.TabIndex = 0;
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.pnl.Controls.Add(this.ucImportProcess);
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 420);
			this.pnl.TabIndex = 0;
			// 
			// Step_ImportProcess
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_ImportProcess";
			this.Size = new System.Drawing.Size(600, 420);
			this.pnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
