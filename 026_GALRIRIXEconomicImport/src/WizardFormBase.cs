/*
 * Hosts an import wizard control in a Windows form and sets up its buttons, help command and
 * layout. Init creates the wizard through the subclass factory, passes the source file to the
 * file-name step, styles the buttons, builds the form and docks the wizard inside it. The form's
 * size follows the wizard, and closing the form disposes the wizard. Members that reach into the
 * wizard cast it to StepAssemblyBase.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using System.Collections;
using System.Collections.Generic;

using GALRIRIX.BLL;
using GALRIRIX.Common;
using GALRIRIX.Common.UI.Dialogs;

using Xceed.Grid;

namespace GALRIRIX.Economic.Import
{
	public abstract class WizardFormBase : Form
	{
		/// <summary>
		/// Subclass factory for the wizard control; Init calls it before anything dereferences
		/// ucImportWizard.
		/// </summary>
		protected abstract WizardBase CreateImportWizard();

		protected WizardBase ucImportWizard;

		public IList ContragentsAddedAndMerged
		{
			get { return (this.ucImportWizard as StepAssemblyBase).ImportResults; }
		}

		public ImportSettings ImportSettings;
		
		private System.ComponentModel.IContainer components;

		#region Конструкторы и Init

		public WizardFormBase(ImportSettings import_settings) : this(import_settings, true)
		{}

		/// <summary>
		/// When is_init is false, ucImportWizard stays null until Init is called, so Init must run
		/// before the form is shown or any wizard-backed member is used.
		/// </summary>
		public WizardFormBase(ImportSettings import_settings, bool is_init)
		{
			this.ImportSettings = import_settings;
			if (is_init)
				Init();
		}

		/// <summary>
		/// Write-only; forwards the resolver to the wizard, so it works only after Init.
		/// </summary>
		public IResolver m_ConflictResolver
		{
			set { (this.ucImportWizard as StepAssemblyBase).ConflictResolver = value; }
		}

		public void Init()
		{
			this.ucImportWizard = this.CreateImportWizard();

			//передаем путь к выбранному файлу на шаг выбора файла
			Step_FileName.SourceFile = this.ImportSettings.SourceFile;

			Xceed.Grid.Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>";

			addTextToButtons();
			InitializeComponent();
			AddImport(this.ucImportWizard);
			// Help wiring waits for Load; at that point it removes every Click handler registered
			// on the help button so far.
			Load += this.LoadHandler;
		}

		private void LoadHandler(object sender, EventArgs e)
		{
			setButtonHelpWizard();
		}

		private void addTextToButtons()
		{
			this.ucImportWizard.m_ButtonCancel.Font	= new System.Drawing.Font("Times New Roman", 10);
			this.ucImportWizard.m_ButtonHelp.Font	= new System.Drawing.Font("Times New Roman", 10);
			this.ucImportWizard.m_ButtonNext.Font	= new System.Drawing.Font("Times New Roman", 10);
			this.ucImportWizard.m_ButtonBack.Font	= new System.Drawing.Font("Times New Roman", 10);

			this.ucImportWizard.m_ButtonBack.Text	= string.Format("{0} Назад", '←'.ToString());

			this.ucImportWizard.m_ButtonHelp.Visible = ImportSettings.IsButtonHelpVisible;
		}

		private void setButtonHelpWizard()
		{
			// Without a help command, the help button keeps its existing Click handlers.
			if (this.ImportSettings != null && !string.IsNullOrEmpty(this.ImportSettings.CmdButtonHelp))
			{
				RemoveAllEventClick(ucImportWizard.m_ButtonHelp);
				this.ucImportWizard.m_ButtonHelp.Click += new System.EventHandler(startCmdButtonHelp);
			}
		}

		private void startCmdButtonHelp(object sender, System.EventArgs e)
		{
			Process.Start(ImportSettings.CmdButtonHelp);
		}

		/// <summary>
		/// Relies on the private Click key (EventClick in .NET, ClickEvent in Mono) and the Events
		/// list inside WinForms Control, found by reflection.
		/// </summary>
		protected void RemoveAllEventClick(Control control)
		{
			FieldInfo fi1 = typeof(Control).GetField("EventClick", BindingFlags.NonPublic | BindingFlags.Static)
				?? typeof(Control).GetField("ClickEvent", BindingFlags.NonPublic | BindingFlags.Static);
			// The key field is static, so GetValue ignores the instance it is passed.
			Object objVal = fi1.GetValue(control);
			PropertyInfo pi1 = control.GetType().GetProperty("Events", BindingFlags.NonPublic | BindingFlags.Instance);
			EventHandlerList handlerList = (EventHandlerList)pi1.GetValue(control, null);
			// handlerList[objVal] is the combined delegate of all Click subscribers, so one
			// removal detaches them all; with no subscribers it removes null, which changes
			// nothing.
			handlerList.RemoveHandler(objVal, handlerList[objVal]);
		}
				
		void AddImport(WizardBase ucImportWizard)
		{
			this.ucImportWizard.Dock = DockStyle.Fill;
			this.ucImportWizard.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F,
																			FontStyle.Regular,
																			GraphicsUnit.Point,
																			((System.Byte)(204)));
			this.ucImportWizard.Name = "ucImportWizard";
			this.ucImportWizard.Size = new System.Drawing.Size(750, 650);
			this.ucImportWizard.TabIndex = 0;

			// AddImport runs after InitializeComponent, so this replaces the 750x650 client size
			// set there; the form can grow but cannot shrink below the size the wizard computes.
			MinimumSize = Size = (this.ucImportWizard as StepAssemblyBase).CalculateMaxSize();

			Controls.Add(this.ucImportWizard);

			// Shifts are horizontal pixels: the help button moves right 8, the next, back and
			// cancel buttons move left 16, and both description texts move left 13.
			int shiftButton = 8;
			int shiftTextBox = -16;
			
			DockAdapter(this.ucImportWizard.m_ButtonHelp,	shiftButton);
			DockAdapter(this.ucImportWizard.m_ButtonNext,	shiftTextBox);
			DockAdapter(this.ucImportWizard.m_ButtonBack,	shiftTextBox);
			DockAdapter(this.ucImportWizard.m_ButtonCancel, shiftTextBox);

			int shiftTextBoxLeft = -13;

			DockAdapter(this.ucImportWizard.m_StepDescription,		shiftTextBoxLeft);
			DockAdapter(this.ucImportWizard.m_StepSubDescription,	shiftTextBoxLeft);

			this.Text	= this.ImportSettings.TitleWizard;
			Closed		+= this.ClosedHandler;
		}

		/// <summary>
		/// Moves a control along X only; e.g. a button at X=600 with shift -16 ends at X=584.
		/// Docking is not changed.
		/// </summary>
		private void DockAdapter(Control ctrl, int shift)
		{
			ctrl.Location = new Point(ctrl.Location.X + shift, ctrl.Location.Y);
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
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
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// WizardForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(750, 650);
			this.Name = "WizardForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Мастер импорта данных";
			this.ResumeLayout(false);
		}
		#endregion

		private void ClosedHandler(object sender, EventArgs e)
		{
			if (this.ucImportWizard != null)
				this.ucImportWizard.Dispose();
		}
	}
}
