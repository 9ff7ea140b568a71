/*
 * Registers the XML format for subject import. It is read by a whole-file importer built from the
 * file name and offers no row source, so CreateSourceBatch returns null.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import.XML
{
    public class Specification : FileTypeSpecification
	{
		public Specification()
            : base
                (
                    SourceType.XML,
                    "XML-файл (XML)",
                    "XML",
                    "XML (*.xml)"
                )
		{
		}

        public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
            ImporterFromXMLFile result = new ImporterFromXMLFile((IHome)home, settings.file_name, false);
            // As with the older CSV format, the note records the import source unless the
            // suppressing option is ticked.
            result.WriteImportSourceToNote = !settings.options.OptDoNotNoteImportSource.Checked;
            return (result);
		}

        public override ISourceBatch CreateSourceBatch(SettingsBase settings)
        {
            return (null); // нет такой возможности
        }

    }
}
