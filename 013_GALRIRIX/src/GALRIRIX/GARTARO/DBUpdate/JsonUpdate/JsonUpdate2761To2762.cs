/*
 * Rewrites the json column of every PersonalItem row into a fixed layout and recomputes the
 * object_is_sale flag on each property entry. Update logs and calls UpdatePersonalItem. That
 * method reads each row and parses a fresh copy of the jsonString template. UpdateJson then fills
 * the template's Data object with the row's own groups, and SavePersonalItemBd writes the
 * serialized result back at once. UpdateSaleObjects and UpdateSecures set each entry's flag in
 * place, from whether any of its three sale fields is a non-empty string.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate.JsonUpdate
{
	/// <summary>
	/// Besides the logger, the only state it holds is one JavaScriptSerializer, so each Update call
	/// starts again from the constant template.
	/// </summary>
	public class JsonUpdate2761To2762
	{
		private readonly ILog log = LogManager.GetLogger(typeof(JsonUpdate2761To2762));
		/// <summary>
		/// DeserializeObject returns JSON objects as Dictionary&lt;string, object&gt; and JSON
		/// arrays as object[]. The casts to IDictionary&lt;string, object&gt; and
		/// IList&lt;object&gt; below depend on this.
		/// </summary>
		private readonly JavaScriptSerializer jSerializer = new JavaScriptSerializer();

		/// <summary>
		/// Output template with a single top-level Data key. UpdateJson overwrites every list in
		/// Data, every sub-group list, and the Accounts value, so none of the entries written here
		/// reach the database. Only the key names and their nesting survive into the saved
		/// document.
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
            "\"object_is_sale\":true," +
            "\"object_sale_date_dogovor\":\"\"," +
            "\"object_sale_number_dogovor\":\"454545\"," +
            "\"object_sale_value\":\"544554\"," +
            "\"description\":\"\"," +
            "\"mortgageeId\":null," +
            "\"report_string\":\"Дебиторская задолженность в размере \"" +
            "}" +
            "]," +
            "\"MeansOfIndividualization\":[],\"NewGroup\":[]}}";


		/// <summary>
		/// The connection must already be open, because the commands below run on it without
		/// opening it.
		/// </summary>
		public void Update(IDbConnection connection)
		{
			log.InfoFormat("Start update json verson {0}", "2.76.1 -- 2.76.2");
			UpdatePersonalItem(connection);
			log.InfoFormat("Start update commitment list");
		}

		/// <summary>
		/// Covers every row with no filter, so rows already in the new layout are rewritten too. A
		/// second pass recomputes the same flags from the same fields and gives the same result.
		/// </summary>
		private void UpdatePersonalItem(IDbConnection conn)
		{
			using (IDbCommand command = conn.CreateCommand())
			{
				command.CommandText = "SELECT * FROM PersonalItem";

				using (IDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						// The template is parsed again for every row because UpdateJson changes
						// the parsed dictionaries in place. A fresh parse keeps each row's output
						// separate from the next row's.
						object jTemp = jsonString;
                        IDictionary<string, object> jsonTemp = (IDictionary<string, object>)jSerializer.DeserializeObject(jTemp.ToString());
						// The stored json must be an object with a Data key that holds every group
						// UpdateJson reads. A missing key throws KeyNotFoundException and ends the
						// loop, and rows handled before it stay saved.
						jsonTemp["Data"] = UpdateJson((IDictionary<string, object>)jsonTemp["Data"], (IDictionary<string, object>)jSerializer.DeserializeObject(reader["json"].ToString()), conn);
						// Each row is written back right after it is transformed, on the same
						// connection the reader uses. item_id is read as text, so a value that is
						// not in Guid format throws FormatException.
						SavePersonalItemBd(new Guid(reader["item_id"].ToString()), jSerializer.Serialize(jsonTemp), conn);
					}
				}
			}
		}

		/// <summary>
		/// j is the template's Data object and jsonOld is the row's whole parsed document.
		/// Mortgagee, Accounts and NewGroup are copied unchanged. Immovable and movable lists go
		/// through UpdateSaleObjects; securities, cash, receivables and means-of-individualization
		/// lists go through UpdateSecures. Keys of the stored Data not named here are dropped, and
		/// so is anything outside Data.
		/// </summary>
		private IDictionary<string, object> UpdateJson(IDictionary<string, object> j, IDictionary<string, object> jsonOld, IDbConnection conn)
		{
            IDictionary<string, object> newD = (IDictionary<string, object>) jsonOld["Data"];
			j["Mortgagee"] = newD["Mortgagee"];
            // The template's Immovable, Movable and Cash dictionaries are updated in place, so the
            // saved document keeps exactly their sub-group keys. Each of those keys must also
            // exist in the stored data.
            IDictionary<string, object> immovableD = (IDictionary<string, object>) j["Immovable"];
            IDictionary<string, object> imD = (IDictionary<string, object>) newD["Immovable"];

            // Недвижимое имущество
            immovableD["Land"] = UpdateSaleObjects(imD["Land"]);
            immovableD["Home"] = UpdateSaleObjects(imD["Home"]);
            immovableD["Apartments"] = UpdateSaleObjects(imD["Apartments"]);
            immovableD["Garages"] = UpdateSaleObjects(imD["Garages"]);
            immovableD["Other"] = UpdateSaleObjects(imD["Other"]);

            IDictionary<string, object> movableD = (IDictionary<string, object>)j["Movable"];
            IDictionary<string, object> moD = (IDictionary<string, object>) newD["Movable"];

            // Движимое имущество
            movableD["Cars"] = UpdateSaleObjects(moD["Cars"]);
            movableD["Lorries"] = UpdateSaleObjects(moD["Lorries"]);
            movableD["Moto"] = UpdateSaleObjects(moD["Moto"]);
            movableD["Agricultural"] = UpdateSaleObjects(moD["Agricultural"]);
            movableD["Water"] = UpdateSaleObjects(moD["Water"]);
            movableD["Air"] = UpdateSaleObjects(moD["Air"]);
            movableD["Other"] = UpdateSaleObjects(moD["Other"]);

            // Shares, OtherSecurities, Cash and AccountsReceivable entries store their contract
            // date under object_sale_date_dogovor, so they use UpdateSecures rather than
            // UpdateSaleObjects.
            j["Accounts"] = newD["Accounts"];
			j["Shares"] = UpdateSecures(newD["Shares"]);
			j["OtherSecurities"] = UpdateSecures(newD["OtherSecurities"]);
            IDictionary<string, object> cashD = (IDictionary<string, object>) j["Cash"];
            IDictionary<string, object> caD = (IDictionary<string, object>)newD["Cash"];
            cashD["Jewelry"] = UpdateSecures(caD["Jewelry"]);
            cashD["Art"] = UpdateSecures(caD["Art"]);
			cashD["Professional"] = UpdateSecures(caD["Professional"]);
			cashD["Other"] = UpdateSecures(caD["Other"]);
            j["AccountsReceivable"] = UpdateSecures(newD["AccountsReceivable"]);
			j["MeansOfIndividualization"] = UpdateSecures(newD["MeansOfIndividualization"]);
			j["NewGroup"] = newD["NewGroup"];
			return j;
		}


        #region Methods

        /// <summary>
        /// Runs one parameterized UPDATE for the given item with no transaction set, so each row's
        /// change stands alone. The affected-row count is ignored, so an id that matches no row
        /// changes nothing and raises no error.
        /// </summary>
        private static void SavePersonalItemBd(Guid id, string json, IDbConnection connection)
        {
            const string sql =
                "UPDATE PersonalItem " +
                "SET json = @json WHERE item_id = @item_id";

            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            command.AddWithValue("@json", json);
            command.AddWithValue("@item_id", id);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Добавление обновленных данных в json
        /// </summary>
        private IList<object> UpdateSaleObjects(object obj)
		{
            IList<object> newObj = new List<object>();

            // An empty array yields an empty list. A null group value makes the foreach throw
            // NullReferenceException.
            var objArray = (IList<object>)obj;

            // Цикл по объекты в выбранной группе 
            foreach (var dictObj in objArray)
            {
                var im = (IDictionary<string, object>) dictObj;
                IDictionary<string, object> tempObj = new Dictionary<string, object>() {};

				// tempObj ends up as the very dictionary that was read, so the flag is set on the
				// original entry. The returned list holds those same entry objects.
				tempObj = im;

				// The entry counts as sold when the date (read here as object_sale_data_dogovor),
				// number or value is a non-empty string. For example, date "", number "233" and
				// value "" gives true, while three empty or null values give false. A non-string
				// value throws InvalidCastException, and a missing key throws
				// KeyNotFoundException.
				if ((!String.IsNullOrEmpty((String)im["object_sale_data_dogovor"])
					 || !String.IsNullOrEmpty((String)im["object_sale_number_dogovor"]))
					 || !String.IsNullOrEmpty((String)im["object_sale_value"]))
				{
					tempObj["object_is_sale"] = true;
				}
				else
				{
					tempObj["object_is_sale"] = false;
				}
				
				newObj.Add(tempObj);
            }
            
            return newObj;
		}

		/// <summary>
		/// Добавление обновленных данных в json
		/// </summary>
		private IList<object> UpdateSecures(object obj)
		{
            // Applies the same rule as UpdateSaleObjects, but reads the date from
            // object_sale_date_dogovor, the key the securities, cash and receivable entries carry.
            IList<object> newObj = new List<object>();
            var objArray = (IList<object>) obj;

			foreach (var dictObj in objArray)
			{
                var im = (IDictionary<string, object>) dictObj;
                IDictionary<string, object> tempObj = new Dictionary<string, object>() {};

				// The new dictionary is dropped at once, so the flag below is written into the
				// original entry.
				tempObj = im;

				// Example: date "", number "3434343" and value "" make the entry sold. All three
				// empty or null clear the flag, even if the stored entry had it set to true.
				if ((!String.IsNullOrEmpty((String)im["object_sale_date_dogovor"]) 
				    || !String.IsNullOrEmpty((String)im["object_sale_number_dogovor"]))
                    || !String.IsNullOrEmpty((String)im["object_sale_value"]))
				{
					tempObj["object_is_sale"] = true;
				}
				else
				{
                    tempObj["object_is_sale"] = false;
				}

				newObj.Add(tempObj);
			}
			return newObj;
		}

        #endregion
    }
}
