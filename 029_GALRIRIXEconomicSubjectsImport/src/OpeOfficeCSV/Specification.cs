/*
 * Registers the OpenOffice CSV format, which feeds the parsers through a row source and has no
 * direct importer. Before building the source, it fills in default CSV properties when the stored
 * ones are still untouched.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSV_AO;
using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Subjects.Import.OpeOfficeCSV
{
    public class Specification : GALRIRIX.Economic.Import.FileTypeSpecification
    {

        public Specification()
            : base
                (
                    GALRIRIX.Economic.Import.SourceType.OpenOfficeScv,
                    "Формат OpenOffice CSV (CSV)",
                    "CSV",
                    "CSV (*.csv)"
                )
        {
        }

        public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
        {
            return (null); // нет такой возможности
        }

        public override ISourceBatch CreateSourceBatch(SettingsBase settings)
        {
            // The direct cast throws InvalidCastException if the wizard passes settings of any
            // other type.
            Settings s = (Settings)settings;
            // Properties that compare equal to a freshly built CSVProperties are treated as never
            // configured. They get a comma delimiter, a double quote as EndString and the 1251
            // Cyrillic encoding entry. Otherwise the stored values are used unchanged.
            if (s.CsvProperty.Equals(new CSVProperties()))
            { // типа значения не проставлялись при создании экземпляра - установить свои
                s.CsvProperty.WithDelimiter = true;
                s.CsvProperty.Encoding = "1251: Кириллица (Windows)";
                s.CsvProperty.EndString = '"';
                s.CsvProperty.Delimiter = ',';
                s.CsvProperty.FloodDelimiter = false;
            }
            return
                new CSVConnection
                    (
                        settings.file_name,
                        s.CsvProperty
                    );
        }

    }
}
