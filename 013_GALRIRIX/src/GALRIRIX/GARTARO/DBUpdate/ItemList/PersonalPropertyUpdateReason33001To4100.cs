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
	/// Обновление имущества гражданина с 3.30.0.1 на 4.1.0.0
	/// </summary>
	public class PersonalPropertyUpdateReason33001To4100
	{
		#region Logger
		private static ILog _log = LogManager.GetLogger(typeof(PersonalPropertyUpdateReason33001To4100));
		#endregion

		/// <summary>
		/// Connection and transaction come from the constructor, and every command built here uses
		/// both, so they must stay open until Update returns.
		/// </summary>
		private IDbConnection _connection;

		private IDbTransaction _trans;

		#region Guids
		/// <summary>
		/// Kept in lowercase because they are compared with Guid.ToString(), which yields lowercase
		/// hyphenated text; an uppercase constant would never match.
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
		/// Обновить данные об объектах имущества гражданина с версии 3.30.0.1 на 4.1.0.0
		/// </summary>
		/// <param name="versionDb">Версия базы данных</param>
		/// <param name="conn">Подключение</param>
		/// <param name="updateTrans">Транзакция</param>
		public static void UpdateItemListPersonalItemTo4100(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
		{
			// Runs only when major, minor and build are 4, 1 and 0; the revision part is not
			// checked.
			if (versionDb.Major == 4 && versionDb.Minor == 1 && versionDb.Build == 0)
			{
				PersonalPropertyUpdateReason33001To4100 update = new PersonalPropertyUpdateReason33001To4100(conn, updateTrans);
				update.Update();
			}
		}

		/// <summary>
		/// Конструктор класса
		/// </summary>
		/// <param name="conn">Подключение</param>
		/// <param name="updateTrans">Транзакция</param>
		public PersonalPropertyUpdateReason33001To4100(IDbConnection conn, IDbTransaction updateTrans)
		{
			_connection = conn;
			_trans = updateTrans;
		}

		/// <summary>
		/// Обновление
		/// </summary>
		public void Update()
		{
			_log.Info("Начало обновления данных о залогодержателях объектов имущества гражданина 3.30.0.1 -- 4.1.0.0");
			try
			{
				// All rows are read into a list first, so the reader is closed before any UPDATE
				// goes out on the same connection.
				var itemListRecords = GetItemListPersonalItem();
				foreach (var itemListRecord in itemListRecords)
				{
					// Transform rewrites ItemInfo in place; when it returns false the row is left
					// untouched.
					var isUpdate = Transform(itemListRecord);
					if (isUpdate)
					{
						SaveItemListPersonalItem(itemListRecord);
					}
				}
			}
			catch (Exception ex)
			{
				// Any failure in reading, transforming or saving stops the loop, and the
				// completion message below is logged only when nothing was thrown.
				throw new Exception("Ошибка при обновлении залогодержателей в объектах имущества гражданина до версии 4.1.0.0", ex);
			}
			_log.Info("Завершили обновление данных о залогодержателях объектов имущества гражданина 3.30.0.1 -- 4.1.0.0");
		}

		/// <summary>
		/// Получить список объектов имущества гражданина
		/// </summary>
		/// <returns></returns>
		private IEnumerable<PersonalItemRecord> GetItemListPersonalItem()
		{
			IList<PersonalItemRecord> itemListCollection = new List<PersonalItemRecord>();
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
							var item = new PersonalItemRecord();
							// Both identifiers are read as Guid without a null check, so a NULL
							// item_id or group_id throws and aborts the whole update.
							item.Id = reader.GetGuid(0);
							item.GroupId = reader.GetGuid(2);
							if (!reader.IsDBNull(1))
							{
								item.ItemInfo = reader.GetString(1);
							}
							// Rows whose json is NULL or empty are dropped here, so Transform and
							// the save never see them.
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
		private bool Transform(PersonalItemRecord item)
		{
			var result = false;
			if (string.IsNullOrEmpty(item.ItemInfo))
				return result;

			// Example: an item whose group matches APARTMENT_GROUP_GUID takes the first branch and
			// gets reasonForExcluded, while a group whose id matches no constant takes the default
			// branch and gets reason_for_excluded.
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
						// Deserializing into a dictionary keeps every existing key, so
						// re-serializing only appends the new entries; a JSON literal null yields
						// null and the item is skipped.
						itemInfoNew = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
						if (itemInfoNew == null)
						{
							return false;
						}
						// Dictionary.Add throws when the key already exists, so an item that
						// already has reasonForExcluded fails the whole update, with its id in the
						// message.
						itemInfoNew.Add("reasonForExcluded", string.Empty);
						// This second key is added only when the group equals the id that
						// DBCommon.GetGuid returns for OtherRealty.
						if (item.GroupId ==
							DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherRealty))
						{
							itemInfoNew.Add("not_included", false);  // Права требования Не входят в Приложение "Сведения об имуществе"
						}
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при приведении старых данных объекта пользовательской группы имущества к формату 4.1.0.0, ID: {0}", item.Id);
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
				// Items in this group keep their json unchanged and are not saved.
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
						// The default branch uses the underscore spelling, and the same
						// duplicate-key rule applies to it.
						itemInfo.Add("reason_for_excluded", string.Empty);
					}
					catch (Exception ex)
					{
						var message = string.Format("Ошибка при приведении старых данных объекта пользовательской группы имущества к формату 4.1.0.0, ID: {0}", item.Id);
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
		private void SaveItemListPersonalItem(PersonalItemRecord item)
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
					// A null or empty value is stored as database NULL rather than as an empty
					// string.
					if (!string.IsNullOrEmpty(item.ItemInfo))
					{
						// Parameters are added in the order their placeholders appear in the
						// statement, which matters for providers that bind by position.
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
			// The parameter is created through the command itself, so this works for any provider;
			// the database type is left for the provider to infer from the value.
			var parameter = dbCommand.CreateParameter();
			parameter.ParameterName = parameterName;
			parameter.Value = parameterValue;
			dbCommand.Parameters.Add(parameter);
		}

		/// <summary>
		/// Класс объекта имущества гражданина
		/// </summary>
		private class PersonalItemRecord
		{
			/// <summary>
			/// Конструктор класса
			/// </summary>
			public PersonalItemRecord()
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
