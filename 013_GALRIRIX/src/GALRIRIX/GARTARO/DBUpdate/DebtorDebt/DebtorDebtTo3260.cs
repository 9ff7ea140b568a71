/*
 * Rewrites the deduct_json column of DeptorsDebt for the 3.260 database update, inside a
 * connection and transaction supplied by the caller. Update stores both in fields, loads every
 * row's ID, sum_debited and deduct_json into memory through GetDebtorDebt, and then PerformUpdate
 * visits the rows one by one. For each row with a positive sum_debited, DeductionSet turns the
 * stored JSON into a list of deductions and adds one deduction equal to sum_debited when that list
 * is empty. It then serializes the list back with a recalculated totalAmount, and
 * CreateUpdateCommand writes it to the same ID. The fields must be set before the read and write
 * helpers run, because those helpers read conn and trans.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;
using Newtonsoft.Json;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebt
{
    public class DebtorDebtTo3260
    {
        private static ILog log = LogManager.GetLogger(typeof(DebtorDebtTo3260));

        private IDbConnection conn;
        private IDbTransaction trans;
        /// <summary>
        /// Filled by Update before PerformUpdate walks it; a NULL sum_debited is held here as 0, so
        /// that row is skipped later.
        /// </summary>
        List<DebtorRecord> debtorDebtList;

        public DebtorDebtTo3260()
        {
        }

        /// <summary>
        /// Обновление карточки дебиторской задолженности до версии 3.260
        /// </summary>
        /// <param name="versionDb"></param>
        /// <param name="conn"></param>
        /// <param name="updateTrans"></param>
        public static void UpdateDebtorDebt3260(System.Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            // System.Version reports an unset Build as -1, so this runs only for a version given
            // as exactly "3.260" with two parts; "3.260.0" or any other minor number does nothing.
            if (versionDb.Major == 3 && versionDb.Minor == 260 && versionDb.Build < 0)
            {
                DebtorDebtTo3260 up = new DebtorDebtTo3260();
                up.Update(conn, updateTrans);
            }
        }

        /// <summary>
        /// Обновление данных дебиторской задолженности
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.Info("Начало обновления данных дебиторской задолженности 3.250.1--3.260");

            conn = connection;
            trans = updateTrans;
            // All rows are read and the reader is closed before the first UPDATE is sent on the
            // same connection and transaction.
            debtorDebtList = GetDebtorDebt();

            PerformUpdate();

            log.Info("Завершили обновление данных дебиторской задолженности");
        }

        /// <summary>
        /// Обновление данных дебиторской задолженности
        /// </summary>
        private void PerformUpdate()
        {
            try
            {
                // Example: a row with sum_debited 1500 and no stored JSON is written back with one
                // deduction of amount 1500, empty notes and totalAmount 1500. A row whose JSON
                // already lists deductions keeps them, and totalAmount is recalculated as their
                // sum.
                foreach (DebtorRecord item in debtorDebtList)
                {
                    // Zero and negative sums, including those read as NULL, leave the row
                    // untouched.
                    if (item.SumDebited > 0)
                    {
                        // DeductJson is read from the database, so FromJson starts from the stored
                        // list, or from an empty list when nothing is stored.
                        item.DeductJson = DeductionSet.FromRecord(item).ToJson();
                        UpdateDeptorDebt(item);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a DBUpdateException from a single row, stops the loop at
                // that row and is rethrown wrapped, so the rows after it are not processed.
                throw new System.Exception("Ошибка при обновлении данных дебиторской задолженности до версии 3.26", ex);
            }
        }

        private void UpdateDeptorDebt(DebtorRecord deptorDebt)
        {
            try
            {
                // One command is built per record with that record's values and is disposed once
                // it has run.
                using (IDbCommand command = CreateUpdateCommand(deptorDebt))
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении дебиторской задолженности", ex);
            }
        }

        private List<DebtorRecord> GetDebtorDebt()
        {
            List<DebtorRecord> list = new List<DebtorRecord>();

            // Every row of DeptorsDebt is read, with no filter; the selection by sum happens in
            // PerformUpdate.
            string procedure = "SELECT ID, sum_debited, deduct_json FROM DeptorsDebt";

            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = procedure;
                    command.Transaction = trans;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The casts require ID to come back as a Guid and sum_debited as a
                            // double; any other type throws and is wrapped in DBUpdateException
                            // like other read errors. A NULL sum_debited becomes 0 and a NULL
                            // deduct_json becomes null.
                            DebtorRecord debtor = new DebtorRecord
                            {
                                Id = ((Guid)reader["ID"]),
                                SumDebited = reader["sum_debited"] is DBNull ? 0 : ((double)reader["sum_debited"]),
                                DeductJson = reader["deduct_json"] is DBNull ? null : ((string)reader["deduct_json"])
                            };

                            list.Add(debtor);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении дебиторской задолженности", ex);
            }

            return list;
        }

        private IDbCommand CreateUpdateCommand(DebtorRecord deductsEntity)
        {
            IDbCommand command = conn.CreateCommand();

            // Only deduct_json is written; sum_debited is left as stored.
            command.CommandText = "UPDATE DeptorsDebt SET deduct_json = @deduct_json WHERE ID = @ID";
            AddParameter(command, "@deduct_json", DbType.String, deductsEntity.DeductJson);
            AddParameter(command, "@ID", DbType.Guid, deductsEntity.Id);

            command.Transaction = trans;

            return command;
        }
        
        private void AddParameter(IDbCommand cmd, string name, DbType type, object value)
        {
            IDbDataParameter param1 = cmd.CreateParameter();
            param1.ParameterName = name;
            param1.DbType = type;
            param1.Value = value;
            cmd.Parameters.Add(param1);
        }

        private class DebtorRecord
        {
            public Guid Id { get; set; }
            public double SumDebited { get; set; }
            public string DeductJson { get; set; }
        }

        /// <summary>
        /// The shape stored in deduct_json: a "deductList" array plus a "totalAmount" that is
        /// computed from the list each time it is serialized.
        /// </summary>
        private class DeductionSet
        {
            [JsonIgnore] private List<Deduction> deductList = new List<Deduction>();

            [JsonProperty("deductList")]
            public List<Deduction> DeductList { get => deductList; set => deductList = value; }

            [JsonProperty("totalAmount")]
            public double TotalAmount => DeductList.Sum(x => x.Amount);

            public static DeductionSet FromJson(string json)
            {
                return String.IsNullOrEmpty(json) ? new DeductionSet() : JsonConvert.DeserializeObject<DeductionSet>(json);
            }

            public static DeductionSet FromRecord(DebtorRecord deptorDebtModel)
            {
                DeductionSet container = FromJson(deptorDebtModel.DeductJson);

                double debetSum = deptorDebtModel.SumDebited;

                // A seed deduction is added only when the list is empty and the sum is positive,
                // so running the conversion again on a row that was already converted does not add
                // a second entry.
                if (!container.DeductList.Any() && debetSum > 0)
                    container.DeductList.Add(new Deduction
                    {
                        Amount = debetSum,
                        Notes = String.Empty
                    });

                return container;
            }

            public string ToJson()
            {
                return JsonConvert.SerializeObject(this);
            }

        }

        private class Deduction
        {
            [JsonProperty("amount")]
            public double Amount { get; set; }

            [JsonProperty("notes")]
            public string Notes { get; set; }
        }
    }
}
