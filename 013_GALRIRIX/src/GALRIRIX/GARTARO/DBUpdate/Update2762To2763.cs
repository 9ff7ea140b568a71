/*
 * Adds one fixed row to DocumentParams as the 2.76.2 to 2.76.3 database step. Update logs the step
 * and calls UpdateParams, which parses three ids from DocumParamValues and looks for a match among
 * the rows ParamBO.GetAll returns. It runs the INSERT, with parent_action_id left NULL, only when
 * no match is found, so a later run after the row exists inserts nothing.
 */
using log4net;
using System;
using System.Data;
using System.Linq;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update2762To2763
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(Update2762To2763));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Start update documentParams {0}", "2.76.2 -- 2.76.3");
            UpdateParams(connection);
        }

        /// <summary>
        /// Three quoted GUIDs in the order document_id, param_id, parent_id, each one followed by a
        /// semicolon.
        /// </summary>
        private static string DocumParamValues =
            "'{000000A6-0000-0000-0000-000000000000}';'{000000FC-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";

        private static void UpdateParams(IDbConnection con)
        {
            try
            {
                var queryParams = @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                var paramDS = ParamBO.GetAll();
                if(DocumParamValues != null)
                {
                    var field_values = DocumParamValues.Replace("'", "");
                    // Removing the quotes and then splitting on ';' gives four parts, the last one
                    // empty because of the trailing semicolon; only val[0] to val[2] are read.
                    var val = field_values.Split(new[] { ';' });
                    // A row counts as present only when all three ids match; a row that differs in
                    // any one of them leads to an insert.
                    var row = paramDS.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(d => d.document_id == new Guid(val[0])
                    && d.param_id == new Guid(val[1]) && d.parent_id == new Guid(val[2]));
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
                // Any failure, including a malformed GUID in the string, reaches the caller
                // wrapped in a new Exception that keeps the original as its inner exception.
                throw new Exception("Ошибка при обновлении параметров документа", e);
            }
        }
    }
}
