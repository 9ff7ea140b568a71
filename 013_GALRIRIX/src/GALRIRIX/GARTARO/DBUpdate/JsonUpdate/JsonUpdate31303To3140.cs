/*
 * Converts the accounts-receivable entries in every PersonalItem json document, inside a
 * transaction supplied by the caller. UpdatePersonalItem3140 runs Update only for one exact
 * database version. UpdatePersonalItem reads all rows, has UpdateJson transform each document, and
 * buffers the results by item id. Once reading is done, it writes them through SavePersonalItemBd.
 * UpdateAccountsReceivable moves each entry's object_is_sale flag into accounts_receivable_status
 * and then clears the flag. Everything else in a document's Data object is kept as stored.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate.JsonUpdate
{
    public class JsonUpdate31303To3140
    {
        private readonly ILog log = LogManager.GetLogger(typeof(JsonUpdate31303To3140));
        /// <summary>
        /// Shared by every row. DeserializeObject's Dictionary&lt;string, object&gt; and object[]
        /// results are what the casts below expect.
        /// </summary>
        private readonly JavaScriptSerializer jSerializer = new JavaScriptSerializer();


        /// <summary>
        /// Only the outer {"Data": ...} wrapper of this template reaches the output. UpdateJson
        /// returns the row's own Data object in place of the template's.
        /// </summary>
        private const string jsonString = "{\"Data\":" +
           "{\"Mortgagee\":[]," +
           "\"Immovable\":{\"Land\":[" +
           "{\"group\":\"0\"," +
           "\"type\":\"0\"," +
           "\"ownership_type\":\"0\"," +
           "\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"}," +
           "\"name\":\"Земельный участок\"," +
           "\"description\":\"\"," +
           "\"category\":\"\"," +
           "\"kadastr_number\":\"\"," +
           "\"allowed_use\":\"\"," +
           "\"object_not_in_KM\":false," +
           "\"object_sale_data_dogovor\":\"01.03.2017\"," +
           "\"object_sale_number_dogovor\":\"233\"," +
           "\"object_sale_value\":\"4444\"," +
           "\"ownership\":\"\"," +
           "\"area\":\"\"," +
           "\"cost\":\"\"," +
           "\"cost_FU\":\"\"," +
           "\"cost_appraiser\":\"\"," +
           "\"purchase_name\":\"\"," +
           "\"purchase_date\":\"\"," +
           "\"purchase_number\":\"\"," +
           "\"mortgageeId\":null," +
           "\"count_floor\":\"\"," +
           "\"floor\":\"\"," +
           "\"object_not_sale\":false," +
           "\"object_is_sale\":true," +
           "\"report_string\":\"Земельный участок\"," +
           "\"inventory_report\":\"Земельный участок\"," +
           "\"vid\":\"Индивидуальная\"" +
           "}]," +
           "\"Home\":[]," +
           "\"Apartments\":[]," +
           "\"Garages\":[]," +
           "\"Other\":[]}," +
           "\"Movable\":{\"Cars\":[" +
           "{\"group\":\"1\"," +
           "\"type\":\"0\"," +
           "\"ownership_type\":\"0\"," +
           "\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"}," +
           "\"name\":\"Легковой автомобиль\"," +
           "\"model\":\"\"," +
           "\"marka\":\"\"," +
           "\"year\":\"\"," +
           "\"description\":\"\"," +
           "\"ownership\":\"\"," +
           "\"identification_number\":\"\"," +
           "\"cost\":\"\"," +
           "\"mortgageeId\":null," +
           "\"cost_FU\":\"\"," +
           "\"cost_appraiser\":\"\"," +
           "\"color\":\"\"," +
           "\"pts\":\"\"," +
           "\"gos_number\":\"\"," +
           "\"country\":\"\"," +
           "\"model_engine\":\"\"," +
           "\"type_engine\":\"\"," +
           "\"engine_number\":\"\"," +
           "\"power_engine\":\"\"," +
           "\"volume_engine\":\"\"," +
           "\"chassis_number\":\"\"," +
           "\"body_number\":\"\"," +
           "\"ecological_class\":\"\"," +
           "\"max_massa\":\"\"," +
           "\"massa\":\"\"," +
           "\"organization_manufacturer\":\"\"," +
           "\"object_sale_data_dogovor\":\"08.03.2017\"," +
           "\"object_sale_number_dogovor\":\"788\"," +
           "\"object_sale_value\":\"\"," +
           "\"object_not_in_KM\":false," +
           "\"object_not_sale\":false," +
           "\"object_is_sale\":true," +
           "\"report_string\":\"Легковой автомобиль\"," +
           "\"inventory_report\":\"Легковой автомобиль\"," +
           "\"vid\":\"Индивидуальная\"" +
           "}]," +
           "\"Lorries\":[]," +
           "\"Moto\":[]," +
           "\"Agricultural\":[]," +
           "\"Water\":[]," +
           "\"Air\":[]," +
           "\"Other\":[]},\"Accounts\":{\"Account\":[]," +
           "\"Cash\":[]},\"Shares\":[]," +
           "\"OtherSecurities\":[" +
           "{\"group\":\"4\"," +
           "\"type\":\"0\"," +
           "\"ownership_type\":\"0\"," +
           "\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"}," +
           "\"name\":\"Облигации\"," +
           "\"description\":\"\"," +
           "\"person_released_security\":\"\"," +
           "\"nominal\":\"\"," +
           "\"total\":\"\"," +
           "\"total_cost\":\"\"," +
           "\"total_cost_appraiser\":\"\"," +
           "\"object_sale_date_dogovor\":\"\"," +
           "\"object_sale_value\":\"\"," +
           "\"object_sale_number_dogovor\":\"3434343\"," +
           "\"object_not_in_KM\":false," +
           "\"object_not_sale\":false," +
           "\"object_is_sale\":true," +
           "\"report_string\":\"Облигации\"," +
           "\"mortgageeId\":null" +
           "}]," +
           "\"Cash\":{\"Jewelry\":[],\"Art\":[],\"Professional\":[],\"Other\":[]}," +
           "\"AccountsReceivable\":[" +
           "{\"group\":\"6\"," +
           "\"type\":\"0\"," +
           "\"ownership_type\":\"0\"," +
           "\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"}," +
           "\"name\":\"\"," +
           "\"cost\":\"\"," +
           "\"contents_of_obligation\":\"\"," +
           "\"foundation\":\"\"," +
           "\"cost_FU\":\"\"," +
           "\"cost_appraiser\":\"\"," +
           "\"object_not_in_KM\":false," +
           "\"object_not_sale\":false," +
           "\"object_is_sale\":false," +
           "\"accounts_receivable_status\":\"0\"," +
           "\"object_sale_date_dogovor\":\"\"," +
           "\"object_sale_number_dogovor\":\"454545\"," +
           "\"object_sale_value\":\"544554\"," +
           "\"description\":\"\"," +
           "\"mortgageeId\":null," +
           "\"report_string\":\"Дебиторская задолженность в размере \"" +
           "}" +
           "]," +
           "\"MeansOfIndividualization\":[],\"NewGroup\":[]}}";

        #region Update From 3.130.3 to 3.140

        // Обновление json-ов для 3.140
        public static void UpdatePersonalItem3140(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            // System.Version reports Build as -1 when a version is made from major and minor
            // alone. So this matches 3.140 but not 3.140.0 or any later build.
            if (versionDB.Major == 3 && versionDB.Minor == 140 && versionDB.Build < 0)
            {
                JsonUpdate31303To3140 jup = new JsonUpdate31303To3140();
                // The read and all the writes run inside updateTrans, so committing or rolling
                // back the conversion is up to the caller.
                jup.Update(conn, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update json verson {0}", "3.130.3 -- 3.140");
            UpdatePersonalItem(connection, updateTrans);
        }

        /// <summary>
        /// Reads and transforms every row first, then writes, so no UPDATE runs on the connection
        /// while the reader is open.
        /// </summary>
        private void UpdatePersonalItem(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Holds each transformed document by item id between the read phase and the write
            // phase. A duplicate item_id makes Add throw ArgumentException before anything is
            // written.
            var dictItems = new Dictionary<Guid, IDictionary<string, object>>();

            // Получение данных из бд
            using (IDbCommand command = conn.CreateCommand())
            {
                command.CommandText = "SELECT * FROM PersonalItem";
                // The select is enlisted in the same transaction as the later updates.
                command.Transaction = updateTrans;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        object jTemp = jsonString;
                        // A fresh parse per row supplies the Data wrapper that each stored
                        // document is placed into.
                        IDictionary<string, object> jsonTemp = (IDictionary<string, object>)jSerializer.DeserializeObject(jTemp.ToString());
                        jsonTemp["Data"] = UpdateJson((IDictionary<string, object>)jsonTemp["Data"], (IDictionary<string, object>)jSerializer.DeserializeObject(reader["json"].ToString()), conn);
                        
                        // item_id is read as text, so a value that is not in Guid format throws
                        // FormatException and stops the read phase.
                        dictItems.Add(new Guid(reader["item_id"].ToString()), jsonTemp);
                    }

                    reader.Close();
                }

                // Updates run in the dictionary's enumeration order. An exception leaves the rows
                // already written to the caller's transaction.
                foreach (var item in dictItems.Keys)
                {
                    var jsonSecurity = dictItems[item];
                    SavePersonalItemBd(item, jSerializer.Serialize(jsonSecurity), conn, updateTrans);
                }

            }
        }
        
        /// <summary>
        /// j is reassigned to the row's own Data object, which is changed in place and returned. As
        /// a result, every key of the stored Data survives and only AccountsReceivable is replaced.
        /// A document without Data or AccountsReceivable throws KeyNotFoundException.
        /// </summary>
        private IDictionary<string, object> UpdateJson(IDictionary<string, object> j, IDictionary<string, object> jsonOld, IDbConnection conn)
        {
            IDictionary<string, object> newD = (IDictionary<string, object>) jsonOld["Data"];
            j = newD;

            j["AccountsReceivable"] = UpdateAccountsReceivable(newD["AccountsReceivable"]);
            
            return j;
        }

        /// <summary>
        /// One parameterized UPDATE per item, inside updateTrans. The affected-row count is
        /// ignored, so an id with no matching row passes without error.
        /// </summary>
        private static void SavePersonalItemBd(Guid id, string json, IDbConnection connection, IDbTransaction updateTrans)
        {
            const string sql =
                "UPDATE PersonalItem " +
                "SET json = @json WHERE item_id = @item_id";

            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            command.Transaction = updateTrans;
            command.AddWithValue("@json", json);
            command.AddWithValue("@item_id", id);

            command.ExecuteNonQuery();
        }
        
#region Methods

        /// <summary>
        /// Добавление обновленных данных в json
        /// </summary>
        private IList<object> UpdateAccountsReceivable(object obj)
        {
            IList<object> newObj = new List<object>();
            // An empty receivables array yields an empty list. A null value makes the foreach
            // throw NullReferenceException.
            var objArray = (IList<object>) obj;

            // Цикл по дебиторской задолженности
            foreach (var dictObj in objArray)
            {
                var im = (IDictionary<string, object>) dictObj;
                IDictionary<string, object> tempObj = new Dictionary<string, object>() {};

                // The entry is changed in place; the new dictionary is dropped. Unboxing
                // object_is_sale throws if the key is missing, null, or not a JSON boolean.
                tempObj = im;
				
				// Если имеет место реализация - признак 3, иначе 0

                if ((bool) im["object_is_sale"])
                {
                    tempObj["accounts_receivable_status"] = "3";
                }
                else
                {
                    tempObj["accounts_receivable_status"] = "0";
                }

                // Example: an entry with object_is_sale true leaves with status "3",
                // object_is_sale false and an empty object_write_off_reason. Because the flag is
                // cleared, running this method again on converted data would set every status to
                // "0".
                tempObj["object_is_sale"] = false;
                // Added, or reset to empty, on every entry whatever its status.
                tempObj["object_write_off_reason"] = "";

                newObj.Add(tempObj);
            }

            return newObj;
        }

#endregion

        #endregion


    }
}
