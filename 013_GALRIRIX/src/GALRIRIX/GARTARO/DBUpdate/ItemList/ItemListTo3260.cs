/*
 * Rewrites the stored JSON of item list records for the 3.260 database step. Every item in a
 * custom group flagged as personal property is loaded, and where its JSON object has an
 * ownership_type key, that value is replaced with the string "-1" and the row is written back.
 * Update stores the connection and transaction in fields, reads all matching rows into memory
 * first, and only then issues one UPDATE per changed item. As a result the reader is closed before
 * any write runs on the same connection, and every command is enlisted in the caller's
 * transaction.
 */
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using System.Dynamic;
using System.Runtime.CompilerServices;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList
{
    public class ItemListTo3260
    {
		/// <summary>
		/// Holds one row. ItemArray parses Json on first access and caches the dictionary, so edits
		/// go through the dictionary and Json must then be reserialized from it, as UpdateItems
		/// does.
		/// </summary>
		class ItemRecord
        {
			public Guid ItemId;
			public string Json;
			Dictionary<string, object> _itemArray;

			public Dictionary<string, object> ItemArray
			{
                get
                {
					if (_itemArray == null)
					{
						// A null or empty Json gives an empty dictionary, so such an item has no
						// ownership_type key and is skipped.
						_itemArray = string.IsNullOrEmpty(Json)
						   ? new Dictionary<string, object>()
						   : JsonConvert.DeserializeObject<Dictionary<string, object>>(Json);
					}

                    return _itemArray;
                }
			}
		}

		private IDbConnection _conn;
		private IDbTransaction _updateTrans;
		private List<ItemRecord> _items;

		private static ILog _logger = LogManager.GetLogger(typeof(ItemListTo3260));

		public static void UpdateItemList3260(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
		{
			// Version.Build is -1 when the version has only major and minor parts, so this runs
			// only for exactly 3.260 with no build number.
			if (versionDb.Major == 3 && versionDb.Minor == 260 && versionDb.Build < 0)
			{
				var utl = new ItemListTo3260();
				utl.Update(conn, updateTrans);
			}
		}

		public void Update(IDbConnection connection, IDbTransaction updateTrans)
		{
			_logger.Info("Начало обновления данных конкурсной массы 3.250.1--3.260");
			_conn = connection;
			_updateTrans = updateTrans;
			// Both fields must be set before this call, because GetItems and getCommand read them.
			_items = GetItems();
			UpdateItems();
			_logger.Info("Завершили обновление данных конкурсной массы");
		}

		private void UpdateItems()
		{
			try
			{
				foreach (var item in _items)
				{
					if (item.ItemArray.ContainsKey("ownership_type"))
					{
						// Items without the key are neither changed nor written, and the new value
						// is stored as a string, not a number.
						item.ItemArray["ownership_type"] = "-1";
                        item.Json = JsonConvert.SerializeObject(item.ItemArray);
						UpdateJson(item);
					}
				}
			}
			catch (Exception e)
			{
				// Any failure, including a DBUpdateException from UpdateJson, is wrapped again
				// here, so callers see this outer exception.
				throw new Exception("Ошибка при обновлении данных конкурсной массы до версии 3.26", e);
			}
		}

		private List<ItemRecord> GetItems()
		{
			List<ItemRecord> retVal = new List<ItemRecord>();

			var queryText =
			@"SELECT IL.item_id, IL.json FROM ItemList AS IL LEFT JOIN ItemGroup AS IG ON IG.group_id = IL.group_id WHERE iscustom = True AND is_personal_property_group = True";
			try
			{
				using (var command = _conn.CreateCommand())
				{
					command.CommandText = queryText;
					command.Transaction = _updateTrans;
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							var item = new ItemRecord();
							item.ItemId = (Guid)reader[0];
							// A database NULL becomes an empty string rather than failing the
							// string cast.
							item.Json = reader[1] is DBNull ? string.Empty : (string)reader[1];
							retVal.Add(item);
						}
					}
				}
			}
			catch (Exception e)
			{
				throw new DBUpdateException("Произошла ошибка при получении конкрусной массы", e);
			}

			return retVal;
		}

		private void UpdateJson(ItemRecord item)
		{
			try
			{
				using (var dbCmd = getCommand(item))
				{
					dbCmd.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				throw new DBUpdateException("Произошла ошибка при обновлении конкурсной массы", e);
			}
		}

		/// <summary>
		/// The caller owns the returned command and must dispose it, which UpdateJson does with
		/// using.
		/// </summary>
		private IDbCommand getCommand(ItemRecord item)
		{
			IDbCommand dbCmd = _conn.CreateCommand();
			dbCmd.CommandText = "UPDATE ItemList SET json = @json WHERE item_id = @item_id";
			AddParameter(dbCmd, "@json", DbType.String, item.Json);
			AddParameter(dbCmd, "@item_id", DbType.Guid, item.ItemId);
			dbCmd.Transaction = _updateTrans;
			return dbCmd;
		}

		private void AddParameter(IDbCommand dbCmd, string namePar, DbType type, object value)
		{
			IDbDataParameter dbParam = dbCmd.CreateParameter();
			dbParam.ParameterName = namePar;
			dbParam.DbType = type;
			dbParam.Value = value;
			dbCmd.Parameters.Add(dbParam);
		}
    }
}
