/*
 * Adds one document to the Document table and repoints an ActionDocument link to it, as the step
 * for a database at version 3.130. UpdateDocument3130 decides whether the step applies and creates
 * an instance. UpdateDocument loads every Document row through GetDocumentDS and inserts the new
 * document only if no row matches its id, type, name and template. It then deletes the link from
 * the action and procedure to the previous document and inserts one to the new document. Every
 * command is bound to the caller's transaction, so the caller decides whether the three writes are
 * committed together.
 */
using log4net;
using System;
using System.Data;
using System.Linq;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class UpdateDocument31201To3130
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(Update2762To2763));

        public static void UpdateDocument3130(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // System.Version reports Build as -1 when only major and minor were given, so this
            // matches a version of exactly 3.130 and not, for example, 3.130.0 or 3.130.2.
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build < 0)
            {
                var update = new UpdateDocument31201To3130();
                update.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction tr)
        {
            _log.InfoFormat("Start update Document {0}", "3.120.1 -- 3.130");
            UpdateDocument(connection, tr);
        }

        /// <summary>
        /// Holds three fields separated by ';': an unquoted document id, then the quoted name and
        /// the quoted template path. The template holds a single backslash once the C# escape is
        /// read. Every apostrophe is stripped before use, so neither the name nor the path can keep
        /// one.
        /// </summary>
        private static string Doc202details = "{0000293D-0000-0000-0000-000000000000};'Заключение о наличии (отсутствии) признаков преднамеренного и (или) фиктивного банкротства';'Реализация\\Заключение о наличии признаков фиктивного и преднамеренного банкротства.doc'";
        private static void UpdateDocument(IDbConnection con, IDbTransaction trans)
        {
            try
            {
                // Inserts the document as type 4 with extend and description supplied as
                // parameters. All other flags are fixed at false, and the remaining columns are
                // left NULL.
                var dataSetQuery = @"INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, r_name, r_addr, custom, extend, onblank, blank_id, description, excluded, ref_document_id, checksumm, elems, fields) VALUES (@document_id, 4, @name, @template, false, false, NULL, NULL, NULL, false, @extend, false, NULL, @description, false, NULL, NULL, NULL, NULL);";

                var ds = GetDocumentDS(con, trans);

                if(Doc202details !=null)
                {
                    var field_values = Doc202details.Replace("'", "");
                    // The string has no trailing ';', so the split gives exactly three parts: the
                    // id, the name and the template.
                    var val = field_values.Split(new[] { ';' });
                    // Matching needs the id, type 4, the name and the template to all be equal. A
                    // row with the same id but a different name or template counts as absent, and
                    // the insert is attempted.
                    var row = ds.Document.Cast<DocumentDS.DocumentRow>().FirstOrDefault(d => d.document_id == new Guid(val[0]) && d.type == 4
                    && d.name == val[1] && d.template == val[2]);
                    // The link swap below sits inside this branch. When the document already
                    // exists, the ActionDocument rows are left untouched as well.
                    if (row == null)
                    {
                        using (var cmd = con.CreateCommand())
                        {
                            cmd.Transaction = trans;
                            cmd.CommandText = dataSetQuery;
                            cmd.AddWithValue("@document_id", new Guid(val[0]));
                            cmd.AddWithValue("@name", val[1]);
                            cmd.AddWithValue("@template", val[2]);
                            cmd.AddWithValue("@extend", "word");
                            cmd.AddWithValue("@description", string.Empty);
                            cmd.ExecuteNonQuery();
                        }

                        // Removes the old document's link from the action in the procedure before
                        // the same action and procedure are linked to the new document id.
                        var deleteQueryString = "DELETE FROM ActionDocument WHERE action_id = @action_id AND document_id = @document_id AND procedure_id = @procedure_id;";
                        var insertQueryString = "INSERT INTO ActionDocument (procedure_id, action_id, document_id) VALUES (@procedure_id, @action_id, @document_id);";

                        Guid actionIdOld = new Guid("{00000492-0000-0000-0000-000000000000}");
                        Guid docIdOld = new Guid("{0000293B-0000-0000-0000-000000000000}");
                        Guid docIdNew = new Guid("{0000293D-0000-0000-0000-000000000000}");
                        Guid procedureIdOld = new Guid("{0000000A-0000-0000-0000-000000000000}");

                        using (var command = con.CreateCommand())
                        {
                            command.Transaction = trans;
                            command.CommandText = deleteQueryString;
                            command.AddWithValue("@action_id", actionIdOld);
                            command.AddWithValue("@document_id", docIdOld);
                            command.AddWithValue("@procedure_id", procedureIdOld);
                            command.ExecuteNonQuery();
                        }

                        // Runs only after the delete, so the action ends up linked to docIdNew,
                        // which is the id inserted above.
                        using (var command = con.CreateCommand())
                        {
                            command.Transaction = trans;
                            command.CommandText = insertQueryString;
                            command.AddWithValue("@procedure_id", procedureIdOld);
                            command.AddWithValue("@action_id", actionIdOld);
                            command.AddWithValue("@document_id", docIdNew);
                            command.ExecuteNonQuery();
                        }
                    }
                }   
            }
            catch (Exception e)
            {
                // Any failure inside the step is rethrown as a new Exception with the original
                // attached as its inner exception. Undoing earlier writes is left to the caller's
                // transaction.
                throw new Exception("Ошибка при обновлении документов", e);
            }
        }

        /// <summary>
        /// Reads the whole Document table inside the given transaction, so the existence check sees
        /// rows the caller has already written in it.
        /// </summary>
        private static DocumentDS GetDocumentDS(IDbConnection con, IDbTransaction trans)
        {
            var selectSql = @"SELECT document_id, type, name, template, copy_file, add_reports, mail_type, r_name, r_addr, custom, extend, onblank, blank_id, description, excluded, ref_document_id, checksumm, elems, fields FROM Document";

            using (var selectCommand = con.CreateCommand())
            {
                selectCommand.CommandText = selectSql;
                selectCommand.Transaction = trans;
                var adapter = DBUpdateFactory.GetAdapter(con);
                // A DataAdapter names its first result set "Table". Mapping that name to
                // "Document" makes Fill load rows into the typed DocumentDS.Document table that
                // UpdateDocument queries. Any mappings the adapter already carried are cleared
                // first.
                adapter.TableMappings.Clear();
                adapter.TableMappings.Add("Table", "Document");
                adapter.SelectCommand = selectCommand;
                var dataSet = new DocumentDS();
                adapter.Fill(dataSet);
                return dataSet;
            }
        }
    }
}
