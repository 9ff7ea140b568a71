/*
 * A variant of the subject-import wizard that keeps its own settings field, built with a fixed
 * list of five options. It swaps in Step_FormatForColumnsGARTARO for the column-format step and
 * inherits everything else from StepAssembly.
 */
using GALRIRIX;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    /// <summary>
    /// Класс, создающий шаги для импорта в Альтаир:Мэнеджмент Аутсорсинга
    /// </summary>
    public class StepAssemblyGARTARO : StepAssembly
    {
        private Settings m_Settings;

        protected override SettingsBase Settings
        {
            get
            {
                if (m_Settings == null)
                    m_Settings = CreateSettings();
                return m_Settings;
            }
            set
            {
                m_Settings = value as Settings;
            }
        }

        public StepAssemblyGARTARO() { }

        public StepAssemblyGARTARO(ImportSettings import_settings) : base(import_settings) { }

        protected Settings CreateSettings()
        {
            Settings result = new Settings();
            // The list holds the option instances of these same settings, so ticking an entry
            // changes what settings.options exposes. Because Settings is overridden, the base's
            // NotShowOptUpdateContragents filtering runs on this list, which contains
            // OptUpdateContragents.
            Options o = (Options)result.options;
            result.options.ListOptions = 
                new Option[]
                    {
                        o.OptDoNotCheckDuplicates,
                        o.OptVerboseOutput,
                        o.OptDoNotNoteImportSource,
                        o.OptWriteAbsolutePathForFile,
                        o.OptUpdateContragents
                    };
            return (result);
        }

        protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
        {
            return new Step_FormatForColumnsGARTARO();
        }

    }
}
