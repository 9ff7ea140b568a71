/*
 * Configures the massa import wizard. Its factory methods supply the steps, using this namespace's
 * Step_FormatForColumns and Step_ParseRows where the massa set differs. The importer is built from
 * the home as IHome. SetHome stores the import settings and then the original home. The OrigHome
 * setter wraps that home in a Smart.Home using the settings' Checker, so the settings have to be
 * assigned first.
 */
using System.Collections;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class StepAssembly : StepAssemblyBase
    {
        IResolver resolver;
        /// <summary>
        /// Simply stores the resolver; it stays null until someone assigns it.
        /// </summary>
        public override IResolver ConflictResolver { get { return resolver; } set { resolver = value; } }

        #region Конструкторы

        public StepAssembly()
            : base()
        {
        }

        public StepAssembly(ImportSettings import_settings)
            : base(import_settings)
        {
        }

        #endregion

        /// <summary>
        /// The setter keeps a value only if it is a massa Settings. Any other SettingsBase becomes
        /// null through the as cast.
        /// </summary>
        protected override SettingsBase Settings
        {
            get { return settings_; }
            set { settings_ = value as Settings; }
        }
        private Settings settings_ = new Settings();

        #region Фабричные функции

        protected override Step_FileName Create_Step_FileName()
        {
            // The file-name step is the only step given the settings instance directly.
            return new Step_FileName(settings_);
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
            return new Step_ConflictsBase();
        }

        protected override AbstractImporterBase Create_Importer(IHomeBase home, IEnumerable source, int count)
        {
            // The home must implement IHome, or the cast throws.
            return new ImporterFromObjects((IHome)home, source, count);
        }

        #endregion      //  Фабричные функции

        protected override void ApplyConflicts()
        {
        }

        public void SetHome(IImportSettings import_settings)
        {
            // Must come before OrigHome is set, because the OrigHome setter reads
            // ImportSettings.Checker.
            ImportSettings = import_settings;
            OrigHome = import_settings.Home;
        }

        public IHomeBase OrigHome
        {
            get { return m_OrigHome; }
            // Each assignment also replaces m_Home with a new Smart.Home that wraps the given home
            // and the current settings' Checker.
            set
            {
                m_OrigHome = value;
                m_Home = new GALRIRIX.Economic.Objects.Smart.Home((IHome) m_OrigHome, ImportSettings.Checker);
            }
        }
    }




}
