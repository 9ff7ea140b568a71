/*
 * Runs a wizard that imports subjects from a file: the user chooses an XML or CSV source, the
 * importer runs with a progress view, and detected conflicts are shown for resolving and saving.
 * One sequence has three steps (source, import, conflicts). The other has two steps and is used
 * when an importer is passed in through SetProcess. curStep tracks the logical stage apart from
 * the wizard's step index, and GetNextStep performs the work of the stage being left before
 * advancing. Importers write through a Smart.Home that wraps the original home and the length
 * checker, while resolved conflicts are applied to the original home.
 */
namespace GALRIRIX.Economic.Subjects.Merger
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.Windows.Forms;
	using System.IO;
	using GALRIRIX.Merger;
	using GALRIRIX.Economic.Import;
	using GALRIRIX.Economic.Subjects;
	using GALRIRIX.Economic.Subjects.Mock;
	using GALRIRIX.Economic.Subjects.Smart;
	using GALRIRIX.Common.UI.Dialogs;

	public class ImportWizardUC : WizardBase
	{
		protected System.Windows.Forms.Panel pnlSelectFile;
		protected System.Windows.Forms.Panel pnlLoadProgress;
		protected System.Windows.Forms.Panel pnlConflictsMerge;
		protected GALRIRIX.Merger.ImportSource ucImportSource;
		protected GALRIRIX.Common.UCProgress ucImportProcess;
		protected GALRIRIX.Merger.ConflictsUC ucConflicts;
		private System.Windows.Forms.CheckBox cbUseInitialForDuplicates;
		private System.Windows.Forms.Button bSaveConflict;

		protected Step curStep;
		protected enum Step
		{
			Start,
			ChooseImportSource,
			ImportProcess,
			Conflicts
		}
		/// <summary>
		/// All three panels are placed in one tall control at different vertical offsets, and
		/// CalculateMaxSize later reads their sizes.
		/// </summary>
		private void InitializeComponent()
		{
			pnlSelectFile = new Panel();
			ucImportSource = new GALRIRIX.Merger.ImportSource();
			pnlLoadProgress = new Panel();
			ucImportProcess = new GALRIRIX.Common.UCProgress();
			pnlConflictsMerge = new Panel();
			bSaveConflict = new Button();
			ucConflicts = new GALRIRIX.Merger.ConflictsUC();

			pnlSelectFile.SuspendLayout();
			pnlLoadProgress.SuspendLayout();
			pnlConflictsMerge.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlSelectFile
			// 
			pnlSelectFile.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Top)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right;
			pnlSelectFile.Controls.Add(ucImportSource);
			pnlSelectFile.Location = new System.Drawing.Point(8, 8);
			pnlSelectFile.Name = "pnlSelectFile";
			pnlSelectFile.Size = new System.Drawing.Size(512, 296);
			pnlSelectFile.TabIndex = 0;
			//
			// ucImportSource
			//
			ucImportSource.Anchor = (
				AnchorStyles.Bottom | AnchorStyles.Top
				| AnchorStyles.Left | AnchorStyles.Right
				);
			ucImportSource.Location = new Point(8, 8);
			ucImportSource.Name = "ucImportSource";
			ucImportSource.Size = new Size(496, 280);
			ucImportSource.TabIndex = 0;
			// 
			// pnlLoadProgress
			// 
			pnlLoadProgress.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Top)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right;
			pnlLoadProgress.Controls.Add(ucImportProcess);
			pnlLoadProgress.Location = new System.Drawing.Point(8, 288);
			pnlLoadProgress.Name = "pnlLoadProgress";
			pnlLoadProgress.Size = new System.Drawing.Size(512, 296);
			pnlLoadProgress.TabIndex = 1;
			//
			// ucImportProcess
			//
			ucImportProcess.Anchor = (
				AnchorStyles.Bottom | AnchorStyles.Top
				| AnchorStyles.Left | AnchorStyles.Right
				);
			ucImportProcess.AutoScroll = true;
			ucImportProcess.AutoScrollMinSize = new Size(502, 192);
			ucImportProcess.Location = new Point(0, 16);
			ucImportProcess.Name = "ucImportProcess";
			ucImportProcess.Size = new Size(504, 272);
			ucImportProcess.TabIndex = 0;
			// 
			// pnlConflictsMerge
			// 
			pnlConflictsMerge.Anchor = (AnchorStyles.Bottom | AnchorStyles.Top
				| AnchorStyles.Left | AnchorStyles.Right);
			pnlConflictsMerge.Controls.Add(bSaveConflict);
			pnlConflictsMerge.Controls.Add(ucConflicts);
			pnlConflictsMerge.Location = new System.Drawing.Point(8, 568);
			pnlConflictsMerge.Name = "pnlConflictsMerge";
			pnlConflictsMerge.Size = new System.Drawing.Size(512, 296);
			pnlConflictsMerge.TabIndex = 1;
			//
			//bSaveConflict
			//
			bSaveConflict.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left );
			bSaveConflict.Location = new System.Drawing.Point(8, 267);
			bSaveConflict.Name = "bSaveConflict";
			bSaveConflict.Size = new System.Drawing.Size(264, 23);
			bSaveConflict.TabIndex = 1;
			bSaveConflict.Text = "Сохранить конфликтующих контрагентов";
			bSaveConflict.Click += new EventHandler(this.bSaveConflict_Click);
			//
			// ucConflicts
			//
			ucConflicts.Anchor = (
				AnchorStyles.Bottom | AnchorStyles.Top
				| AnchorStyles.Left | AnchorStyles.Right
				);
			ucConflicts.AutoScroll = true;
			ucConflicts.AutoScrollMinSize = new Size(384, 168);
			ucConflicts.Location = new Point(8, 8);
			ucConflicts.Name = "ucConflicts";
			ucConflicts.Size = new Size(496, 256);
			ucConflicts.TabIndex = 0;
			// 
			// WizardOfImportContragetns
			//
			this.Controls.Add(pnlSelectFile);
			this.Controls.Add(pnlLoadProgress);
			this.Controls.Add(pnlConflictsMerge);
			this.Name = "WizardOfImportContragetns";
			this.Size = new System.Drawing.Size(576, 872);
			pnlSelectFile.ResumeLayout(false);
			pnlLoadProgress.ResumeLayout(false);
			pnlConflictsMerge.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		/// <summary>
		/// The flag must be set before InitSteps, which uses it to pick the step sequence.
		/// InitializeComponent must run first, because the checkbox is placed inside ucImportSource
		/// and the steps refer to the panels.
		/// </summary>
		private void InitializeMe(bool withoutChoosingSource)
		{
			m_WithoutChoosingSource = withoutChoosingSource;
			InitializeComponent();
			//
			// cbUseInitialForDuplicates
			//
			cbUseInitialForDuplicates = new CheckBox();
			cbUseInitialForDuplicates.Location = new Point(40, 168);
			cbUseInitialForDuplicates.Name = "cbUseInitialForDuplicates";
			cbUseInitialForDuplicates.Size = new Size(312, 24);
			cbUseInitialForDuplicates.TabIndex = 22;
			cbUseInitialForDuplicates.Text = "Проверять совпадение по инициалам";
			cbUseInitialForDuplicates.CheckedChanged += new EventHandler(cbUseInitialForDuplicates_CheckedChanged);
			ucImportSource.Controls.Add(cbUseInitialForDuplicates);
			//
			ucImportProcess.m_StartEvent +=
				new GALRIRIX.Common.UCProgress.StartHandler(ucImportProcess_m_StartEvent);
			ucImportProcess.m_StopEvent +=
				new GALRIRIX.Common.UCProgress.StopHandler(ucImportProcess_m_StopEvent);
			InitSteps();
			m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
			m_ButtonBack.Visible = false;
			// The wizard starts only after the steps and handlers are in place.
			StartWizard();
		}
		public ImportWizardUC()
		{
			InitializeMe(false);
		}

		private ImportWizardUC(bool withoutChoosingSource)
		{
			InitializeMe(withoutChoosingSource);
		}
		/// <summary>
		/// This is the only way to get the two-step sequence; the caller must then supply an
		/// importer through SetProcess.
		/// </summary>
		static public ImportWizardUC CreateWithoutChoosingSource()
		{
			return new ImportWizardUC(true);
		}

		protected string FinishButtonText = "Завершить";

		private bool m_WithoutChoosingSource;

		private void cbUseInitialForDuplicates_CheckedChanged(object sender, EventArgs e)
		{
			// Setting OrigHome assigns Checked, which can raise this handler and write the same
			// value back into the home.
			OrigHome.UseInitialForDuplicates = cbUseInitialForDuplicates.Checked;
		}
		#region props
		protected IHome m_OrigHome;
		public IHome OrigHome
		{
			get
			{
				return m_OrigHome;
			}
			set
			{
				m_OrigHome = value;
				cbUseInitialForDuplicates.Checked = m_OrigHome.UseInitialForDuplicates;
				// A new Smart.Home is built on every assignment using the current m_Checker, so
				// the checker has to be set first.
				m_Home = new Smart.Home(m_OrigHome, m_Checker);
			}
		}
		public void SetHome(IHome Home, Smart.LengthFieldsChecker checker)
		{
			// The checker is stored before OrigHome is assigned because the OrigHome setter reads
			// it.
			m_Checker = checker;
			OrigHome = Home;
		}
		public void SetProcess(AbstractImporterBase process)
		{
			m_Process = process;
			ucImportProcess.SetProcess(process);
		}
		#endregion
		#region calculations
		public virtual Size CalculateMaxSize()
		{
			int MaxHeight = 0;
			int MaxWidth = 0;
			// Every direct child is cast to Panel. Example: three panels of 512×296 give 522×446,
			// the largest width plus 10 and the largest height plus 150.
			foreach (Panel p in Controls)
			{
				if (p.Size.Width > MaxWidth)
					MaxWidth = p.Size.Width;
				if (p.Size.Height > MaxHeight)
					MaxHeight = p.Size.Height;
			}
			return new Size(MaxWidth + 10, MaxHeight + 150);
		}
		#endregion
		#region event handlers
		protected void m_ButtonCancel_Click(object sender, System.EventArgs e)
		{
			this.ParentForm.Close();
		}
		protected GALRIRIX.Economic.Import.AbstractImporterBase m_Process;
		public Smart.LengthFieldsChecker m_Checker;
		protected Smart.Home m_Home;
		protected void ucImportProcess_m_StartEvent()
		{
			// Next stays disabled while the import runs, so the stage cannot advance early.
			m_ButtonNext.Enabled = false;
		}
		protected bool IsConflictListEmpty()
		{
			return m_Process.m_Conflicts.Count == 0;
		}
		protected virtual void ucImportProcess_m_StopEvent()
		{
			m_ButtonNext.Enabled = true;
			// With no conflicts the next click closes the wizard through OnImportProcessFinish, so
			// the button shows the finish text.
			if (IsConflictListEmpty())
				m_ButtonNext.Text = FinishButtonText;
		}

		protected void ApplyResolvedConflicts()
		{
			// No resolver is passed, so the default resolver handles TakeThis decisions.
			Conflict.Apply(m_OrigHome, m_Process.m_Conflicts);
		}
		protected void OnImportProcessFinish()
		{
			if (IsConflictListEmpty())
			{
				// An import with no conflicts ends the wizard at once with OK; otherwise the
				// conflicts are shown and the stage moves to Conflicts.
				CloseWizard(System.Windows.Forms.DialogResult.OK);
			}
			else
			{
				m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
				ucConflicts.DataLoad(m_Process.m_Conflicts);
				curStep = Step.Conflicts;
			}
		}
		#endregion
		public bool IsCorrectFilePath()
		{
			string Path = ucImportSource.FileName;
			// The duplicate check is set on m_Home even when the path turns out to be invalid.
			m_Home.CheckForDuplicates = !ucImportSource.DoNotCheckDuplicates;
			if ((Path != null)
				&& File.Exists(Path))
			{
				// Upper-casing makes the match case-insensitive, so "data.Xml" gives ".XML". Other
				// extensions fall through, m_Process is cleared and the method returns false.
				switch (System.IO.Path.GetExtension(Path).ToUpper())
				{
					case ".XML":
						ImporterFromXMLFile i = new ImporterFromXMLFile(m_Home, Path, false);
						i.WriteImportSourceToNote = !ucImportSource.DoNotNoteImportSource;
						m_Process = i;
						return true;
					case ".CSV":
						ImporterFromCSV i2 = new ImporterFromCSV(m_Home, Path);
						i2.WriteImportSourceToNote = !ucImportSource.DoNotNoteImportSource;
						m_Process = i2;
						return true;
				}
			}
			m_Process = null;
			return false;
		}
		protected bool OnChooseSource_FileExists()
		{
			// On success the new importer is handed to the progress control and the stage moves to
			// ImportProcess; on failure a warning is shown and the stage stays unchanged.
			if (IsCorrectFilePath())
			{
				ucImportProcess.SetProcess(m_Process);
				ucImportProcess.ShowInfoMessages = ucImportSource.VerboseOutput;
				curStep = Step.ImportProcess;
				return true;
			}
			MessageBox.Show("Выберите файл!",
							"Некорректное имя файла",
							MessageBoxButtons.OK,
							MessageBoxIcon.Warning
						   );
			return false;
		}
		protected void InitSteps_Source_Import_Conflicts()
		{
			WizardStep[] steps = new WizardStep[] {
			new WizardStep(pnlSelectFile, "Шаг 1:", "Выберите источник данных", true),
			new WizardStep(pnlLoadProgress, "Шаг 2:", "Импорт данных", true),
			new WizardStep(pnlConflictsMerge, "Шаг 3:", "Обнаруженные конфликты импорта", true, "Сохранить")
			};
			ConfigureWizard(steps);
		}
		protected int GetNextStep_Source_Import_Conflicts(int currentStep)
		{
			bool OK = true;
			// The switch runs on the logical stage, while currentStep is only passed on to the
			// base.
			switch (curStep)
			{
				case Step.Start:
					curStep = Step.ChooseImportSource;
					break;
				case Step.ChooseImportSource:
					OK = OnChooseSource_FileExists();
					break;
				case Step.ImportProcess:
					OnImportProcessFinish();
					break;
				case Step.Conflicts:
					ApplyResolvedConflicts();
					break;
			}
			// When the source check fails, the base computes the next step from currentStep - 1
			// instead of currentStep.
			return OK ? base.GetNextStep(currentStep) : base.GetNextStep(currentStep - 1);
		}
		protected void InitSteps_Import_Conflicts()
		{
			WizardStep[] steps = new WizardStep[] {
			new WizardStep(pnlLoadProgress, "Шаг 1:", "Импорт данных", true),
			new WizardStep(pnlConflictsMerge, "Шаг 2:", "Обнаруженные конфликты импорта", true, "Сохранить")
			};
			ConfigureWizard(steps);
		}
		protected int GetNextStep_Import_Conflicts(int currentStep)
		{
			// No source is validated here, so every call advances through the base.
			switch (curStep)
			{
				case Step.Start:
					curStep = Step.ImportProcess;
					break;
				case Step.ImportProcess:
					OnImportProcessFinish();
					break;
				case Step.Conflicts:
					ApplyResolvedConflicts();
					break;
			}
			return base.GetNextStep(currentStep);
		}
		#region Wizard_overrided

		protected virtual void InitSteps()
		{
			if (m_WithoutChoosingSource)
			{
				InitSteps_Import_Conflicts();
			}
			else
			{
				InitSteps_Source_Import_Conflicts();
			}
		}

		protected override int GetNextStep(int currentStep)
		{
			// The flag set at construction picks which sequence handles navigation.
			if (m_WithoutChoosingSource)
				return GetNextStep_Import_Conflicts(currentStep);
			else
				return GetNextStep_Source_Import_Conflicts(currentStep);
		}
		#endregion
		private void bSaveConflict_Click(object sender, EventArgs e)
		{
			SaveFileDialog sfd = new SaveFileDialog();
			sfd.Filter = "Файлы XML (*.xml)|*.xml";
			sfd.Title = "Сохранение конфликтующих контрагентов";
			// The default name is the executable's folder, then the source file name with spaces
			// turned to underscores, then "_conflicted.xml". Example: for "my data.csv" the name
			// ends in "my_data_conflicted.xml".
			sfd.FileName = System.IO.Path.GetDirectoryName(Application.ExecutablePath)+"\\";
			String Path = ucImportSource.FileName;
			if (Path != null
				&& File.Exists(Path))
			{
				String FileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(Path).Trim().Replace(' ', '_');
				sfd.FileName = sfd.FileName + FileNameWithoutExtension + "_";			
			}
			sfd.FileName = sfd.FileName + "conflicted.xml";
			if (sfd.ShowDialog() == DialogResult.OK)
			{
				ArrayList AddedSubjects = new ArrayList();
				// Every conflict's imported subject is exported, whatever its decision.
				foreach (Conflict conflict in m_Process.m_Conflicts)
					AddedSubjects.Add(conflict.m_New);
				new GALRIRIX.Economic.Subjects.ExporterToXMLFile(AddedSubjects, sfd.FileName).Do();
			}
		}
	}
}
