/*
 * Runs the import wizard: subclasses supply the step panels, the importer and conflict handling,
 * and this class decides each transition. WizardBase passes step indexes to GetNextStep and
 * GetPreviousStep, which cast them to Step. A handler then saves the current step into Settings,
 * loads the next one and returns where to go. Rows are imported in blocks of RowsPerBlock: parse
 * rows, run the import, resolve conflicts, then load the next block until ParsingFinished.
 * Settings, saved_line included, are written to a settings file on transitions and after blocks,
 * so an unfinished session can be resumed.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using log4net;
using GALRIRIX.Common;
using GALRIRIX.Common.UI.Dialogs;

namespace GALRIRIX.Economic.Import
{
	public abstract class StepAssemblyBase : WizardBase, IStepAssembly
	{
		/// <summary>
		/// Rows per block; saved_line moves by this amount, so blocks start at 0, 30, 60 and so on.
		/// </summary>
		public const int RowsPerBlock = 30;

		protected IHomeBase m_OrigHome;
		protected IHomeBase m_Home;
		protected IImportSettings m_ImportSettings;
		protected ISourceBatch m_SourceBatch;
		protected ISource m_Source;
		protected AbstractImporterBase m_ImportProcess;
		/// <summary>
		/// While false, ParsingFinished reports true.
		/// </summary>
		public bool m_ParsingStarted = false;
		public string PathToDirectoryWithRecentSettings;
		#region Шаги
		Step_FileName step_FileName;
		Step_ChooseTable step_ChooseTable;
		Step_FormatForColumnsBase step_FormatForColumns;
		Step_ParseRowsBase step_ParseRows;
		Step_ImportProcess step_ImportProcess;
		protected Step_ConflictsBase step_Conflicts;
		#endregion
		protected readonly ILog Log = LogManager.GetLogger(typeof(StepAssemblyBase));
		/// <summary>
		/// Values from ChooseType to Close are the indexes of the panels passed to ConfigureWizard,
		/// in the same order, Close being the last, empty panel; Start is the index before any
		/// step.
		/// </summary>
		public enum Step
		{
			Start = -1,
			ChooseType,
			ChooseSource,
			ChooseFormatForColumns,
			ParseRows,
			ImportProces,
			Conflicts,
			Close
		}

		#region singleton create
		protected abstract Step_FileName Create_Step_FileName();

		protected abstract Step_ChooseTable Create_Step_ChooseTable();

		protected abstract Step_FormatForColumnsBase Create_Step_FormatForColumns();

		protected abstract Step_ParseRowsBase Create_Step_ParseRows();

		protected abstract Step_ImportProcess Create_Step_ImportProcess();

		protected abstract Step_ConflictsBase Create_Step_Conflicts();

		protected abstract AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count);
		#endregion

		#region spec prop
		/// <summary>
		/// Reads m_Home, while Home returns m_OrigHome.
		/// </summary>
		public IList ImportResults
		{
			get
			{
				return m_Home.AddedItems;
			}
		}

		public abstract IResolver ConflictResolver { get; set; }

		public IHomeBase Home
		{
			get
			{
				return m_OrigHome;
			}
		}

		public bool ParsingStarted
		{
			get
			{
				return m_ParsingStarted;
			}
			set
			{
				m_ParsingStarted = value;
			}
		}

		public IImportSettings ImportSettings
		{
			get
			{
				return m_ImportSettings;
			}
			set
			{
				m_ImportSettings = value;
			}
		}

		protected abstract SettingsBase Settings
		{
			get;
			set;
		}
		#endregion

		#region props
		protected bool ParsingFinished
		{
			get
			{
				if (!m_ParsingStarted)
					return true;
				// Compares the end of the current block with the rows after first_line: with 100
				// rows, first_line 2 and saved_line 60, 90 < 98, so more blocks remain; at
				// saved_line 90, 120 >= 98 and parsing is finished.
				return Settings.saved_line + RowsPerBlock >= (m_Source.Count - Settings.first_line);
			}
		}

		/// <summary>
		/// Path of the settings file in use; empty, or the bare default name, makes
		/// FinalSaveSettings ask for a new one.
		/// </summary>
		private string last_settings = "";

		protected bool m_ShowBackButton = true;

		protected bool m_SaveSettings = true;

		protected string NextButtonText = string.Format("Далее {0}", '→');

		protected string FinishButtonText = "Завершить";

		#endregion

		#region Методы и свойства
		/// <summary>
		/// Without settings, the recent-settings directory falls back to the program's folder.
		/// </summary>
		public StepAssemblyBase() { this.Initialize(null); }

		public bool ShowMerger {
			get { return ShowMerger_; }
			set { ShowMerger_ = value; }
		}
		bool ShowMerger_ = false;

		public StepAssemblyBase(ImportSettings import_settings)
		{
			this.ImportSettings = import_settings;
			// The file step reads the chosen file when the wizard starts, inside Initialize.
			Step_FileName.SourceFile = import_settings.SourceFile;
			this.Initialize(import_settings.PathToDirectoryWithRecentSettings);
			// Runs after Initialize, so every step exists and the wizard has started.
			step_FileName.PrepareModule();
		}

		private void Initialize(string PathToSettings)
		{
			// Steps must exist first: StartupWizard subscribes to the import process control, and
			// ConfigureAppearance reads every step's panel.
			InitializesSteps();

			step_ChooseTable.StepAssembly = this;
			this.m_SaveSettings = true;

			// A missing or nonexistent path falls back to the executable's directory.
			this.PathToDirectoryWithRecentSettings =
				!string.IsNullOrEmpty(PathToSettings) &&
				Directory.Exists(PathToSettings)
					? PathToSettings
					: Path.GetDirectoryName(Application.ExecutablePath);

			StartupWizard();
		}

		private void InitializesSteps()
		{
			step_FileName = Create_Step_FileName();
			step_ChooseTable = Create_Step_ChooseTable();
			step_FormatForColumns = Create_Step_FormatForColumns();
			step_ParseRows = Create_Step_ParseRows();
			step_ImportProcess = Create_Step_ImportProcess();
			step_Conflicts = Create_Step_Conflicts();
		}

		private void StartupWizard()
		{
			step_ImportProcess.ucImportProcess.m_StartEvent += new UCProgress.StartHandler(ucImportProcess_m_StartEvent);
			step_ImportProcess.ucImportProcess.m_StopEvent += new UCProgress.StopHandler(ucImportProcess_m_StopEvent);

			ConfigureAppearance();

			this.m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
			m_ButtonBack.Visible = false;

			StartWizard();
		}

		public void HideWaiter()
		{
			this.Cursor = Cursors.Arrow;
			this.Enabled = true;
		}

		public void ShowWaiter()
		{
			this.Cursor = Cursors.WaitCursor;
			this.Enabled = false;
		}

		private void ConfigureAppearance()
		{
			#region commit appearance
			// Panel order must match the Step values, since the wizard passes indexes that Next
			// and Previous cast to Step.
			this.ConfigureWizard(new WizardStep[]{
				new WizardStep(step_FileName.pnl, "Выбор источника данных", "Выберите источник данных, укажите настройки импорта", true, NextButtonText),
				new WizardStep(step_ChooseTable.pnl, "Источник данных", "Выберите источник данных из которого следует импортировать", true, NextButtonText),
				new WizardStep(step_FormatForColumns.pnl, "Формат столбцов", "Укажите форматы столбцов для распознавания", true, NextButtonText),
				new WizardStep(step_ParseRows.pnl, "Распознанные поля", "Отредактируйте если необходимо распознанные поля", true, "Импорт"),
				new WizardStep(step_ImportProcess.pnl, "Импорт данных", "Процесс импорта данных", false, NextButtonText),
				new WizardStep(step_Conflicts.pnl, "Обнаруженные конфликты импорта", "", false, NextButtonText),
				new WizardStep(new Panel(), "addition", "addition") // for correct work
			});
			#endregion
		}
		#endregion

		#region State control

		private Step Next(Step currentStep)
		{
			// Each return assigns nextStep, so the finally block sees the real target, including
			// the one chosen after an exception.
			var nextStep = Step.Start;
			try
			{
				switch (currentStep)
				{
					case Step.Start: return nextStep = ChooseRecentSettingsOrSource();
					case Step.ChooseType: return nextStep = Next_ForChoosedSourceBatch();
					case Step.ChooseSource: return nextStep = Next_ForChoosedSource();
					case Step.ImportProces: return nextStep = Next_ForFinishedImportProcess();
					case Step.ChooseFormatForColumns: return nextStep = Next_ForChoosedColumnParsers();
					case Step.ParseRows: return nextStep = FinishImport();
					case Step.Conflicts: return nextStep = ApplyResolvedConflicts();
				}
				return Step.Start;
			}
			catch (TargetInvocationException ex)
			{
				// Every kind of failure ends by returning to the first step with the file step
				// reloaded.
				Log.Error(ex);
				MessageBox.Show("Обнаружена проблема в импортируемом файле, для дальнейшего импорта, откройте файл в MS Excel и разрешите его редактирование");

				return nextStep = ChooseRecentSettingsOrSource();
			}
			catch (System.IO.IOException ex)
			{
				Log.Error(ex);
				MessageBox.Show("Операция не может быть завершена, поскольку файл открыт в другой программе");

				return nextStep = ChooseRecentSettingsOrSource();
			}
			catch (Exception ex)
			{
				Alert.ShowErrorBox(new Exception("Ошибка при открытии источника данных", ex));
				return nextStep = ChooseRecentSettingsOrSource();
			}
			finally
			{
				// Settings are saved when leaving a real step for a different one; staying put, as
				// after failed validation, saves nothing.
				if (currentStep != Step.Start && currentStep != nextStep)
					FinalSaveSettings();
			}
		}

		private Step Previous(Step currentStep)
		{
			// Only these three steps can go back; any other returns itself, which
			// ValidateTransition reports as invalid. Settings are saved on every call.
			try
			{
				switch (currentStep)
				{
					case Step.ChooseSource: return GoBackToChooseType();
					case Step.ChooseFormatForColumns: return GoBackToChooseSource();
					case Step.ParseRows: return Previous_ForParsedRows();
				}
				return currentStep;
			}
			finally
			{
				FinalSaveSettings();
			}
		}

		protected override int GetNextStep(int currentStep)
		{
			return (int)Next((Step)currentStep);
		}

		protected override int GetPreviousStep(int currentStep)
		{
			return (int)Previous((Step)currentStep);
		}

		protected override bool ValidateTransition(int currentStep, int nextStep)
		{
			// Handlers return their own step to stay on it, so an unchanged step reports an
			// invalid transition.
			return currentStep != nextStep;
		}
		#endregion

		#region Reactions
		#region actions
		private Step ChooseRecentSettingsOrSource()
		{
			// Resets the session flags and reloads the file step from the recent-settings
			// directory.
			m_ButtonBack.Visible = false;
			m_ParsingStarted = false;
			m_ShowBackButton = true;
			step_FileName.DataLoad(PathToDirectoryWithRecentSettings);
			return Step.ChooseType;
		}

		public void FinalSaveSettings()
		{
			if (m_SaveSettings)
			{
				string file_name;
				// Reuses last_settings unless it is empty or named exactly .import.settings.xml; a
				// new name from the file step is kept in last_settings, so later saves go to the
				// same file.
				if (last_settings != "" &&
					Path.GetFileName(last_settings) != ".import.settings.xml")
					file_name = last_settings;
				else
					file_name = last_settings = step_FileName.CreateNewSettingsFileName();
				string fileName = file_name;
				Utils.Log.Info(fileName);
				Settings.Save(fileName);
			}
		}

		public Step Next_ForChoosedSourceBatch()
		{
			// A failed check on the file step keeps the wizard there.
			if (!step_FileName.ValidateNext())
			{
				m_ButtonBack.Visible = false;
				return Step.ChooseType;
			}
			{//settings
				// Settings is a property and cannot be passed by ref, so a local copy goes to the
				// file step and is written back, which lets the file step replace the settings
				// object.
				SettingsBase settings = Settings;
				step_FileName.SaveSettings(ref settings, ref last_settings, ref m_SaveSettings);
				Settings = settings;
			}
			{//источник данных
				TypeSpecification spec = Settings.Specification;
				m_ImportProcess = spec.CreateImporter(Settings, m_Home);
				// A source kind that builds its own importer skips table and column choice and
				// goes straight to the import step; otherwise the old source batch is closed and a
				// new one is opened.
				if (m_ImportProcess != null)
				{
					step_ImportProcess.ucImportProcess.SetProcess(m_ImportProcess);
					step_ImportProcess.ucImportProcess.ShowInfoMessages = Settings.options.OptVerboseOutput.Checked;
					m_ButtonBack.Visible = false;
					return Step.ImportProces;
				}
				else
				{
					CloseSourceBatch();
					CreateSourceBatchWithWaiter(spec);
				}
			}
			step_ChooseTable.DataLoad(m_SourceBatch, Settings);
			// Removing before adding keeps a single handler when this step is reached again.
			step_ChooseTable.FirstLineDoubleClickEvent -= this.ClickNextStep;
			step_ChooseTable.FirstLineDoubleClickEvent += this.ClickNextStep;

			#region попытка загрузки прошлого импорта
			// On resume, the column check runs at once and lands on the rows step for the saved
			// block.
			if (TryLoadPreviousImportSession())
				return Next_ForChoosedColumnParsers();
			#endregion

			return Step.ChooseSource;
		}

		//в целях перекрытия ошибок сторонних сборок
		private Exception m_ExceptionSourceBatch;
		private bool m_Working = false;
		private TypeSpecification m_SpecificationForSourceBatch;

		/// <summary>
		/// Собирает _sourceBatch в отдельном потоке для того чтобы уловить
		/// ошибки сторонних сборок кидающих исключения без возможности
		/// их обернуть в try-catch
		/// </summary>
		/// <param name="spec"></param>
		private void CreateSourceBatchWithWaiter(TypeSpecification spec)
		{
			ShowWaiter();
			m_Working = true;
			m_ExceptionSourceBatch = null;
			m_SpecificationForSourceBatch = spec;
			// The batch is built on a worker thread while this loop keeps the UI responsive,
			// polling every 10 ms; an exception from the worker is rethrown here so that Next
			// handles it.
			Thread thread = new Thread(new ThreadStart(CreateSourceBatch));
			thread.Start();
			while (m_Working)
			{
				Thread.Sleep(10);
				Application.DoEvents();
			}
			HideWaiter();
			if (m_ExceptionSourceBatch != null)
				throw m_ExceptionSourceBatch;
		}

		private void CreateSourceBatch()
		{
			try
			{
				m_SourceBatch = m_SpecificationForSourceBatch.CreateSourceBatch(Settings);
			}
			catch(Exception ex)
			{
				m_ExceptionSourceBatch = ex;
			}
			finally
			{
				// Cleared in finally, so the waiting loop ends even when creation throws.
				m_Working = false;
				m_SpecificationForSourceBatch = null;
			}
		}

		private bool TryLoadPreviousImportSession()
		{
			// A zero saved_line means these settings have no unfinished session.
			if (Settings.saved_line == 0)
			{
				m_ButtonBack.Visible = true;
				return false;
			}
			if (MessageBox.Show(
					"Выбранный сеанс импорта не был закончен.\r\nВосстановить предыдущую сессию?",
					"Внимание",
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question) == DialogResult.Yes)
			{
				// Accepting hides Back for the rest of the session and loads the saved sheet and
				// columns without showing those steps.
				m_ShowBackButton = false;
				Next_ForChoosedSource();
				return true;
			}
			else
			{
				// Declining starts over from the first row.
				Settings.saved_line = 0;
				m_ButtonBack.Visible = true;
				return false;
			}
		}

		public Step Next_ForChoosedSource()
		{
			// Table step choices are written to Settings before start_page is read from it.
			step_ChooseTable.DataSave(Settings);
			m_Source = m_SourceBatch.GetSource(Settings.start_page);

			// Default column parsers are prepared before the column step shows them.
			m_SourceBatch.PrepareColumnParsersByDefault(m_Source, Settings);

			step_FormatForColumns.DataLoad(m_Source, Settings);

			m_ButtonBack.Visible = true;

			return Step.ChooseFormatForColumns;
		}

		private Step GoBackToChooseType()
		{
			m_ButtonBack.Visible = false;
			step_ChooseTable.DataSave(Settings);
			return Step.ChooseType;
		}

		protected Step Next_ForChoosedColumnParsers()
		{
			// Also called after each finished block to load the next one.
			m_ParsingStarted = true;
			m_ButtonBack.Visible = true;
			#region проверка на заполнение полей
			bool ok = false;
			step_FormatForColumns.DataSave(ref ok);
			if (!ok)
				return Step.ChooseFormatForColumns;
			// At least one column must have a parser; the loop stops at the first column that has
			// one.
			foreach (ColumnFormatBase format in Settings.columns)
			{
				ok = format.Parsers.Count > 0;
				if (ok)
					break;
			}
			if (!ok)
			{
				Alert.Warning(this, "Не были выбраны форматы столбцов для распознавания. Переход на следующий шаг невозможен.");
				return Step.ChooseFormatForColumns;
			}
			#endregion

			step_ParseRows.DataLoad(Settings, m_Source, RowsPerBlock);

			return Step.ParseRows;
		}

		private Step GoBackToChooseSource()
		{
			m_ButtonBack.Visible = m_ShowBackButton;
			return Step.ChooseSource;
		}

		private Step FinishImport()
		{
			// If no row was accepted, the user may accept all of them, and the subjects are then
			// read again; declining stays on this step.
			IEnumerable subjects = step_ParseRows.ParsedSubjects;
			int count = step_ParseRows.ParsedSubjects_Count;

			if (step_ParseRows.ResolvedSubjects_Count == 0)
			{
				if (MessageBox.Show(
						"Вы не приняли ни одного поля для импорта.\r\n Желаете импортировать все автоматически?",
						"Внимание",
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Question) == DialogResult.Yes)
				{
					step_ParseRows.DoOkAll();
					subjects = step_ParseRows.ParsedSubjects;
					count = step_ParseRows.ParsedSubjects_Count;
				}
				else
				{
					return Step.ParseRows;
				}
			}

			// Back stays hidden from here on: m_ShowBackButton false also keeps it hidden on later
			// back steps.
			m_ShowBackButton = false;
			m_ButtonBack.Visible = false;
			m_ImportProcess = Create_Importer(m_Home, subjects, count);
			m_ImportProcess.WriteImportSourceToNote = !Settings.options.OptDoNotNoteImportSource.Checked;
			step_ImportProcess.ucImportProcess.SetProcess(m_ImportProcess);
			// When WasLoaded is set, it is only cleared and the process is not started here.
			if (step_ImportProcess.WasLoaded)
				step_ImportProcess.WasLoaded = false;
			else
				step_ImportProcess.ucImportProcess.StartProcess();

			return Step.ImportProces;

		}

		protected Step Previous_ForParsedRows()
		{
			m_ButtonBack.Visible = m_ShowBackButton;
			return Step.ChooseFormatForColumns;
		}

		protected virtual Step Next_ForFinishedImportProcess()
		{
			// Without conflicts, the next block is loaded or the wizard closes; with conflicts,
			// the conflicts step shows them with the finish button text.
			if (m_ImportProcess.m_Conflicts.Count == 0)
			{
				if (CheckForFinishedImportSession())
					return Step.Close;
				return Next_ForChoosedColumnParsers();
			}
			else
			{
				m_ButtonBack.Visible = false;
				m_ButtonNext.Text = FinishButtonText;
				m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
				step_Conflicts.DataLoad(m_ImportProcess.m_Conflicts, Settings.file_name);
				return Step.Conflicts;
			}
		}
		#endregion
		#region util
		public virtual Size CalculateMaxSize()
		{
			int h = 0; int w = 0;
			foreach (Panel p in Controls)
			{
				if (p.Size.Width > w) w = p.Size.Width;
				if (p.Size.Height > h) h = p.Size.Height;
			}
			// Takes the largest panel width and height and adds padding: panels of 400x300 and
			// 500x200 give 510x450.
			return new Size(w + 10, h + 150);
		}
		#endregion
		#region ImportProcess control eventhandlers
		protected void m_ButtonCancel_Click(object sender, EventArgs e)
		{
			this.ParentForm.Close();
		}

		public delegate void VoidDelegate();

		protected void ucImportProcess_m_StartEvent()
		{
			// The process may raise this event off the UI thread, so the handler re-invokes itself
			// on the control's thread before touching buttons.
			if (this.InvokeRequired)
			{
				VoidDelegate s = ucImportProcess_m_StartEvent;
				this.Invoke(s);
			}
			else
			{
				m_ButtonNext.Enabled = false;
				m_ButtonNext.Text = NextButtonText;
			}
		}

		/// <summary>
		/// Saves progress after each block without conflicts: the file gets the start of the next
		/// block, so a session closed here and resumed does not import this block again. On the
		/// last block, settings are saved with saved_line set to 0 so the file does not offer a
		/// resume. Either way the value in memory is put back.
		/// </summary>
		protected virtual void ucImportProcess_m_StopEvent()
		{
			// With conflicts nothing is saved here; saved_line moves on only after they are
			// applied.
			m_ButtonNext.Enabled = true;
			if (m_ImportProcess.m_Conflicts.Count == 0)
			{
				if (!ParsingFinished)
				{
					Settings.saved_line += RowsPerBlock;
					FinalSaveSettings();
					Settings.saved_line -= RowsPerBlock;
				}
				else
				{
					m_ButtonNext.Text = FinishButtonText;

					int tmp = Settings.saved_line;
					Settings.saved_line = 0;
					FinalSaveSettings();
					Settings.saved_line = tmp;
				}
			}
		}

		protected Step ApplyResolvedConflicts()
		{
			// After the conflicts are applied, the block advances as in the no-conflict path.
			ApplyConflicts();
			if (!CheckForFinishedImportSession())
				return Next_ForChoosedColumnParsers();
			return Step.Close;
		}

		/// <summary>
		/// Moves forward one block, or ends the session. Settings are saved after saved_line is
		/// advanced, so the file keeps the start of the next block, not of the one just finished.
		/// </summary>
		protected bool CheckForFinishedImportSession()
		{
			if (ParsingFinished)
			{
				Settings.saved_line = 0;
				FinalSaveSettings();
				// Callers return Step.Close after a true result.
				CloseWizard(DialogResult.OK);
				return true;
			}
			else
			{
				Settings.saved_line += RowsPerBlock;
				FinalSaveSettings();
				return false;
			}
		}
		#endregion
		protected abstract void ApplyConflicts();

		public void SetNextButtonText()
		{
			if (ParsingFinished)
				m_ButtonNext.Text = FinishButtonText;
		}
		/// <summary>
		/// Used as the handler for a double-click on the table step's first line, so a double-click
		/// advances like pressing Next.
		/// </summary>
		public void ClickNextStep()
		{
			this.m_ButtonNext.PerformClick();
		}
		#endregion
		#region Обработка и очистка ресурсов

		private void CloseSourceBatch()
		{
			if (m_SourceBatch != null)
			{
				m_SourceBatch.Dispose();
				// Cleared after disposal, so a repeated call does nothing.
				m_SourceBatch = null;
			}
		}

		public void Dispose()
		{
			// Releases only the source batch.
			CloseSourceBatch();
		}
		#endregion
	}
}
