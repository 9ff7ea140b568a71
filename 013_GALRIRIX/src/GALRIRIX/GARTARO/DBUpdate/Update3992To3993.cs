/*
 * Adds one fixed DocumentParams row as the 3.99.2 to 3.99.3 database step. Update logs the step
 * and calls UpdateParams. That method inserts the row, with parent_action_id NULL, only if
 * ParamBO.GetAll returns no row with the same document, param and parent ids.
 */
using log4net;
using System;
using System.Data;
using System.Linq;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public class Update3992To3993
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(Update3992To3993));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Start update documentParams {0}", "3.99.2 -- 3.99.3");
            UpdateParams(connection);
        }

        /// <summary>
        /// Gives document_id, param_id and parent_id in that order, each quoted and terminated by
        /// ';'.
        /// </summary>
        private static string DocumParamValues =
            "'{00000038-0000-0000-0000-000000000000}';'{0000013D-0000-0000-0000-000000000000}';'{00000000-0000-0000-0000-000000000000}';";

        private static void UpdateParams(IDbConnection con)
        {
            try
            {
                var queryParams = @"INSERT INTO DocumentParams (document_id, param_id, parent_id, parent_action_id) VALUES (@document_id,@param_id,@parent_id, NULL);";
                var paramDS = ParamBO.GetAll();
                if(DocumParamValues != null)
                {
                    var field_values = DocumParamValues.Replace("'", "");
                    // After the quotes are removed, the split gives the three ids plus an empty
                    // fourth element from the final semicolon.
                    var val = field_values.Split(new[] { ';' });
                    var row = paramDS.Params.Cast<ParamsDS.ParamsRow>().FirstOrDefault(d => d.document_id == new Guid(val[0])
                    && d.param_id == new Guid(val[1]) && d.parent_id == new Guid(val[2]));
                    // A match on all three ids means the row already exists, so the step writes
                    // nothing when it is run again.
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
                // Errors from GUID parsing, loading or the INSERT reach the caller as a new
                // Exception that holds the original as its inner exception.
                throw new Exception("Ошибка при обновлении параметров документа", e);
            }
        }
    }
}
