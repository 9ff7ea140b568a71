/*
 * Wires the subject-import wizard by supplying the concrete steps, importer and settings that the
 * base wizard drives, and adds a merge mode. When ImportSettings.ShowMerger is set, work proceeds
 * in blocks of RowsPerBlock rows. After each block, the stop handler either saves progress or
 * keeps the conflicts, and the next-step logic parses another block or opens the conflicts step.
 * ApplyConflicts then writes the resolutions into the original home.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class StepAssembly : StepAssemblyBase
	{
        private Settings m_Settings;
		/// <summary>
		/// Created lazily so the base always sees a settings object. Assigning anything other than
		/// Settings stores null, and the next read creates fresh defaults.
		/// </summary>
		protected override SettingsBase Settings
		{
			get
			{
				if (m_Settings == null)
					m_Settings = new Settings();
				return m_Settings;
			}
			set
			{
				m_Settings = value as Settings;
			}
		}
		public StepAssembly()
		{
		}
		private ImportSettings Import_settings { get; set; }
		public StepAssembly(ImportSettings import_settings)
			: base(import_settings)
		{
		}
		protected override Step_FileName Create_Step_FileName()
		{
            // Removes the option by its display name and copies the rest, in order, into an array
            // one shorter. With one match among five options, the other four remain.
            if (ImportSettings.NotShowOptUpdateContragents)
            {
                Option[] newOptions = new Option[Settings.options.ListOptions.Length - 1];
                int count = 0;
                for (int i = 0; i < Settings.options.ListOptions.Length; i++)
                {
                    if (Settings.options.ListOptions[i].Name != "Обновлять контрагентов при импорте")
                    {
                        newOptions[count++] = Settings.options.ListOptions[i];
                    }
                }
                Settings.options.ListOptions = newOptions;
            }
			return new Step_FileName(Settings);
		}
		protected override Step_ChooseTable Create_Step_ChooseTable()
		{
			return new Step_ChooseTable();
		}
		protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
		{
			return new Step_FormatForColumns();
		}
        protected override Step_ParseRowsBase Create_Step_ParseRows() 
		{
			return new Step_ParseRows();
		}
		protected override Step_ImportProcess Create_Step_ImportProcess() 
		{
			return new Step_ImportProcess();
		}
		protected override Step_ConflictsBase Create_Step_Conflicts()
		{
			return new Step_Conflicts();
		}
		protected override AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count)
		{
			return new ImporterFromSubjects((IHome)home, source, count);
		}

        private IResolver convictResolver;
        public override IResolver ConflictResolver
        {
            get
            {
                if (convictResolver == null) convictResolver = new Merger.Conflict.DefaultResover(); 
                return convictResolver;
            }
            set
            {
                convictResolver = value;
            }
        }

		protected override void ApplyConflicts()
		{
            // Conflicts are resolved against the original home rather than the working Smart.Home,
            // together with the items the working home added.
            Merger.Conflict.Apply((IHome)m_OrigHome, m_ImportProcess.m_Conflicts, ConflictResolver, m_Home.AddedItems);
		}

        public void SetHome(IImportSettings import_settings)
        {
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }
        public IHomeBase OrigHome 
        {
            get { return m_OrigHome; }
            set
            {
                m_OrigHome = value;
                // ImportSettings must already be set, because the working home is built from its
                // Checker; SetHome keeps that order.
                m_Home = new Smart.Home((IHome)m_OrigHome,ImportSettings.Checker);
            }
        }

		protected override void ucImportProcess_m_StopEvent()
		{
			if (ImportSettings.ShowMerger)
			{
				m_ButtonNext.Enabled = true;
				if (((SubjectsImporterResolve)m_ImportProcess.ImporterResolve).m_Conflicts.Count == 0)
				{
					if (!ParsingFinished)
					{
						// The file gets the start of the next block, so a session closed here and
						// resumed does not import this block again.
						Settings.saved_line += RowsPerBlock;
						FinalSaveSettings();
						// Restored right after saving, so the in-memory position still points at
						// the block just imported.
						Settings.saved_line -= RowsPerBlock;
						return;
					}
					m_ButtonNext.Text = FinishButtonText;
					// After parsing finishes, the file is saved with position 0 so a later session
					// starts from the beginning, while the in-memory value is kept.
					int num = Settings.saved_line;
					Settings.saved_line = 0;
					FinalSaveSettings();
					Settings.saved_line = num;
					return;
				}
				else
				{
					m_ImportProcess.m_Conflicts = ((SubjectsImporterResolve)m_ImportProcess.ImporterResolve).m_Conflicts;
					return;
				}
			}
			else
			{
				base.ucImportProcess_m_StopEvent();
				return;
			}
		}

		protected override StepAssemblyBase.Step Next_ForFinishedImportProcess()
		{
			if (ImportSettings.ShowMerger)
			{
                if (((SubjectsImporterResolve)m_ImportProcess.ImporterResolve).m_Conflicts.Count == 0)
				{
					if (!CheckForFinishedImportSession())
					{
						// With no conflicts and the session not finished, a new ID generator keyed
						// by the file name is installed before the next block's column parsing.
						Smart.Home.CIDgenerator = new IDgenerator(Settings.file_name);
						return Next_ForChoosedColumnParsers();
					}
					return StepAssemblyBase.Step.ImportProces;
				}
				else
				{
					m_ImportProcess.m_Conflicts = ((SubjectsImporterResolve)m_ImportProcess.ImporterResolve).m_Conflicts;
					m_ButtonBack.Visible = false;
					m_ButtonNext.Text = FinishButtonText;
					m_ButtonCancel.Click += new EventHandler(m_ButtonCancel_Click);
					step_Conflicts.DataLoad(m_ImportProcess.m_Conflicts, Settings.file_name);
					return StepAssemblyBase.Step.Conflicts;
				}
			}
			else
			{
				return base.Next_ForFinishedImportProcess();
			}
		}
	}
}
