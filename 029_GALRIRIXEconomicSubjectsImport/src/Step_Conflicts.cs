/*
 * Exports import conflicts to an XML file by collecting the incoming record (m_New) of each
 * conflict and passing that list to ExporterToXMLFile.
 */
using System.Collections;
using GALRIRIX.Common;
using GALRIRIX.Economic.Import;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class Step_Conflicts : Step_ConflictsBase
    {
        #region Override methods

        /// <summary>
        /// Экспорт конфликтов в файл
        /// </summary>
        /// <param name="m_Conflicts">список конфликтов</param>
        /// <param name="file_name">имя файла</param>
        protected override void ExporterToXMLFile(ArrayList m_Conflicts, string file_name)
        {
            // Only the new side of each conflict is written, in the order of the conflict list.
            ArrayList exportConflicts = new ArrayList();
            foreach (Conflict conflict in m_Conflicts)
                exportConflicts.Add(conflict.m_New);
            new ExporterToXMLFile(exportConflicts, file_name).Do();
        }
        #endregion
    }
}
