/*
 * Wraps one progress control in a resizable window that the control fills. The constructor gives
 * the process to the control and shows its close button, ShowInfoMessages passes straight through,
 * and the window's Closing event is forwarded to the control.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Hosts one UCProgress bound to a process; closing the form stops the process at its next
	/// progress poll.
	/// </summary>
	public class FormProgress: Form
	{
		private UCProgress ucImportShow1;
		private void InitializeComponent()
		{
			this.ucImportShow1 = new GALRIRIX.Common.UCProgress();
			this.SuspendLayout();
			// 
			// ucImportShow1
			// 
			this.ucImportShow1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.ucImportShow1.AutoScroll = true;
			this.ucImportShow1.AutoScrollMinSize = new System.Drawing.Size(502, 192);
			this.ucImportShow1.Location = new System.Drawing.Point(6, 9);
			this.ucImportShow1.Name = "ucImportShow1";
			this.ucImportShow1.Size = new System.Drawing.Size(502, 347);
			this.ucImportShow1.TabIndex = 1;
			// 
			// FormProgress
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(516, 366);
			this.Controls.Add(this.ucImportShow1);
			this.MinimumSize = new System.Drawing.Size(524, 248);
			this.Name = "FormProgress";
			this.Text = "Импорт\\экспорт данных";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormProgress_Closing);
			this.ResumeLayout(false);

		}
		public FormProgress(LongProcess process)
		{
			this.InitializeComponent();
			// SetProcess needs the control built by InitializeComponent. The worker thread only
			// starts later, when the control loads.
			ucImportShow1.SetProcess(process);
			ucImportShow1.ShowCloseButton();
		}
		public bool ShowInfoMessages
		{
			get
			{
				return ucImportShow1.ShowInfoMessages;
			}
			set
			{
				ucImportShow1.ShowInfoMessages = value;
			}
		}
		private void FormProgress_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			ucImportShow1.FormProgress_Closing(sender, e) ;
		}
	}
}
