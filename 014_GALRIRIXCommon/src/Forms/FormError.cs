/*
 * A dialog that reports an exception. On load it logs the exception through log4net, shows its
 * message and inner message, and fills a details box with the time, the full exception text and
 * the app, OS and CLR versions. The exception constructors shrink the form to the top panel, and
 * the details toggle grows and shrinks it by a fixed amount. A screenshot of the process's main
 * window can be saved as JPEG and is also put on the clipboard; its button is hidden at load, so
 * Ctrl+Z is the way to reach it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing.Imaging;
using GALRIRIX.Common;
using log4net;

namespace GALRIRIX.Common.Forms
{
	public class FormError : System.Windows.Forms.Form
	{
		private Button btnClose;
		private Label lblMessage;
		private Label lblErrMessage;
		private Panel pnlMain;
		/// <summary>
		/// When true, the screenshot dialog uses an English title and filter.
		/// </summary>
		private bool IsEnglish = false;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set by the two exception constructors and read on load.
		/// </summary>
		private Exception m_Exception;
		private CheckBox chkDetails;
		private Panel pnlDetail;
		private TextBox txtDetail;
		private PictureBox PictureBox1;
		private Label lblInnerMsg;
		private Button buttonScreenCapture;
		private ILog logger = log4net.LogManager.GetLogger(typeof(FormError));

		public FormError()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public FormError(Exception exception):this()
		{
			m_Exception = exception;
			Text = "Ошибка ― "+Application.ProductName;
			// Leaves the client height equal to the top padding plus pnlMain: 427 − (427 − 8 −
			// 128) = 136, so the details panel gets no room until chkDetails is checked.
			Height = Height - (ClientSize.Height - 8 - pnlMain.Height);
		}
		public FormError(Exception exception, bool isEnglish)
			: this()
		{
			// English captions replace the Russian ones set in InitializeComponent.
			this.IsEnglish = isEnglish;
			lblErrMessage.Text = "The application throw an exception.";
			chkDetails.Text = "Detail";
			buttonScreenCapture.Text = "Screen shot";
			btnClose.Text = "Continue";
			m_Exception = exception;
			Text = "Error ― " + Application.ProductName;
			Height = Height - (ClientSize.Height - 8 - pnlMain.Height);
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormError));
			this.pnlMain = new System.Windows.Forms.Panel();
			this.lblInnerMsg = new System.Windows.Forms.Label();
			this.PictureBox1 = new System.Windows.Forms.PictureBox();
			this.lblMessage = new System.Windows.Forms.Label();
			this.chkDetails = new System.Windows.Forms.CheckBox();
			this.lblErrMessage = new System.Windows.Forms.Label();
			this.btnClose = new System.Windows.Forms.Button();
			this.pnlDetail = new System.Windows.Forms.Panel();
			this.txtDetail = new System.Windows.Forms.TextBox();
			this.buttonScreenCapture = new System.Windows.Forms.Button();
			this.pnlMain.SuspendLayout();
			this.pnlDetail.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.buttonScreenCapture);
			this.pnlMain.Controls.Add(this.lblInnerMsg);
			this.pnlMain.Controls.Add(this.PictureBox1);
			this.pnlMain.Controls.Add(this.lblMessage);
			this.pnlMain.Controls.Add(this.chkDetails);
			this.pnlMain.Controls.Add(this.lblErrMessage);
			this.pnlMain.Controls.Add(this.btnClose);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlMain.Location = new System.Drawing.Point(8, 8);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(550, 128);
			this.pnlMain.TabIndex = 0;
			// 
			// lblInnerMsg
			// 
			this.lblInnerMsg.BackColor = System.Drawing.SystemColors.Control;
			this.lblInnerMsg.Location = new System.Drawing.Point(72, 56);
			this.lblInnerMsg.Name = "lblInnerMsg";
			this.lblInnerMsg.Size = new System.Drawing.Size(470, 36);
			this.lblInnerMsg.TabIndex = 5;
			this.lblInnerMsg.UseMnemonic = false;
			// 
			// PictureBox1
			// 
			this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
			this.PictureBox1.Location = new System.Drawing.Point(10, 8);
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.Size = new System.Drawing.Size(38, 32);
			this.PictureBox1.TabIndex = 4;
			this.PictureBox1.TabStop = false;
			// 
			// lblMessage
			// 
			this.lblMessage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblMessage.Location = new System.Drawing.Point(72, 24);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(470, 32);
			this.lblMessage.TabIndex = 3;
			this.lblMessage.Text = "[Описание ошибки]";
			this.lblMessage.UseMnemonic = false;
			// 
			// chkDetails
			// 
			this.chkDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.chkDetails.Appearance = System.Windows.Forms.Appearance.Button;
			this.chkDetails.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chkDetails.Location = new System.Drawing.Point(0, 96);
			this.chkDetails.Name = "chkDetails";
			this.chkDetails.Size = new System.Drawing.Size(120, 24);
			this.chkDetails.TabIndex = 2;
			this.chkDetails.Text = "Подробнее";
			this.chkDetails.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.chkDetails.CheckedChanged += new System.EventHandler(this.chkDetails_CheckedChanged);
			// 
			// lblErrMessage
			// 
			this.lblErrMessage.AutoSize = true;
			this.lblErrMessage.Location = new System.Drawing.Point(72, 4);
			this.lblErrMessage.Name = "Label1";
			this.lblErrMessage.Size = new System.Drawing.Size(177, 17);
			this.lblErrMessage.TabIndex = 1;
			this.lblErrMessage.Text = "В приложении возникла ошибка.";
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnClose.Location = new System.Drawing.Point(427, 96);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(120, 24);
			this.btnClose.TabIndex = 0;
			this.btnClose.Text = "Продолжить";
			// 
			// pnlDetail
			// 
			this.pnlDetail.Controls.Add(this.txtDetail);
			this.pnlDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlDetail.DockPadding.Bottom = 8;
			this.pnlDetail.DockPadding.Top = 8;
			this.pnlDetail.Location = new System.Drawing.Point(8, 136);
			this.pnlDetail.Name = "pnlDetail";
			this.pnlDetail.Size = new System.Drawing.Size(550, 283);
			this.pnlDetail.TabIndex = 1;
			// 
			// txtDetail
			// 
			this.txtDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtDetail.Location = new System.Drawing.Point(0, 8);
			this.txtDetail.Multiline = true;
			this.txtDetail.Name = "txtDetail";
			this.txtDetail.ReadOnly = true;
			this.txtDetail.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtDetail.Size = new System.Drawing.Size(550, 267);
			this.txtDetail.TabIndex = 1;
			this.txtDetail.Text = "";
			this.txtDetail.WordWrap = false;
			// 
			// buttonScreenCapture
			// 
			this.buttonScreenCapture.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.buttonScreenCapture.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonScreenCapture.Location = new System.Drawing.Point(136, 96);
			this.buttonScreenCapture.Name = "buttonScreenCapture";
			this.buttonScreenCapture.Size = new System.Drawing.Size(120, 24);
			this.buttonScreenCapture.TabIndex = 6;
			this.buttonScreenCapture.Text = "Снимок экрана";
			this.buttonScreenCapture.Click += new System.EventHandler(this.buttonScreenCapture_Click);
			// 
			// FormError
			// 
			this.AcceptButton = this.btnClose;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(566, 427);
			this.Controls.Add(this.pnlDetail);
			this.Controls.Add(this.pnlMain);
			this.DockPadding.All = 8;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormError";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Ошибка";
			this.Load += new System.EventHandler(this.FormError_Load);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FormError_KeyUp);
			this.pnlMain.ResumeLayout(false);
			this.pnlDetail.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void FormError_Load(object sender, EventArgs e)
		{
			// With the button hidden, the Ctrl+Z handler is the route to a screenshot.
			this.buttonScreenCapture.Visible = false;
			logger.Error(m_Exception.Message, m_Exception);
			lblMessage.Text = m_Exception.Message;
			if (m_Exception.InnerException != null)
				this.lblInnerMsg.Text = m_Exception.InnerException.Message;
			txtDetail.Text += string.Format("{0}\r\n{1}\r\n", DateTime.Now, m_Exception.ToString());
			// An inner TargetInvocationException adds its full text to the inner-message label.
			if (m_Exception.InnerException is System.Reflection.TargetInvocationException)
			{
				System.Reflection.TargetInvocationException targetInvocationException = (System.Reflection.TargetInvocationException)m_Exception.InnerException;
				if (targetInvocationException.InnerException != null)
					this.lblInnerMsg.Text += string.Format("\r\n{0}\r\n\r\n", targetInvocationException.ToString());
			}
			txtDetail.Text += string.Format("App: {0} {1}\r\nOS:  {2}\r\nCLR: {3}", 
				Application.ProductName,
				Application.ProductVersion,
				Environment.OSVersion.ToString(),
				Environment.Version.ToString()
			);
			GALRIRIX.Common.WinAPI.MessageBeep(-1);
		}

		private void chkDetails_CheckedChanged(object sender, EventArgs e)
		{
			// Adds or removes 2 × 128 = 256 pixels, so unchecking restores the height set by the
			// constructor.
			Height = Height + (chkDetails.Checked ? 2 * pnlMain.Height : -2 * pnlMain.Height);
		}

		private void buttonScreenCapture_Click(object sender, EventArgs e)
		{
			try
			{
				// Captures the process's main window, which need not be this dialog.
				IntPtr wHandle = System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle;
				Image img = ScreenCapture.CaptureWindow(wHandle);
				SaveFileDialog saveDlg = new SaveFileDialog();
				saveDlg.DefaultExt = "ScreenCapture.jpg";
				saveDlg.FileName = "ScreenCapture.jpg";
				saveDlg.Filter = "Файлы в формате JPG|*.jpg";
				if (this.IsEnglish)
					saveDlg.Filter = "Files in a format JPG|*.jpg";
				saveDlg.OverwritePrompt = true;
				saveDlg.RestoreDirectory = true;
				saveDlg.Title = "Сохранить образ окна программы";
				if (this.IsEnglish)
					saveDlg.Title = "Save the image window";
				if (saveDlg.ShowDialog(this) == DialogResult.OK)
					img.Save(saveDlg.FileName, ImageFormat.Jpeg);
				// The image goes to the clipboard whether or not the file dialog was confirmed.
				System.Windows.Forms.Clipboard.SetDataObject(img);
			}
			catch (Exception ex)
			{
				// Failures are only logged, so the dialog stays open.
				logger.Error(ex);
			}
		}

		private void FormError_KeyUp(object sender, KeyEventArgs e)
		{
			// KeyPreview is on, so this sees Ctrl+Z even when a child control has focus.
			if (e.Control && e.KeyCode == Keys.Z)
			{
				buttonScreenCapture_Click(this.buttonScreenCapture, EventArgs.Empty);
			}
		}
	}
}
