/*
 * Adds one fixed document-to-group link to DocumentGroupValues unless a loaded copy of that table
 * already contains it. Update logs the step and calls InsertInDocumentGroupValues, which runs its
 * insert on the given connection without setting a transaction.
 */
using System;
using System.Data;
using OleDb = System.Data.OleDb;
using log4net;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data;
using System.Linq;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update31101To31102
    
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update31101To31102));
                
        public void Update(System.Data.IDbConnection connection)
        {
            log.InfoFormat("Start update documentGroupValues {0}", "3.110.1 -- 3.110.2");

            //adding new procedure document
            InsertInDocumentGroupValues(connection);
        }
        
        /// <summary>
        /// The pair is kept as quoted, semicolon-separated text. The first call rewrites this
        /// static field without the quotes, and splitting it gives the two ids plus an empty third
        /// field, which is ignored. Later calls find no quotes and get the same ids.
        /// </summary>
        private static string insertDocGrCommand = "'{0000004C-0000-0000-0000-000000000000}';'{0000000A-0000-0000-0000-000000000000}';";
        
        private static void InsertInDocumentGroupValues(System.Data.IDbConnection conn)
        {
            try
            {
                // Existing links come from DocumentGroupValuesBO.GetAll rather than from conn. The
                // insert runs only when that set lacks the pair.
                DocumentGroupValuesDS ds = DocumentGroupValuesBO.GetAll();
                string insertCommand = "INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@document_id, @documentgroup_id);";
                // добавление документа
                if (insertDocGrCommand != null)
                {
                    insertDocGrCommand = insertDocGrCommand.Replace("'", "");
                    string[] ids = insertDocGrCommand.Split(new char[] { ';' });

                    DocumentGroupValuesDS.DocumentGroupValuesRow row = ds.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>().FirstOrDefault(g =>
                        g.document_id == new Guid(ids[0])
                        && g.documentgroup_id == new Guid(ids[1]));
                    if (row == null)
                    {
                        IDbCommand cmd = conn.CreateCommand();
                        cmd.CommandText = insertCommand;
                        cmd.AddWithValue("@document_id", new Guid(ids[0]));
                        cmd.AddWithValue("@documentgroup_id", new Guid(ids[1]));
                        cmd.ExecuteNonQuery();
                    }
                }

            }
            catch (Exception ex)
            {
                // Any failure, a Guid parse error included, is rethrown wrapped, with the cause
                // kept as the inner exception.
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }
    }
}
