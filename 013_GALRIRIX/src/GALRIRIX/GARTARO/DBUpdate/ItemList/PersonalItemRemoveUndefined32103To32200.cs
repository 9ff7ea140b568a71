/*
 * Strips every occurrence of the text "undefined" from the report text of personal property items,
 * both in the report_string column and in the report_string key of the item's JSON, and writes
 * both back. The static entry point runs only for database version 3.220 with no build part.
 * Update first loads all matching rows into a dictionary keyed by item_id. It then issues one
 * UPDATE per item in the same transaction. Any read, parse or write error is wrapped in a plain
 * Exception and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using log4net;
using Newtonsoft.Json;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList
{
	public class PersonalItemRemoveUndefined32103To32200
	{
		/// <summary>
		/// Применяет обновление, если версия БД соответствует необходимой версии
		/// </summary>
		/// <param name="versionDB">Версия БД</param>
		/// <param name="conn">Подключение к БД</param>
		/// <param name="updateTrans">Транзакция для обновления</param>
		public static void UpdatePersonalItemWithUndefined32200(System.Version versionDB, System.Data.IDbConnection conn, System.Data.IDbTransaction updateTrans)
		{
			// Build is -1 when the version has only major and minor, so only 3.220 itself
			// qualifies.
			if(versionDB.Major == 3 && versionDB.Minor == 220 && versionDB.Build < 0)
			{
				PersonalItemRemoveUndefined32103To32200 update = new PersonalItemRemoveUndefined32103To32200();
				update.Update(conn, updateTrans);
			}
		}

		/// <summary>
		/// Обновляет записи имущества, содержащие undefined
		/// </summary>
		/// <param name="conn">DB connection</param>
		/// <param name="updateTrans">транзакция</param>
		public void Update(IDbConnection conn, IDbTransaction updateTrans)
		{
            log.Info("Начало обновления имущества гражданина исправляющее записи с \"undefined\" для отчета");

			//ИГ, у которых report_string содержит undefined
			var itemListWithUndefined = GetPersonalItemWithUndefined(conn, updateTrans);

			// UPDATE
			UpdateItemList(conn, updateTrans, itemListWithUndefined);

            log.Info("Завершение обновления имущества гражданина исправляющее записи с \"undefined\" для отчета");
		}

		/// <summary>
		/// Получить имущество гражданина у которых report_string содержит undefined
		/// </summary>
		/// <param name="conn">DB connection</param>
		/// <param name="updateTrans">транзакция</param>
		/// <returns>результат</returns>
		private Dictionary<Guid, ReportItem> GetPersonalItemWithUndefined(IDbConnection conn, IDbTransaction updateTrans)
		{
			var retval = new Dictionary<Guid, ReportItem>();

			var sqlBuilder = new StringBuilder();
			sqlBuilder.Append("SELECT item_id, report_string, json FROM ItemList ");
			// The pattern %undefined% matches the text anywhere in the string, and a NULL
			// report_string never matches LIKE, so GetString(1) below always gets a value.
			sqlBuilder.Append("WHERE is_personal = TRUE AND report_string LIKE @report_string");
		
			try
			{
				using (var comm = conn.CreateCommand())
				{
					AddParametrs(comm, "@report_string", "%undefined%");
					comm.Transaction = updateTrans;
					comm.CommandText = sqlBuilder.ToString();
					using(var dr = comm.ExecuteReader())
					{
						while (dr.Read())
						{
							var itemID = dr.GetGuid(0);
							var item = new ReportItem();
							item.ReportString = dr.GetString(1);
							// A NULL json column is kept as an empty string here, and the later
							// UPDATE turns an empty string back into NULL.
							item.Json = string.Empty;
							if (!dr.IsDBNull(2))
							{
								item.Json = dr.GetString(2);
							}
							// Add throws if the same item_id is read twice, and that error is
							// wrapped like any other read failure.
							retval.Add(itemID, item);
						}
					}
				}
				return retval;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении записей имущества гражданина", ex);
			}
		}

		/// <summary>
		/// Обновить имущество в БД. Выполняется UPDATE
		/// </summary>
		/// <param name="conn">DB connection</param>
		/// <param name="updateTrans">транзакция</param>
		/// <param name="itemList">обновляемые записи</param>
		private void UpdateItemList(IDbConnection conn, IDbTransaction updateTrans, Dictionary<Guid, ReportItem> itemList)
		{
			// Only properties of the ReportItem objects change, not the dictionary itself, so
			// enumerating Keys stays valid.
			foreach (var itemID in itemList.Keys)
			{
				var item = itemList[itemID];
				// Replace removes every occurrence: "Flat undefined, 40 m2" becomes "Flat , 40
				// m2", with the surrounding spaces and punctuation left in place.
				item.ReportString = item.ReportString.Replace("undefined", string.Empty);
				if (!String.IsNullOrEmpty(item.Json))
				{
					// The JSON text is rewritten only when the top-level report_string key exists,
					// by serializing the whole edited dictionary back out; otherwise the stored
					// text is written back unchanged.
					var jsonDictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.Json);
					if (jsonDictionary.ContainsKey("report_string"))
					{
						var str = jsonDictionary["report_string"].ToString();
						str = str.Replace("undefined", string.Empty);
						jsonDictionary["report_string"] = str;
						item.Json = JsonConvert.SerializeObject(jsonDictionary);
					}
				}

				// This four-argument overload writes one item's cleaned values.
				UpdateItemList(conn, updateTrans, itemID, item);
			}
		}

		/// <summary>
		/// Выполняет обновление конкретного имущества
		/// </summary>
		/// <param name="conn">DB connection</param>
		/// <param name="updateTrans">транзакция</param>
		/// <param name="itemId">obj id</param>
		/// <param name="item">данные имущества для обновления</param>
        private void UpdateItemList(IDbConnection conn, IDbTransaction updateTrans, Guid itemId, ReportItem item)
        {
            var sqlUpdate = new StringBuilder();
            sqlUpdate.Append("UPDATE ItemList ");
            sqlUpdate.Append("SET report_string = @report_string, json = @json ");
            sqlUpdate.Append("WHERE item_id = @item_id");

            try
            {
                using (var comm = conn.CreateCommand())
                {
                    comm.CommandText = sqlUpdate.ToString();
                    this.AddParametrs(comm, "@report_string", item.ReportString);
                    // An empty Json is written as NULL, so rows whose json was NULL stay NULL.
                    if (!string.IsNullOrEmpty(item.Json))
                    {
                        this.AddParametrs(comm, "@json", item.Json);
                    }
                    else
                    {
                        this.AddParametrs(comm, "@json", DBNull.Value);
                    }

                    this.AddParametrs(comm, "@item_id", itemId);
                    comm.Transaction = updateTrans;
                    comm.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при сохранении записей имущества гражданина", ex);
            }
        }

		/// <summary>
		/// No DbType is set, so the provider infers the parameter type from the value's .NET type:
		/// string, Guid or DBNull.
		/// </summary>
		private void AddParametrs(IDbCommand comm, string paramName, object paramValue)
		{
			var param = comm.CreateParameter();
			param.ParameterName = paramName;
			param.Value = paramValue;
			comm.Parameters.Add(param);
		}

        private class ReportItem
        {
            public string ReportString { get; set; }
            public string Json { get; set; }
        }

        private static ILog log = LogManager.GetLogger(typeof(PersonalItemRemoveUndefined32103To32200));
    }
}
