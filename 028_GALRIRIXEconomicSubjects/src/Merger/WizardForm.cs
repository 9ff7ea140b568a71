/*
 * Hosts ImportWizardUC in a form. One constructor gives the full flow with source selection, and
 * the other gives the flow for a ready importer. After the control is configured, the form sizes
 * itself from the control's panel sizes and nudges the wizard buttons and step labels sideways.
 */
namespace GALRIRIX.Economic.Subjects.Merger
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using GALRIRIX.Economic.Subjects;
	using GALRIRIX.Economic.Subjects.Mock;

	public class WizardForm : System.Windows.Forms.Form
	{
		private ImportWizardUC uc;
		private System.ComponentModel.Container components = null;

		public WizardForm(IHome Home, GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker checker)
		{
			uc = new ImportWizardUC();
			InitializeComponent();
			uc.SetHome(Home, checker);
			_InitializeComponent();
		}
		public WizardForm(IHome Home, GALRIRIX.Economic.Import.AbstractImporterBase process, GALRIRIX.Economic.Subjects.Smart.LengthFieldsChecker checker)
		{
			// SetHome builds the wrapped home that the supplied importer will run alongside.
			uc = ImportWizardUC.CreateWithoutChoosingSource();
			uc.SetHome(Home, checker);
			uc.SetProcess(process);
			InitializeComponent();
			_InitializeComponent();
		}
		private void Shift(Control ctrl, int shift)
		{
			// Only the horizontal position changes; the vertical position is kept.
			ctrl.Location = new Point(ctrl.Location.X + shift, ctrl.Location.Y);
		}
		private void _InitializeComponent()
		{
			//
			// ucImportWizard
			//
			uc.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Top)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right;
			this.uc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			uc.Location = new System.Drawing.Point(0, 0);
			uc.Name = "ucImportWizard";
			uc.Size = new System.Drawing.Size(528, 440);
			uc.TabIndex = 0;
			//
			//this
			//
			this.Size = uc.CalculateMaxSize();
			this.Controls.Add(uc);
			this.MinimumSize = Size = uc.CalculateMaxSize();
			// 
			// Shift many controls
			// 
			Shift(uc.m_ButtonHelp, 8);
			Shift(uc.m_ButtonNext, -16);
			Shift(uc.m_ButtonBack, -16);
			Shift(uc.m_ButtonCancel, -16);
			//
			Shift(uc.m_StepDescription, -9);
			Shift(uc.m_StepSubDescription, -9);
		}
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WizardForm));
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(542, 366);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "WizardForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "Импорт контрагентов";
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
	}
}
