/*
 * Adds the property "видСобрания" with the value "очное" to the JSON of each Assembly row of type
 * 2 that lacks it. The static entry checks the version and creates a new instance. Update stores
 * the connection and transaction in fields, and the load and save steps read them from there. The
 * rows are loaded into an AssemblyDS, edited in memory and written back through a data adapter in
 * one batch.
 */
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.MettingUpdate
{
    /// <summary>
    /// Обновление данных комитета кредиторов до версии 3.22
    /// </summary>
    public class MettingUpdate32104to3220
    {
        private readonly ILog log = LogManager.GetLogger(typeof(MettingUpdate32104to3220));
        private IDbConnection connection;
        private IDbTransaction updateTrans;
        /// <summary>
        /// Becomes true once any row gets the new property and is never reset. Each static call
        /// makes a new instance, so it reflects only the current run.
        /// </summary>
        private bool isUpdate = false;

        /// <summary>
        /// Обновление данных комитета кредиторов, если версия совпадает с 3.210.4 или меньше 3.22
        /// </summary>
        public static void UpdateMetting3220(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // Build is -1 when the version has only two parts, so "3.220" passes this check while
            // "3.220.0" or "3.220.4" skip the update.
            if (versionDB.Major == 3 && versionDB.Minor == 220 && versionDB.Build < 0)
            {
                var convert = new MettingUpdate32104to3220();
                convert.Update(oleDbConnection, updateTrans);
            }
        }

        /// <summary>
        /// старт обновления собраний кредиторов
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.connection = connection;
            this.updateTrans = updateTrans;

            log.InfoFormat("Start update metting verson {0}", "3.210.4 -- 3.220");
            UpdateMettingPartTable();
        }

        /// <summary>
        /// Обновление данных собраний
        /// </summary>
        private void UpdateMettingPartTable()
        {
            try
            {
                var assemblyDS = new AssemblyDS();
                GetMeetingPartData(assemblyDS);
                AddVideType(assemblyDS);
            }
            catch (Exception ex)
            {
                // Any failure in loading, editing or saving, including the BOException thrown
                // below, reaches the caller as a plain Exception with the original as its inner
                // exception.
                throw new Exception("Ошибка при обновлении данных комитета кредиторов до версии 3.22", ex);
            }
        }

        /// <summary>
        /// заполняем новое дополнительное свойство
        /// </summary>
        /// <param name="avtoTypeDS"></param>
        private void AddVideType(AssemblyDS avtoTypeDS)
        {
            foreach (var assembly in avtoTypeDS.Assembly)
            {
                // Deserializing into a dictionary keeps every existing top-level property, so
                // serializing it again only adds the new key.
                Dictionary<string, object> jsonProperty = JsonConvert.DeserializeObject<Dictionary<string, object>>(assembly.json);

                // Rows that already have the key keep their JSON untouched, so a second run
                // changes nothing.
                if (jsonProperty.ContainsKey("видСобрания") == false)
                {
                    jsonProperty.Add("видСобрания", "очное");
                    assembly.json = JsonConvert.SerializeObject(jsonProperty);
                    isUpdate = true;
                }
            }

            // When no row changed, nothing is sent to the database.
            if (isUpdate)
                UpdateMeetingData(avtoTypeDS);
        }

        /// <summary>
        /// обновляем данные собраний
        /// </summary>
        /// <param name="updateDS"></param>
        private void UpdateMeetingData(AssemblyDS updateDS)
        {
            try
            {
                IDbDataAdapter adapter = connection.GetAdapter();
                // Maps the adapter's default source table "Table" to the Assembly table of the
                // data set, so Update finds the rows filled earlier.
                adapter.TableMappings.Add("Table", "Assembly");
                adapter.UpdateCommand = GetMeetingUpdateCommand();
                // Only rows whose json was reassigned are marked as modified, so the update
                // command runs once for each of those rows and skips the rest.
                adapter.Update(updateDS);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении собраний комитета кредиторов", ex);
            }
        }

        /// <summary>
        /// загружаем данные собраний
        /// </summary>
        /// <param name="assemblyDS"></param>
        private void GetMeetingPartData(AssemblyDS assemblyDS)
        {
            try
            {
                using (IDbCommand cur = connection.CreateCommand())
                {
                    cur.Transaction = updateTrans;
                    cur.CommandText = "SELECT * FROM Assembly WHERE type = 2";

                    IDbDataAdapter adapter = connection.GetAdapter();
                    adapter.TableMappings.Add("Table", "Assembly");
                    adapter.SelectCommand = cur;
                    // The same mapping makes Fill put the rows into the typed Assembly table
                    // rather than into a new table named "Table".
                    adapter.Fill(assemblyDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении собраний комитета кредиторов", ex);
            }
        }

        /// <summary>
        /// получение команды обновления собраний
        /// </summary>
        /// <returns></returns>
        private IDbCommand GetMeetingUpdateCommand()
        {
            IDbCommand cur = connection.CreateCommand();
            // No parameter values are set here; adapter.Update supplies them for each modified
            // row.
            cur.CommandText = "UPDATE Assembly SET json = @json WHERE assembly_id = @assembly_id";
            cur.AddParameterWithoutValue("@json", DbType.String, 0, "json");
            cur.AddParameterWithoutValue("@assembly_id", DbType.Guid, 0, "assembly_id");
            return cur;
        }
    }
}
