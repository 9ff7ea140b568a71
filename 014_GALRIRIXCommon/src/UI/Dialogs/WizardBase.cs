using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Common.UI.Dialogs
{
	/// <summary>
	/// One page of a wizard: its panel, the title and description shown above it, whether Back is
	/// allowed on it and the text of the Next button (null keeps the default).
	/// </summary>
	public class WizardStep
	{
		public Panel Panel;
		public string Title;
		public string Description;
		public bool IsBackAllowed;
		public string NextButtonText;

		public WizardStep(Panel panel, string title, string description)
			: this(panel, title, description, true, null) { }

		public WizardStep(Panel panel, string title, string description, bool isBackAllowed)
			: this(panel, title, description, isBackAllowed, null) { }

		public WizardStep(Panel panel, string title, string description, bool isBackAllowed, string nextButtonText)
		{
			Panel = panel;
			Title = title;
			Description = description;
			IsBackAllowed = isBackAllowed;
			NextButtonText = nextButtonText;
		}
	}

	/// <summary>
	/// Wizard control: shows one step panel at a time between a header with the step's title and
	/// a row of Back, Next, Cancel and Help buttons. Subclasses decide the order of the steps in
	/// GetNextStep and GetPreviousStep; the only direct children are panels.
	/// </summary>
	public class WizardBase : UserControl
	{
		public Button m_ButtonBack;
		public Button m_ButtonNext;
		public Button m_ButtonCancel;
		public Button m_ButtonHelp;
		public Label m_StepDescription;
		public Label m_StepSubDescription;

		private const string DefaultNextText = "Далее";
		private Panel m_Header;
		private Panel m_Footer;
		private WizardStep[] m_Steps = new WizardStep[0];
		private int m_CurrentStep = -1;

		public WizardBase()
		{
			m_Header = new Panel() { Dock = DockStyle.Top, Height = 48 };
			m_StepDescription = new Label() { Location = new Point(16, 6), AutoSize = true, Font = new Font(Font, FontStyle.Bold) };
			m_StepSubDescription = new Label() { Location = new Point(16, 26), AutoSize = true };
			m_Header.Controls.Add(m_StepDescription);
			m_Header.Controls.Add(m_StepSubDescription);

			m_Footer = new Panel() { Dock = DockStyle.Bottom, Height = 40 };
			m_ButtonHelp = new Button() { Text = "Справка", Location = new Point(8, 8), Size = new Size(90, 24), Anchor = AnchorStyles.Left | AnchorStyles.Bottom };
			m_ButtonBack = new Button() { Text = "Назад", Size = new Size(90, 24), Anchor = AnchorStyles.Right | AnchorStyles.Bottom };
			m_ButtonNext = new Button() { Text = DefaultNextText, Size = new Size(90, 24), Anchor = AnchorStyles.Right | AnchorStyles.Bottom };
			m_ButtonCancel = new Button() { Text = "Отмена", Size = new Size(90, 24), Anchor = AnchorStyles.Right | AnchorStyles.Bottom };
			m_Footer.Controls.AddRange(new Control[] { m_ButtonHelp, m_ButtonBack, m_ButtonNext, m_ButtonCancel });
			m_Footer.Layout += delegate
			{
				m_ButtonCancel.Location = new Point(m_Footer.Width - 98, 8);
				m_ButtonNext.Location = new Point(m_Footer.Width - 196, 8);
				m_ButtonBack.Location = new Point(m_Footer.Width - 294, 8);
			};

			Controls.Add(m_Header);
			Controls.Add(m_Footer);

			m_ButtonNext.Click += delegate { GoNext(); };
			m_ButtonBack.Click += delegate { GoBack(); };
		}

		/// <summary>
		/// Index of the step shown, -1 before StartWizard.
		/// </summary>
		public int CurrentStep
		{
			get { return m_CurrentStep; }
		}

		protected void ConfigureWizard(WizardStep[] steps)
		{
			foreach (WizardStep step in m_Steps)
				Controls.Remove(step.Panel);
			m_Steps = steps;
			foreach (WizardStep step in m_Steps)
			{
				step.Panel.Dock = DockStyle.Fill;
				step.Panel.Visible = false;
				Controls.Add(step.Panel);
				step.Panel.BringToFront();
			}
		}

		/// <summary>
		/// Shows the step GetNextStep gives for the start (-1).
		/// </summary>
		protected void StartWizard()
		{
			m_CurrentStep = -1;
			ShowStep(GetNextStep(-1));
		}

		protected virtual int GetNextStep(int currentStep)
		{
			return currentStep + 1;
		}

		protected virtual int GetPreviousStep(int currentStep)
		{
			return currentStep - 1;
		}

		protected virtual bool ValidateTransition(int currentStep, int nextStep)
		{
			return true;
		}

		private void GoNext()
		{
			int current = m_CurrentStep;
			int next = GetNextStep(current);
			// The step may have been changed while GetNextStep ran (StartWizard, a nested click).
			if (m_CurrentStep == current && ValidateTransition(current, next))
				ShowStep(next);
		}

		private void GoBack()
		{
			int current = m_CurrentStep;
			int previous = GetPreviousStep(current);
			if (m_CurrentStep == current && ValidateTransition(current, previous))
				ShowStep(previous);
		}

		/// <summary>
		/// An index outside the configured steps leaves the panels as they are.
		/// </summary>
		private void ShowStep(int index)
		{
			if (index < 0 || index >= m_Steps.Length) return;
			m_CurrentStep = index;
			WizardStep step = m_Steps[index];
			for (int i = 0; i < m_Steps.Length; i++)
				m_Steps[i].Panel.Visible = (i == index);
			m_StepDescription.Text = step.Title;
			m_StepSubDescription.Text = step.Description;
			m_ButtonNext.Text = step.NextButtonText ?? DefaultNextText;
			m_ButtonBack.Enabled = step.IsBackAllowed;
		}

		/// <summary>
		/// Ends the wizard with the given result: the form that hosts it is closed.
		/// </summary>
		protected void CloseWizard(DialogResult result)
		{
			Form form = FindForm();
			if (form != null)
			{
				form.DialogResult = result;
				form.Close();
			}
		}
	}
}
