/*
 * Drives a two-page import wizard: an import-progress page, then a conflicts page, with the base
 * wizard calling GetNextStep for each move. The constructor hooks the progress control's start and
 * stop events, registers the pages, builds the working Home from the given home and length
 * checker, and then starts the wizard. Leaving Start copies the duplicate options into the Home
 * and hands the importer to the progress control. When the import ends, the wizard closes at once
 * if no conflicts were recorded; otherwise it shows them, and Finish applies them to the original
 * home.
 */
using System;
using System.Drawing;
using GALRIRIX.Common;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Merger;
using GALRIRIX.Common.UI.Dialogs;
using GALRIRIX.Economic.Subjects.Smart;
using Xceed.Grid;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class StepAssembly_ExternalProcess : WizardBase
    {
        /// <summary>
        /// Start (-1) comes before ImportProces (0), the first page registered in ConfigureWizard,
        /// and Close (2) lies past the two registered pages.
        /// </summary>
        protected enum Step
        {
            Start = -1,
            ImportProces = 0,
            Conflicts = 1,
            Close = 2
        };

        protected string NextButtonText = string.Format("Далее {0}", '\u2192');
        protected string FinishButtonText = "Завершить";

        protected IHome m_OrigHome;
        protected Home m_Home;

        /// <summary>
        /// Kept when the caller passes null settings.
        /// </summary>
        protected Settings m_Settings = new Settings();

        public Smart.LengthFieldsChecker m_FieldsChecker;

		protected AbstractImporterBase m_ImportProcess;

        private Step_ImportProcess stepImportRun = new Step_ImportProcess();
        private Step_Conflicts stepConflicts = new Step_Conflicts();


        #region Constructors
        public StepAssembly_ExternalProcess(
            AbstractImporterBase process,
			Settings settings,
			IHome Home,
            Smart.LengthFieldsChecker checker)
        {
			if (settings != null)
                m_Settings = settings;
			m_ImportProcess = process;
            stepImportRun.ucImportProcess.m_StartEvent += new GALRIRIX.Common.UCProgress.StartHandler(ucImportProcess_m_StartEvent);
            stepImportRun.ucImportProcess.m_StopEvent += new GALRIRIX.Common.UCProgress.StopHandler(ucImportProcess_m_StopEvent);
            ConfigureWizard();
            // Must come after the settings are assigned and before StartWizard, because
            // Next_FromStart uses m_Home.
            SetHome(Home, checker);
            m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
            m_ButtonBack.Visible = false;

            StartWizard();
        }
        #endregion


        #region Wizard steps configuration and execution

		/// <summary>
		/// Настройка свойств шагов мастера под конкретную задачу
		/// </summary>
		private void ConfigureWizard()
		{
            WizardStep[] steps = new WizardStep[]
			{
                new WizardStep(stepImportRun.pnl,"Импорт данных","Процесс импорта данных", false,NextButtonText),
                new WizardStep(stepConflicts.pnl,"Обнаруженные конфликты импорта","",false, FinishButtonText)
            };

			ConfigureWizard(steps);
		}

		/// <summary>
		/// The base class works with plain ints, so the Step values must match the page order given
		/// in ConfigureWizard.
		/// </summary>
		protected override int GetNextStep(int currentStep)
		{
			return (int)DoNextStep((Step)currentStep);
		}

         protected override bool ValidateTransition(int currentStep, int nextStep)
        {
            // Any transition to the same step is rejected.
            return (currentStep != nextStep);
        }

        private Step DoNextStep(Step currentStep)
        {
            switch (currentStep)
            {
                case Step.Start:
                    return Next_FromStart();
                case Step.ImportProces:
                    return Next_ForFinishedImportProcess();
                case Step.Conflicts:
                    return ApplyResolvedConflicts();
                default:
                    return Step.Start;
            }
        }

        private Step Next_FromStart()
        {
            m_ButtonBack.Visible = false;
            m_ButtonNext.Text = NextButtonText;

             m_Home.CheckForDuplicates = !m_Settings.options.OptDoNotCheckDuplicates.Checked;
            OrigHome.UseInitialForDuplicates = (m_Settings.options as Options).OptUseInitialForDuplicates.Checked;
            stepImportRun.ucImportProcess.SetProcess(m_ImportProcess);
            stepImportRun.ucImportProcess.ShowInfoMessages = m_Settings.options.OptVerboseOutput.Checked;

            return Step.ImportProces;
        }

        protected Step Next_ForFinishedImportProcess()
        {
            // The conflicts are the ones the importer collected during its run; when there are
            // none the dialog closes with OK and the Conflicts page is skipped.
            if (m_ImportProcess.m_Conflicts.Count == 0)
            {
                CloseWizard(DialogResult.OK);
                return Step.Close;
            }
			m_ButtonBack.Visible = false;
			stepConflicts.DataLoad(m_ImportProcess.m_Conflicts,m_Settings.file_name);
			return Step.Conflicts;
        }
        #endregion


        #region Wizard utilities
        /// <summary>
        /// Takes the largest width and the largest height over the panels separately and adds a
        /// margin; for example, panels of 400x300 and 500x200 give 510x450.
        /// </summary>
        public virtual Size CalculateMaxSize()
        {
            int max_height = 0;
            int max_width = 0;
            foreach (Panel panel in this.Controls)
            {
                if (panel.Size.Width > max_width) max_width = panel.Size.Width;
                if (panel.Size.Height > max_height) max_height = panel.Size.Height;
            }
            return new Size(max_width + 10, max_height + 150);
        }

        public void SetHome(IHome Home, Smart.LengthFieldsChecker checker)
        {
            m_FieldsChecker = checker;
            OrigHome = Home;
        }

        /// <summary>
        /// Every set replaces m_Home with a new Home built from the current m_FieldsChecker, so the
        /// checker has to be assigned before the home, as SetHome does.
        /// </summary>
        public IHome OrigHome
        {
            get { return m_OrigHome; }
            set
            {
                m_OrigHome = value;
                m_Home = new Home(m_OrigHome, m_FieldsChecker);
            }
        }

        #endregion


        #region Event handlers
        protected void m_ButtonCancel_Click(object sender, EventArgs e)
        {
            // close the parent form
            ParentForm.Close();
        }

        protected void ucImportProcess_m_StartEvent()
        {
            m_ButtonNext.Enabled = false;
            m_ButtonNext.Text = NextButtonText;
        }
        protected virtual void ucImportProcess_m_StopEvent()
        {
            // Next is enabled again when the import stops, and its caption becomes Finish only
            // when there are no conflicts, because in that case Next_ForFinishedImportProcess
            // closes the wizard.
            m_ButtonNext.Enabled = true;
            if (m_ImportProcess.m_Conflicts.Count == 0)
                m_ButtonNext.Text = FinishButtonText;
        }
        #endregion

        
        #region Conflists resolve UI logic
        protected Step ApplyResolvedConflicts()
        {
            // The conflicts are applied to the original home rather than the working copy,
            // together with the items the working Home added; after that the wizard moves to
            // Close.
            Conflict.Apply(m_OrigHome, m_ImportProcess.m_Conflicts, null, m_Home.AddedItems);
            return Step.Close;
        }

        #endregion
	}
}
