using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Common.UI.Dialogs
{
	/// <summary>
	/// Opens a dialog from a hidden helper form so that its owner is set in a safe context.
	/// </summary>
	public class SafeDialog: Form  //This is a wrapper for form that has assignment of Owner in OnLoad event,
	{
		private CommonDialog  StdDialog;
		private Form          StdForm;
		private IWin32Window  StdWin;
		private  System.Windows.Forms.Timer  Timer;

		/// <summary>
		/// The helper form is 1x1 pixel, fully transparent and kept off the taskbar, so only the
		/// real dialog is seen.
		/// </summary>
		private SafeDialog(CommonDialog std_form) 
		{
			// create from standard Dialog box
			this.StdDialog = std_form;
			this.Size = new Size(1,1);
			this.Visible = false;
			this.ShowInTaskbar = false;
			this.Opacity = 0.0;
		}
		private SafeDialog(Form std_form, IWin32Window win) 
		{ 
			// create from custom Form
			StdForm = std_form;
			StdWin  = win;
			this.Size = new Size(1,1);
			this.Visible = false;
			this.ShowInTaskbar = false;
			this.Opacity = 0.0;
		}

		public static DialogResult Show(IWin32Window win, Form std_form)
		// function to create & open a dialog box 
		//in a safe context due to setting of Owner/Parent property
		{
			SafeDialog dlg = new SafeDialog(std_form, win); 
			// Runs modally on the caller's window. The real dialog opens from the timer once this
			// form has loaded.
			return dlg.ShowDialog(win);
		}
		public static DialogResult Show(IWin32Window win, CommonDialog std_form)
			// function to create & open a dialog box 
			//in a safe context due to setting of Owner/Parent property
		{
			SafeDialog dlg = new SafeDialog(std_form); 
			return dlg.ShowDialog(win);
		}

		private void Timer_Tick(object myObject, EventArgs  myEventArgs) 
		{
			Timer.Stop();           
			if(StdDialog != null) 
			{
				// Timer restarts after the dialog returns, and the next tick finds nothing left to
				// show and closes the helper form. Its result is the dialog's result.
				this.DialogResult = StdDialog.ShowDialog(this);
				StdDialog = null;
				Timer.Start();
			}
			else if(StdForm != null) 
			{
				this.DialogResult = StdForm.ShowDialog(StdWin);
				StdForm = null;
				Timer.Start();
			}
			else 
			{
				Timer = null;
				Close();
			}
		}

		protected override void OnLoad(EventArgs e) 
		{
			Timer          = new System.Windows.Forms.Timer();
			// A 1 ms interval defers showing the dialog until the message loop runs after load.
			Timer.Interval = 1;
			Timer.Tick    += new EventHandler(this.Timer_Tick);
			Timer.Start();      
		}
	}
}
