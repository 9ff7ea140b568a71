/*
 * Moves a fixed document from one group to another in DocumentGroupValues by deleting one fixed
 * pair and inserting another, both inside the caller's transaction. UpdateDocumentGroupValues31302
 * runs the step only for one exact database version. InsertInDocumentGroupValues loads a snapshot
 * once through GetDocumentGroupValues and checks each pair against it, so both the delete and the
 * insert depend on what that query returns.
 */
using System;
using System.Data;
using System.Linq;
using log4net;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update31301To31302
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update31301To31302));

        /// <summary>
        /// Both pairs share the same first id and differ only in the group id. Like the insert
        /// pair, this static text loses its quotes on first use, and later calls split the already
        /// stripped text into the same ids.
        /// </summary>
        private static string deleteDocGrCommand = "'{0000293D-0000-0000-0000-000000000000}';'{00000011-0000-0000-0000-000000000000}';";
        private static string insertDocGrCommand = "'{0000293D-0000-0000-0000-000000000000}';'{0000000B-0000-0000-0000-000000000000}';";

        public static void UpdateDocumentGroupValues31302(System.Version versionDB, System.Data.IDbConnection oleDbConnection, System.Data.IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build == 2)
            {
                Update31301To31302 update = new Update31301To31302();
                update.Update(oleDbConnection, updateTrans);
            }
        }
        public void Update(System.Data.IDbConnection connection, System.Data.IDbTransaction tr)
        {
            log.InfoFormat("Start update documentGroupValues {0}", "3.130.1 -- 3.130.2");

            //adding new procedure document
            InsertInDocumentGroupValues(connection, tr);
        }
        private static void InsertInDocumentGroupValues(System.Data.IDbConnection conn, System.Data.IDbTransaction trans)
        {
            try
            {
                // The snapshot is taken once, before the delete, and is not refreshed for the
                // insert check.
                DocumentGroupValuesDS ds = GetDocumentGroupValues(conn, trans);

                string deleteCommand = "DELETE FROM DocumentGroupValues WHERE document_id=@document_id AND documentgroup_id=@documentgroup_id;";
                // удаление 
                if (deleteDocGrCommand != null)
                {
                    deleteDocGrCommand = deleteDocGrCommand.Replace("'", "");
                    string[] ids = deleteDocGrCommand.Split(new char[] { ';' });

                    DocumentGroupValuesDS.DocumentGroupValuesRow row = ds.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>().FirstOrDefault(g =>
                        g.document_id == new Guid(ids[0])
                        && g.documentgroup_id == new Guid(ids[1]));
                    // The delete runs only if the joined snapshot shows the link.
                    if (row != null)
                    {
                        using (IDbCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = deleteCommand;
                            // Each command carries the caller's transaction, so its changes commit
                            // or roll back with it. OleDb also refuses to run a command that lacks
                            // the transaction while one is pending on the connection.
                            cmd.Transaction = trans;
                            cmd.AddWithValue("@document_id", new Guid(ids[0]));
                            cmd.AddWithValue("@documentgroup_id", new Guid(ids[1]));
                            cmd.ExecuteNonQuery();
                        }
                    }

                }


                string insertCommand = "INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@document_id, @documentgroup_id);";
                // добавление документа
                if (insertDocGrCommand != null)
                {
                    insertDocGrCommand = insertDocGrCommand.Replace("'", "");
                    string[] ids = insertDocGrCommand.Split(new char[] { ';' });

                    DocumentGroupValuesDS.DocumentGroupValuesRow row = ds.DocumentGroupValues.Cast<DocumentGroupValuesDS.DocumentGroupValuesRow>().FirstOrDefault(g =>
                        g.document_id == new Guid(ids[0])
                        && g.documentgroup_id == new Guid(ids[1]));
                    // The insert runs only when the snapshot lacks the pair. The inner joins drop
                    // a link whose document or group is missing from Document or DocumentGroup, so
                    // such a link looks absent.
                    if (row == null)
                    {
                        using (IDbCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = insertCommand;
                            cmd.Transaction = trans;
                            cmd.AddWithValue("@document_id", new Guid(ids[0]));
                            cmd.AddWithValue("@documentgroup_id", new Guid(ids[1]));
                            cmd.ExecuteNonQuery();
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }

        /// <summary>
        /// Fills the typed dataset through an adapter matched to the connection type. A document
        /// tied to several actions yields one row per action link; the checks above need only one
        /// match.
        /// </summary>
        private static DocumentGroupValuesDS GetDocumentGroupValues(System.Data.IDbConnection conn, System.Data.IDbTransaction trans)
        {
            // Joins over five tables. A group link whose document is not tied to any action
            // is still loaded, with empty action columns.
            string selectCommand = "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id AS procedure_id, AD.action_id AS action_id, D.name AS documentname, D.custom AS customdoc, A.name AS actionname, D.extend AS extend, D.template AS template, D.description AS docdescription, D.excluded as excluded, D.ref_document_id as ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority FROM (((DocumentGroupValues AS DG INNER JOIN Document AS D ON DG.document_id=D.document_id) INNER JOIN DocumentGroup AS G ON DG.documentgroup_id=G.documentgroup_id) LEFT JOIN ActionDocument AS AD ON DG.document_id=AD.document_id) LEFT JOIN ActionList AS A ON A.action_id = AD.action_id ";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = selectCommand;
                    cmd.Transaction = trans;
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(conn);
                    adapter.SelectCommand = cmd;
                    // Maps the adapter's default result name, Table, onto the typed
                    // DocumentGroupValues table. Without this mapping, Fill would add a new table
                    // named Table and leave the typed one empty.
                    adapter.TableMappings.Add("Table", "DocumentGroupValues");
                    DocumentGroupValuesDS ds = new DocumentGroupValuesDS();
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                // Failures are rethrown as BOException, with the cause kept as the inner
                // exception.
                throw new BOException("Произошла ошибка при получении списка документов", ex);
            }
        }
    }
}
