/*
 * Moves a fixed document from one group to another in DocumentGroupValues by deleting one pair and
 * inserting another, all inside the caller's transaction. Besides the joined snapshot, each
 * decision also asks the table directly through LinkExists. A pair is therefore found even when
 * the inner-join snapshot leaves it out. UpdateDocumentGroupValues3140 runs the step only when the
 * version has no build component.
 */
using System;
using System.Data;
using System.Linq;
using log4net;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update31303To3140
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update31303To3140));


        /// <summary>
        /// The static text is stripped of its quotes on first use. Splitting it yields the document
        /// id, the group id, and an empty third field that is ignored.
        /// </summary>
        private static string deleteDocGrCommand = "'{0000293B-0000-0000-0000-000000000000}';'{00000011-0000-0000-0000-000000000000}';";
        private static string insertDocGrCommand = "'{0000293B-0000-0000-0000-000000000000}';'{0000000B-0000-0000-0000-000000000000}';";

        public static void UpdateDocumentGroupValues3140(System.Version versionDB, System.Data.IDbConnection oleDbConnection, System.Data.IDbTransaction updateTrans)
        {
            // Build is -1 only when the Version was made from two parts. So 3.140 runs the step,
            // while 3.140.0 and 3.140.1 do not.
            if (versionDB.Major == 3 && versionDB.Minor == 140 && versionDB.Build < 0)
            {
                Update31303To3140 update = new Update31303To3140();
                update.Update(oleDbConnection, updateTrans);
            }
        }
        public void Update(System.Data.IDbConnection connection, System.Data.IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update documentGroupValues {0}", "3.130.3 -- 3.140");

            //adding new procedure document
            InsertInDocumentGroupValues(connection, updateTrans);
        }
        private static void InsertInDocumentGroupValues(System.Data.IDbConnection conn, System.Data.IDbTransaction trans)
        {
            try
            {
                // The snapshot is taken once, before the delete. The LinkExists queries below read
                // the current table state inside the transaction instead.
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
                    // The delete is issued when the snapshot or the table contains the pair. The snapshot
                    // holds a link only if it joins to a document, a group, an action link and an
                    // action.
                    if (row != null || LinkExists(conn, trans, new Guid(ids[0]), new Guid(ids[1])))
                    {
                        using (IDbCommand cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = deleteCommand;
                            // Set on every command, including the checks in LinkExists, so every
                            // read and write in this step shares the caller's transaction.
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
                    // The insert is skipped when the pair already appears in the snapshot or the table, so
                    // running the step twice adds nothing.
                    if (row == null && !LinkExists(conn, trans, new Guid(ids[0]), new Guid(ids[1])))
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
                // Any failure from the snapshot, from LinkExists or from either statement is
                // rethrown wrapped, with its cause kept inside.
                throw new Exception("Ошибка при обновлении групп документа", ex);
            }
        }

        /// <summary>
        /// Counts matching rows through the same transaction, so rows written earlier in it are
        /// seen. ExecuteScalar returns the count in whatever integer type the provider uses.
        /// Convert.ToInt32 accepts either an Int32 or an Int64, such as the result of a PostgreSQL
        /// COUNT.
        /// </summary>
        private static bool LinkExists(System.Data.IDbConnection conn, System.Data.IDbTransaction trans, Guid documentId, Guid groupId)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT COUNT(*) FROM DocumentGroupValues WHERE document_id=@document_id AND documentgroup_id=@documentgroup_id;";
                cmd.Transaction = trans;
                cmd.AddWithValue("@document_id", documentId);
                cmd.AddWithValue("@documentgroup_id", groupId);
                return Convert.ToInt32(cmd.ExecuteScalar()) > 0;
            }
        }

        /// <summary>
        /// Fills the typed dataset with one row per combination of group link, action link and
        /// action. Mapping the default result name Table onto DocumentGroupValues makes Fill load
        /// the typed table rather than add a new one.
        /// </summary>
        private static DocumentGroupValuesDS GetDocumentGroupValues(System.Data.IDbConnection conn, System.Data.IDbTransaction trans)
        {
            // These are inner joins. A group link whose document has no ActionDocument row is
            // absent from the snapshot, so the table itself is also checked before each change.
            string selectCommand = "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id AS procedure_id, AD.action_id AS action_id, D.name AS documentname, D.custom AS customdoc, A.name AS actionname, D.extend AS extend, D.template AS template, D.description AS docdescription, D.excluded as excluded, D.ref_document_id as ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority FROM DocumentGroupValues As DG, Document AS D, DocumentGroup AS G, ActionDocument AS AD, ActionList AS A WHERE DG.document_id=D.document_id AND DG.document_id=AD.document_id AND DG.documentgroup_id=G.documentgroup_id AND A.action_id = AD.action_id ";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = selectCommand;
                    cmd.Transaction = trans;
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(conn);
                    adapter.SelectCommand = cmd;
                    adapter.TableMappings.Add("Table", "DocumentGroupValues");
                    DocumentGroupValuesDS ds = new DocumentGroupValuesDS();
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                // The error is rethrown as BOException with the cause kept inside.
                // InsertInDocumentGroupValues then wraps it again in a plain Exception.
                throw new BOException("Произошла ошибка при получении списка документов", ex);
            }
        }
    }
}
