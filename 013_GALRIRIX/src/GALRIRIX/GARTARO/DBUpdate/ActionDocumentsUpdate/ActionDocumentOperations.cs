/*
 * Reads and deletes the records that link a document to an action within a procedure type, inside
 * the caller's transaction. All three methods are static and share no state. Each builds a command
 * on the given connection, binds the ids it needs, and either fills a new ActionDocumentDS or runs
 * a DELETE. Any failure is rethrown as a BOException with the original as its inner exception.
 */
using System;
using System.Data;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate.ActionDocumentsUpdate
{
    public static class ActionDocumentOperations
    {
        /// <summary>
        /// Метод для получения документов, связанных с мероприятием по идентификатору документа
        /// </summary>
        /// <param name="documentId">Идентификатор документа</param>
        public static ActionDocumentDS GetByDocumentId(IDbConnection conn, IDbTransaction updateDbTrans, Guid documentId)
        {
            // Joins the link to its procedure type, action and document, and also requires the
            // action to belong to the same procedure type. A link with no match in any of those
            // tables is therefore left out of the result.
            string queryText =
            "SELECT AD.procedure_id, AD.action_id, AD.document_id, AD.custom, P.name AS p_name, P.shortname AS p_shortname,"
            + " A.name AS a_name, A.priority AS a_priority, D.name AS d_name, D.custom As is_custom, D.type As doctype"
            + " FROM ActionDocument AS AD, ProcedureList AS P, ActionList AS A, Document AS D"
            + " WHERE AD.document_id=@document_id AND P.procedure_id = AD.procedure_id AND A.action_id = AD.action_id"
            + " AND A.procedure_id = AD.procedure_id AND D.document_id = AD.document_id";

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = queryText;
                    cmd.Transaction = updateDbTrans;
                    cmd.AddWithValue("@document_id", documentId);
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(conn);
                    // Maps the provider's default result name onto the typed ActionDocument table,
                    // so Fill loads that table.
                    adapter.TableMappings.Add("Table", "ActionDocument");
                    adapter.SelectCommand = cmd;
                    ActionDocumentDS dataset = new ActionDocumentDS();
                    // The dataset comes back empty when the document has no links.
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении мероприятия", ex);
            }
        }

        /// <summary>
        /// Метод для возвращения документов по идентификаторам документа, мероприятия и профиля
        /// </summary>
        /// <param name="documentId">Идентификатор документа</param>
        /// <param name="actionId">Идентификатор мероприятия</param>
        /// <param name="procedureId">Идентификатор профиля</param>
        public static ActionDocumentDS GetByDocumentAndActionAndProcedure(IDbConnection conn, IDbTransaction updateTrans, Guid documentId, Guid actionId, Guid procedureId)
        {
            // Reads only the link table itself and adds no names from other tables, so at most the
            // rows for this exact document, action and procedure-type triple are returned.
            string queryText =
            "SELECT AD.procedure_id, AD.action_id, AD.document_id, AD.custom FROM ActionDocument AS AD"
            + " WHERE AD.procedure_id=@procedure_id AND AD.document_id=@document_id AND AD.action_id = @action_id";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = queryText;
                    cmd.Transaction = updateTrans;
                    // The parameters are added in the same order as their placeholders appear in
                    // the query, which keeps them correct for a provider that binds by position.
                    cmd.AddWithValue("@procedure_id", procedureId);
                    cmd.AddWithValue("@document_id", documentId);
                    cmd.AddWithValue("@action_id", actionId);
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(conn);
                    adapter.TableMappings.Add("Table", "ActionDocument");
                    adapter.SelectCommand = cmd;
                    ActionDocumentDS dataset = new ActionDocumentDS();
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении мероприятия по идентификаторам типа процедуры, документа и мероприятия", ex);
            }
        }

        /// <summary>
        /// Метод для удаления ссылки на документ для мероприятия и профиля
        /// </summary>
        /// <param name="documentId">Идентификатор документа</param>
        /// <param name="procedureId">Идентификатор профиля</param>
        /// <param name="actionId">Идентификатор мероприятия</param>
        public static void Delete(IDbConnection conn, IDbTransaction updateTrans, Guid documentId, Guid procedureId, Guid actionId) 
        {
            // Removes only the link for this triple and leaves the document, action and
            // procedure-type records themselves in place.
            string queryText = "DELETE FROM ActionDocument WHERE procedure_id = @procedure_id AND action_id = @action_id AND document_id = @document_id";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = queryText;
                    cmd.Transaction = updateTrans;
                    // Added in the order of the WHERE clause, so that a provider binding by
                    // position still matches each value to its column.
                    cmd.AddWithValue("@procedure_id", procedureId);
                    cmd.AddWithValue("@action_id", actionId);
                    cmd.AddWithValue("@document_id", documentId);
                    // Succeeds without error when no link matches, because the affected-row count
                    // is not checked.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при удалении меропрития", ex);
            }
        }
    }
}
