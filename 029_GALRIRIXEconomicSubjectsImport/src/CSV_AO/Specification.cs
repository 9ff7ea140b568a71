/*
 * Registers the newer CSV format, which works the opposite way from the older one. It supplies a
 * row source for the step-by-step parsers and offers no direct importer, so CreateImporter returns
 * null.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSV_AO;

namespace GALRIRIX.Economic.Subjects.Import.CSV_AO
{
    public class Specification : GALRIRIX.Economic.Import.FileTypeSpecification
	{

        public Specification()
            : base
                (
                    GALRIRIX.Economic.Import.SourceType.CSV_AO,
                    "Формат CSV (CSV)",
                    "CSV",
                    "CSV (*.csv)"
                )
        {
        }

        public override AbstractImporterBase CreateImporter
            (
                SettingsBase settings,
                IHomeBase home
            )
        {
            return (null); // нет такой возможности
        }

        public override ISourceBatch CreateSourceBatch(SettingsBase settings)
        {
            // The settings object must be a Settings instance. Otherwise the as-cast yields null
            // and reading CsvProperty throws NullReferenceException.
            return
                new CSVConnection
                    (
                        settings.file_name,
                        (settings as Settings).CsvProperty
                    );
        }

	}
}
