/*
 * Runs a whole subject import from a spreadsheet without the wizard. The constructor opens the
 * sheet named in saved XML settings, parses every row as one block, approves all parsed subjects
 * and writes them to an XML result file. If either input file is missing, it returns without doing
 * anything. DeserializeSettings reads the settings with DTD processing ignored and no external
 * resolver.
 */
using System.IO;
using GALRIRIX.Economic.Import;
using System.Data;
using System.Xml.Serialization;
using System.Xml;
using GALRIRIX.Economic.Import.Xls;
using System.Collections;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class TestImportXLS
    {
        private ISourceBatch InputFile;

        public TestImportXLS(string XLS_FileName_input, string XML_SettingsFilename_input, string XML_ResultFilename_output, GALRIRIX.Common.ITimeProvider m_TimeProvider)
        {
            if (!File.Exists(XLS_FileName_input) || !File.Exists(XML_SettingsFilename_input))
                return;
            this.InputFile = new TableConnection(XLS_FileName_input);
            Settings settings = DeserializeSettings(XML_SettingsFilename_input);
            ISource source = this.InputFile.GetSource(settings.start_page);
            Step_ParseRows stepParseRows = new Step_ParseRows();
            // The time provider is stored in a static member, so it applies to every
            // Step_ParseRowsBase, not just this instance.
            Step_ParseRowsBase.m_TimeProvider = m_TimeProvider;
            // All rows of the chosen sheet are parsed as one block, and the accepted ones exported.
            stepParseRows.DataLoad(settings, source, source.Count);
            stepParseRows.ApproveAll();
            new ExporterToXMLFile(stepParseRows.ParsedSubjects, stepParseRows.ParsedSubjects_Count, XML_ResultFilename_output).Do();
            this.InputFile.Dispose();
        }
        private DataTable CreatePreviewTable(int number)
        {
            DataTable dataTable = new DataTable("test");
            // Relies on InputFile having been opened by the constructor.
            ISource source = this.InputFile.GetSource(number);
            Step_ChooseTable.FillDataTableForPreview(source, dataTable);
            return dataTable;
        }

        public Settings DeserializeSettings(string fileNameXML)
        {
            // The file must hold a serialized Settings root; malformed XML makes Deserialize throw
            // InvalidOperationException.
            XmlSerializer serializer = new XmlSerializer(typeof(Settings));
            StreamReader m_sr = new StreamReader(fileNameXML);
            XmlReaderSettings readerSettings = new XmlReaderSettings();
            readerSettings.DtdProcessing = DtdProcessing.Ignore;
            readerSettings.XmlResolver = null;
            XmlReader xmlReader = XmlReader.Create(m_sr, readerSettings);
            Settings settings = new Settings();
            settings = (Settings)serializer.Deserialize(xmlReader);
            xmlReader.Close();
            m_sr.Close();
            return settings;
        }
    }
}
