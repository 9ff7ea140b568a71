/*
 * Marks personal property items whose JSON payload names a mortgagee as pledged, and links the
 * item to a creditor claim when the payload's claim id matches an existing CreditorClaim row. The
 * static entry point runs only for database version 3.300 with no build part. Update first stores
 * the connection and transaction in fields that every helper shares. All personal items are then
 * read into a list, and the reader is closed before any claim lookup or UPDATE runs in the same
 * transaction. Database errors are rethrown as DBUpdateException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using Newtonsoft.Json;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList
{
	public class ItemList32901To3300
	{
		public static void UpdateItemListTo3300(System.Version versionDB, System.Data.IDbConnection connection, System.Data.IDbTransaction updateTrans)
		{
			// A System.Version built from only major and minor has Build -1, so this matches 3.300
			// itself and not 3.300.0 or later builds.
			if (versionDB.Major == 3 && versionDB.Minor == 300 && versionDB.Build < 0)
			{
				ItemList32901To3300 update = new ItemList32901To3300();
				update.Update(connection, updateTrans);
			}
		}

		private readonly ILog log = LogManager.GetLogger(typeof(ItemList32901To3300));

		/// <summary>
		/// Set by Update before any helper runs; every command below uses this connection and
		/// transaction.
		/// </summary>
		private IDbConnection connection;
		private IDbTransaction trans;

		private void Update(IDbConnection conn, IDbTransaction updateTrans)
		{
			log.Info("Начало обновления объектов имущества гражданина с залогодержателем 3.290.1 -- 3.300.");
			connection = conn;
			trans = updateTrans;

			IEnumerable<ItemRecord> list = GetItemList();

			ProcessUpdating(list);

			log.Info("Окончание обновления объектов имущества гражданина с залогодержателем 3.290.1 -- 3.300.");
		}

		private void ProcessUpdating(IEnumerable<ItemRecord> list)
		{
			// A row is written only if its payload has a mortgagee with a non-empty name and
			// item_deposit is not already true; malformed JSON throws from ParsePayload and ends
			// the loop.
			foreach (var jdo in list)
			{
				var json = jdo.ParsePayload();
				if (json?.Mortgagee == null)
				{
					continue;
				}

				if (string.IsNullOrEmpty(json.Mortgagee.Name))
				{
					continue;
				}

				if (jdo.ItemDeposit == true)
				{
					continue;
				}

				jdo.ItemDeposit = true;
				// If the claim id is missing, unparsable or has no CreditorClaim row, ClaimId
				// keeps the value read from claim_id, which is Guid.Empty when that column was
				// NULL.
				var claimId = json.Mortgagee.ParseClaimId();
				if (claimId != Guid.Empty && ExistsClaim(claimId))
				{
					jdo.ClaimId = claimId;
				}

				UpdateItemRecord(jdo);
			}
		}

		private IEnumerable<ItemRecord> GetItemList()
		{
			var list = new List<ItemRecord>();

			var selectSql =
@"SELECT item_id, item_deposit, claim_id, json
FROM ItemList
WHERE is_personal = true";

			try
			{
				using(var selectComm = connection.CreateCommand())
				{
					selectComm.CommandText = selectSql;
					selectComm.Transaction = trans;

					using(var reader = selectComm.ExecuteReader())
					{
						while(reader.Read())
						{
							list.Add(CreateItemRecord(reader));
						}
					}
				}
			}
			catch(Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при получении объектов ИГ", ex);
			}

			return list;
		}

		private ItemRecord CreateItemRecord(IDataReader reader)
		{
			ItemRecord item = new ItemRecord();
			// Columns are matched by name, and NULL columns are skipped, so the property keeps its
			// default: Guid.Empty for ids, false for item_deposit, null for json.
			for (var i = 0; i < reader.FieldCount; i++)
			{
				if (reader.IsDBNull(i))
				{
					continue;
				}

				switch (reader.GetName(i))
				{
					case "item_id":
						item.ItemId = reader.GetGuid(i);
						break;
					case "item_deposit":
						item.ItemDeposit = reader.GetBoolean(i);
						break;
					case "claim_id":
						item.ClaimId = reader.GetGuid(i);
						break;
					case "json":
						item.Json = reader.GetString(i);
						break;
				}
			}

			return item;
		}

		private void UpdateItemRecord(ItemRecord item)
		{
			var sb = new System.Text.StringBuilder();
			sb.Append("UPDATE ItemList ");
			sb.Append("SET item_deposit = @item_deposit, claim_id = @claim_id ");
			sb.Append("WHERE item_id = @item_id");

			try
			{
				using (var command = connection.CreateCommand())
				{
					command.CommandText = sb.ToString();
					command.Transaction = trans;
					AddParameter(command, "@item_deposit", DbType.Boolean, item.ItemDeposit);
					// Guid.Empty stands for no claim and is stored as NULL.
					if (item.ClaimId == Guid.Empty)
						AddParameter(command, "@claim_id", DbType.Guid, null);
					else
						AddParameter(command, "@claim_id", DbType.Guid, item.ClaimId);
					AddParameter(command, "@item_id", DbType.Guid, item.ItemId);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при обновлении объекта ИГ до 3.300.", ex);
			}
		}

		private bool ExistsClaim(Guid claimId)
		{
			var selectSql =
@"SELECT *
FROM CreditorClaim
WHERE claim_id = @claim_id";

			try
			{
				using(var selectComm = connection.CreateCommand())
				{
					selectComm.CommandText = selectSql;
					selectComm.Transaction = trans;
					AddParameter(selectComm, "@claim_id", DbType.Guid, claimId);

					// ExecuteScalar returns null when the query yields no rows, so any matching
					// row counts as an existing claim.
					return selectComm.ExecuteScalar() != null;
				}
			}
			catch(Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при проверке требования в базе", ex);
			}
		}

		private void AddParameter(IDbCommand command, string name, DbType type, object value)
		{
			var param = command.CreateParameter();
			param.ParameterName = name;
			param.DbType = type;
			// A null value is sent as DBNull.Value, the ADO.NET form of SQL NULL.
			param.Value = value ?? DBNull.Value;
			command.Parameters.Add(param);
		}

		private class ItemRecord
		{
			public Guid ItemId { get; set; }
			public bool ItemDeposit { get; set; }
			public Guid ClaimId { get; set; }
			public string Json { get; set; }

			public ItemPayload ParsePayload()
			{
				if (string.IsNullOrEmpty(this.Json))
					return null;
				return JsonConvert.DeserializeObject<ItemPayload>(this.Json);
			}
		}

		private class ItemPayload
		{
			[JsonProperty("mortgagee")]
			public MortgageeInfo Mortgagee { get; set; }
		}

		private class MortgageeInfo
		{
			[JsonProperty("name")]
			public string Name { get; set; }

			[JsonProperty("claimId")]
			public string ClaimIdStr { get; set; }

			public Guid ParseClaimId()
			{
				if (string.IsNullOrEmpty(ClaimIdStr))
					return Guid.Empty;

				// When the text is not a GUID, TryParse leaves cl as Guid.Empty, so "abc" gives
				// the same result as an empty string.
				Guid.TryParse(ClaimIdStr, out var cl);
				return cl;
			}
		}
	}
}
