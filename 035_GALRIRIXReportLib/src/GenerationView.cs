using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for GenerationView.
	/// </summary>
	public class GenerationView: System.Windows.Forms.Form {
	//==============================
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components = null;

		public GenerationView(IGenerationController controller) {
			// Required for Windows Form Designer support
			InitializeComponent();

			// The controller raises these events on its worker thread; once the dialog has its
			// window, the handlers below hand themselves on to the dialog's own thread
			// (_OnWindowThread), since under Mono a control touched from the worker repaints there,
			// alongside the dialog's own painting.
			controller.GenerationInit += new GenerationEventHandler(_OnGenerationInit);
			controller.GenerationUpdate += new GenerationEventHandler(_OnGenerationUpdate);
			controller.GenerationStep += new EventHandler(_OnGenerationStep);
			controller.GenerationFinish += new EventHandler(_OnGenerationFinish);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if(disposing) {
				if (components != null) {
 					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			// 
			this.progressBar.Location = new System.Drawing.Point(8, 8);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(392, 24);
			this.progressBar.TabIndex = 0;
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(320, 40);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			// 
			// GenerationView
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(408, 70);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.progressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MinimizeBox = false;
			this.Name = "GenerationView";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Генерация документа";
			this.ResumeLayout(false);
		}
		#endregion
		
	//------ EventHandlers
		private bool _OnWindowThread(Delegate handler, object sender, EventArgs e) {
			if (!InvokeRequired) return false;
			BeginInvoke(handler, sender, e);
			return true;
		}

		private void _OnGenerationInit(object sender, GenerationEventArgs e) {
			if (_OnWindowThread(new GenerationEventHandler(_OnGenerationInit), sender, e)) return;
			progressBar.Maximum = e.Count;
			progressBar.Step = 1;
			progressBar.Value = 0;
		}

		private void _OnGenerationUpdate(object sender, GenerationEventArgs e) {
			if (_OnWindowThread(new GenerationEventHandler(_OnGenerationUpdate), sender, e)) return;
			// Steps added during generation grow the bar's maximum instead of resetting its value.
			progressBar.Maximum += e.Count;
		}
		
		private void _OnGenerationStep(object sender, EventArgs e) {
			if (_OnWindowThread(new EventHandler(_OnGenerationStep), sender, e)) return;
			// Guarded so extra steps beyond the registered total cannot set Value above Maximum,
			// which would throw.
			if (progressBar.Value < progressBar.Maximum) 
				progressBar.Value += 1;
		}

		private volatile bool _finished;

		private void _OnGenerationFinish(object sender, EventArgs e) {
			// Closing with OK separates a normal end from Cancel, so Generate does not abort.
			// A generation that ends before the dialog is up leaves the closing to OnShown
			// (closing a form with no window yet disposes it, and ShowDialog then throws).
			_finished = true;
			if (!IsHandleCreated || _OnWindowThread(new EventHandler(_OnGenerationFinish), sender, e)) return;
			DialogResult = DialogResult.OK;
			Close();
		}

		protected override void OnShown(EventArgs e) {
			base.OnShown(e);
			if (_finished) { DialogResult = DialogResult.OK; Close(); }
		}
 	}
}
