/*
 * Applies two fixed inserts as the 3.96.2 step. Update runs UpdateParams first, then
 * UpdateActionDocument. Both methods follow the same pattern: strip the quotes from a
 * semicolon-separated string of GUIDs and split it. Each then looks for a row with the same ids in
 * a set loaded through a BO class and inserts only when none matches. An exception in UpdateParams
 * propagates out of Update, so the ActionDocument step is then not attempted.
 */
using log4net;
using System;
using System.Data;
using System.Linq;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update3962To3963
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(Update3962To3963));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Start update documentParams {0}", "3.96.2 -- 3.66.3");
            UpdateParams(connection);
            UpdateActionDocument(connection);
        }

        /// <summary>
        /// Holds the document_id, param_id and parent_id for the DocumentParams row, in that order,
        /// each quoted and followed by a semicolon.
        /// </summary>
        private static string DocumParamValues =
            "'{000001BD-0000-0000-0000-000000000000}';'{00000285-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";

        private static void UpdateParams(IDbConnection con)
        {
            try
            {
                var queryParams = @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                var paramDS = ParamBO.GetAll();
                if (DocumParamValues != null)
                {
                    var field_values = DocumParamValues.Replace("'", "");
                    // Because of the trailing ';' the split yields an empty last element; indexes
                    // 0 to 2 hold the three ids.
                    var val = field_values.Split(new[] { ';' });
                    var row = paramDS.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(d => d.document_id == new Guid(val[0])
                    && d.param_id == new Guid(val[1]) && d.parent_id == new Guid(val[2]));
                    // The row is written only when no loaded row carries all three matching ids,
                    // so running the step again after the row exists adds nothing.
                    if (row == null)
                    {
                        var cmd = DBUpdateFactory.CreateDbCommand(queryParams, con);
                        cmd.AddParameterWithValue("@document_id", new Guid(val[0]), DbType.Guid);
                        cmd.AddParameterWithValue("@param_id", new Guid(val[1]), DbType.Guid);
                        cmd.AddParameterWithValue("@parent_id", new Guid(val[2]), DbType.Guid);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при обновлении параметров документа", e);
            }
        }

        /// <summary>
        /// Holds the procedure_id, action_id and document_id for the ActionDocument row, in that
        /// order.
        /// </summary>
        private static string ActDocvalues = "'{00000006-0000-0000-0000-000000000000}';'{00000476-0000-0000-0000-000000000000}';'{00002813-0000-0000-0000-000000000000}';'False';";
        private static void UpdateActionDocument(IDbConnection con)
        {
            try
            {
                // Fills only the three id columns of ActionDocument.
                var queryParams = @"INSERT INTO ActionDocument (procedure_id,action_id,document_id) VALUES (@procedure_id,@action_id,@document_id);";
                var actionDocument = ActionDocumentBO.GetAll();
                if (ActDocvalues != null)
                {
                    var field_values = ActDocvalues.Replace("'", "");
                    var val = field_values.Split(new[] { ';' });
                    // Looks up an existing link among the rows loaded by ActionDocumentBO.GetAll,
                    // and requires all three ids to be equal.
                    var row = actionDocument.ActionDocument.Cast<ActionDocumentDS.ActionDocumentRow>()
                        .FirstOrDefault(d => d.procedure_id == new Guid(val[0])
                    && d.action_id == new Guid(val[1]) && d.document_id == new Guid(val[2]));
                    if (row == null)
                    {
                        // This insert builds its command with con.CreateCommand and AddWithValue,
                        // not through DBUpdateFactory.CreateDbCommand with explicit DbType values
                        // as UpdateParams does.
                        var cmd = con.CreateCommand();
                        cmd.CommandText = queryParams;
                        cmd.AddWithValue("@procedure_id", new Guid(val[0]));
                        cmd.AddWithValue("@action_id", new Guid(val[1]));
                        cmd.AddWithValue("@document_id", new Guid(val[2]));
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                // Wraps any failure, such as a bad GUID or a failed insert, in a new Exception and
                // keeps the cause as the inner exception.
                throw new Exception("Ошибка при обновлении спика документов в мероприятиях", e);
            }
        }
    }

}
