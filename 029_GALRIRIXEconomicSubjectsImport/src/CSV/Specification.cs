/*
 * Registers the older CSV format for subject import. A whole-file importer built from the chosen
 * file name reads it, and it offers no row source, so CreateSourceBatch returns null.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import.CSV
{
    public class Specification : GALRIRIX.Economic.Import.FileTypeSpecification
	{

        public Specification()
            : base
                (
                    GALRIRIX.Economic.Import.SourceType.CSV,
                    "Старый формат CSV-файл (CSV)",
                    "CSV",
                    "CSV (*.csv)"
                )
        {
        }

        public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
        {
            ImporterFromCSV result = new ImporterFromCSV((IHome)home, settings.file_name);
            // The import source is written to the note unless the user ticked the option that
            // suppresses it.
            result.WriteImportSourceToNote = !settings.options.OptDoNotNoteImportSource.Checked;
            return (result);
        }

        public override ISourceBatch CreateSourceBatch(SettingsBase settings)
        {
            return (null); // нет такой возможности
        }

	}
}
