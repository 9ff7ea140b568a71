using log4net;
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList
{
	/// <summary>
	/// Обновление имущества гражданина с 3.27.0.2 на 3.28.0.0
	/// </summary>
	public class PersonalPropertyUpdateSale2702To3280
	{
		#region Logger
		private static ILog _log = LogManager.GetLogger(typeof(PersonalPropertyUpdateSale2702To3280));
		#endregion

		/// <summary>
		/// Connection and transaction are set once in the constructor and used by every command, so
		/// both must stay valid until Update returns.
		/// </summary>
		private IDbConnection _connection;

		private IDbTransaction _trans;

		#region Guids
		/// <summary>
		/// Lowercase on purpose: Guid.ToString() produces lowercase hyphenated text, and the switch
		/// in Transform compares against that text.
		/// </summary>
		private const string REALTY_GROUP_GUID = "00000016-0000-0000-0000-000000000000";
		private const string TEHNIQUE_OR_BUSINESS_EQUIPMENT_GROUP_GUID = "00000017-0000-0000-0000-000000000000";
		private const string AIR_CRAFT_AND_FISHING_VESSELS_GROUP_GUID = "00000018-0000-0000-0000-000000000000";
		private const string OTHER_REALTY_GROUP_GUID = "00000019-0000-0000-0000-000000000000";
		private const string AUTOMOBILE_AND_SPEC_EQUIPMENT_GROUP_GUID = "0000001a-0000-0000-0000-000000000000";
		private const string ITEMS_FOR_USE_GROUP_GUID = "0000001b-0000-0000-0000-000000000000";
		private const string APARTMENT_GROUP_GUID = "0000001c-0000-0000-0000-000000000000";
		private const string LAND_GROUP_GUID = "0000001d-0000-0000-0000-000000000000";
		#endregion

		/// <summary>
		/// Конструктор класса
		/// </summary>
		/// <param name="conn">Подключение</param>
		/// <param name="updateTrans">Транзакция</param>
		public PersonalPropertyUpdateSale2702To3280(IDbConnection conn, IDbTransaction updateTrans)
		{
			_connection = conn;
			_trans = updateTrans;
		}

		/// <summary>
		/// Обновить данные об объектах имущества гражданина с версии 3.27.0.2 на 3.28.0.0
		/// </summary>
		/// <param name="versionDB">Версия базы данных</param>
		/// <param name="connection">Подключение</param>
		/// <param name="updateTrans">Транзакция</param>
		public static void UpdateItemListPersonalItemTo3280(Version versionDB, IDbConnection connection, IDbTransaction updateTrans)
		{
			if (versionDB.Major == 3 && versionDB.Minor == 280 && versionDB.Build < 0)
			{
				PersonalPropertyUpdateSale2702To3280 update = new PersonalPropertyUpdateSale2702To3280(connection, updateTrans);
				update.Update();
			}
		}

		/// <summary>
		/// Обновление
		/// </summary>
		public void Update()
		{
			_log.Info("Начало обновления данных о залогодержателях объектов имущества гражданина 3.27.0.2 -- 3.28.0.0");
			try
			{
				// The whole list is built before any save, so the data reader is closed before
				// UPDATE commands are sent on the same connection.
				var itemListRecords = GetItemListPersonalItem();
				foreach (var itemListRecord in itemListRecords)
				{
					// Transform replaces ItemInfo in place; a false result leaves the row as it is
					// in the database.
					var isUpdate = Transform(itemListRecord);
					if (isUpdate)
					{
						SaveItemListPersonalItem(itemListRecord);
					}
				}
			}
			catch (Exception ex)
			{
				// A single failing item aborts the remaining loop; the completion message is
				// logged only after every item has been handled.
				throw new Exception("Ошибка при обновлении залогодержателей в объектах имущества гражданина до версии 3.28.0.0", ex);
			}
			_log.Info("Завершили обновление данных о залогодержателях объектов имущества гражданина 3.27.0.2 -- 3.28.0.0");
		}

		/// <summary>
		/// Получить список объектов имущества гражданина
		/// </summary>
		/// <returns></returns>
		private IEnumerable<PersonalItemSaleRecord> GetItemListPersonalItem()
		{
			IList<PersonalItemSaleRecord> itemListCollection = new List<PersonalItemSaleRecord>();
			StringBuilder selectBuilder = new StringBuilder();
			selectBuilder.Append("SELECT item_id, json, group_id FROM ItemList ");
			selectBuilder.Append("WHERE is_personal = TRUE");
			try
			{
				using (var cmd = _connection.CreateCommand())
				{
					cmd.Transaction = _trans;
					cmd.CommandText = selectBuilder.ToString();
					using (var reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							var item = new PersonalItemSaleRecord();
							// Columns 0 and 2 are read as Guid without a null check, so a NULL in
							// either throws and ends the update.
							item.Id = reader.GetGuid(0);
							item.GroupId = reader.GetGuid(2);
							if (!reader.IsDBNull(1))
							{
								item.ItemInfo = reader.GetString(1);
							}
							// Items with NULL or empty json never reach Transform or the save.
							if (!string.IsNullOrEmpty(item.ItemInfo))
							{
								itemListCollection.Add(item);
							}
						}
					}
				}
				return itemListCollection;
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при получении записей имущества гражданина", ex);
			}
		}

		/// <summary>
		/// Преобразовать
		/// </summary>
		/// <param name="item">Объекто имущества</param>
		/// <returns>Успешность преобразования</returns>
		private bool Transform(PersonalItemSaleRecord item)
		{
			var result = false;
			if (string.IsNullOrEmpty(item.ItemInfo))
				return result;

			// Both non-skipped branches add the same three keys, so the case list only decides
			// whether an item falls into the skipped aircraft group. Example: a group matching
			// ITEMS_FOR_USE_GROUP_GUID and a group matching no constant both end up with all three
			// keys.
			switch (item.GroupId.ToString())
			{
				case REALTY_GROUP_GUID:
				case APARTMENT_GROUP_GUID:
				case LAND_GROUP_GUID:
				case OTHER_REALTY_GROUP_GUID:
				case AUTOMOBILE_AND_SPEC_EQUIPMENT_GROUP_GUID:
				case TEHNIQUE_OR_BUSINESS_EQUIPMENT_GROUP_GUID:
				case ITEMS_FOR_USE_GROUP_GUID:
					Dictionary<string, object> itemInfoNew = null;
					try
					{
						// Existing keys survive the round trip through the dictionary; a JSON
						// literal null deserializes to null and the item is skipped.
						itemInfoNew = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
						if (itemInfoNew == null)
						{
							return false;
						}
						// Dictionary.Add throws if a key is already present, so an item that
						// already has any of these keys fails the whole update, naming its id.
						itemInfoNew.Add("owned_by_mortgagee", false);
						itemInfoNew.Add("owned_by_price", string.Empty);
						itemInfoNew.Add("owned_by_reason", string.Empty);
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при приведении старых данных объекта пользовательской группы имущества к формату 3.28.0.0, ID: {0}", item.Id);
						throw new Exception(message, ex);
					}
					try
					{
						item.ItemInfo = JsonConvert.SerializeObject(itemInfoNew);
						result = true;
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при сериализации данных объекта пользовательской группы имущества гражданина гражданина, ID: {0}", item.Id);
						throw new Exception(message, ex);
					}
					break;
				// Items of this group are neither changed nor saved.
				case AIR_CRAFT_AND_FISHING_VESSELS_GROUP_GUID:
					result = false;
					break;
				default:
					Dictionary<string, object> itemInfo = null;
					try
					{
						itemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
						if (itemInfo == null)
						{
							return false;
						}
						// Same keys and the same duplicate-key behavior as the first branch.
						itemInfo.Add("owned_by_mortgagee", false);
						itemInfo.Add("owned_by_price", string.Empty);
						itemInfo.Add("owned_by_reason", string.Empty);
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при приведении старых данных объекта пользовательской группы имущества к формату 3.28.0.0, ID: {0}", item.Id);
						throw new Exception(message, ex);
					}
					try
					{
						item.ItemInfo = JsonConvert.SerializeObject(itemInfo);
						result = true;
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при сериализации данных объекта пользовательской группы имущества гражданина гражданина, ID: {0}", item.Id);
						throw new Exception(message, ex);
					}
					break;
			}
			return result;
		}

		/// <summary>
		/// Обновить данные об объекте имущества гражданина
		/// </summary>
		/// <param name="item">Объект имущества</param>
		private void SaveItemListPersonalItem(PersonalItemSaleRecord item)
		{
			StringBuilder updateBuilder = new StringBuilder();
			updateBuilder.Append("UPDATE ItemList ");
			updateBuilder.Append("SET json = @json ");
			updateBuilder.Append("WHERE item_id = @item_id");
			try
			{
				using (var cmd = _connection.CreateCommand())
				{
					cmd.CommandText = updateBuilder.ToString();
					// Null or empty text is written as database NULL rather than as an empty
					// string.
					if (!string.IsNullOrEmpty(item.ItemInfo))
					{
						// Parameters are added in the order their placeholders appear, which
						// providers that bind by position rely on.
						Add(cmd, "@json", item.ItemInfo);
					}
					else
					{
						Add(cmd, "@json", DBNull.Value);
					}
					Add(cmd, "@item_id", item.Id);
					cmd.Transaction = _trans;
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Произошла ошибка при обновлении данных об объекте имущества гражданина", ex);
			}
		}

		/// <summary>
		/// Добавить параметр в команду
		/// </summary>
		/// <param name="dbCommand">Команда</param>
		/// <param name="parameterName">Название параметра</param>
		/// <param name="parameterValue">Значение параметра</param>
		private void Add(IDbCommand dbCommand, string parameterName, object parameterValue)
		{
			// Creates the parameter through the command so the code stays provider-neutral; the
			// provider infers the database type from the value.
			var parameter = dbCommand.CreateParameter();
			parameter.ParameterName = parameterName;
			parameter.Value = parameterValue;
			dbCommand.Parameters.Add(parameter);
		}

		/// <summary>
		/// Класс объекта имущества гражданина
		/// </summary>
		private class PersonalItemSaleRecord
		{
			/// <summary>
			/// Конструктор класса
			/// </summary>
			public PersonalItemSaleRecord()
			{
				// do nothing
			}

			/// <summary>
			/// Уникальный идентификатор
			/// </summary>
			public Guid Id { get; set; }

			/// <summary>
			/// Идентификатор группы
			/// </summary>
			public Guid GroupId { get; set; }

			/// <summary>
			/// Данные об объекте
			/// </summary>
			public string ItemInfo { get; set; }
		}
	}
}
