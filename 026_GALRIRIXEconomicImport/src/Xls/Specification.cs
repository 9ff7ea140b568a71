/*
 * Defines the Excel file source kind. It builds no importer directly, so the wizard opens a
 * TableConnection on the chosen file and goes through table and column selection.
 */
namespace GALRIRIX.Economic.Import.Xls
{
	public class Specification : FileTypeSpecification
	{
		public Specification()
			: base(SourceType.XLS, "Excel файл (XLS)", "XLS;*.XLSX", "Excel файл XLS (*.xls, *.xlsx)")
		{
		}

		public override AbstractImporterBase CreateImporter(GALRIRIX.Economic.Import.SettingsBase settings, GALRIRIX.Economic.Import.IHomeBase home)
		{
			return null;
		}

		public override ISourceBatch CreateSourceBatch(GALRIRIX.Economic.Import.SettingsBase settings)
		{
			return new TableConnection(settings.file_name);
		}
	}
}
