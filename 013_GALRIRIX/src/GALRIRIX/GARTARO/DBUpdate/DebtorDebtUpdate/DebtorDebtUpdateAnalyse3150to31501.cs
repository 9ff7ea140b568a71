/*
 * Brings debtor-debt rows to 3.150.1 inside the caller's transaction. It derives the flat sale
 * columns from the debt_sale JSON and replaces NULL amounts with 0. Update loads the whole
 * DeptorsDebt table into the typed DeptorsDebtDS and edits the rows in memory. If any row changed,
 * it sends them back with a full-row UPDATE through a DataAdapter. The parameter list of that
 * UPDATE is also used by the 3.140–3.150 step, so its order binds both steps.
 */
using System;
using System.Data;
using System.Text;
using log4net;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Data;
using GARTARO.Domain.DebtorDebt;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebtUpdate
{
    public class DebtorDebtUpdateAnalyse3150to31501
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdateAnalyse3150to31501));
        private readonly JavaScriptSerializer jsSerializer = new JavaScriptSerializer();        

        public static void UpdateDebtorDebt(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // Only exactly 3.150.1 runs here; a plain 3.150 (Build -1) is handled by the
            // 3.140–3.150 step instead.
            if (versionDB.Major == 3 && versionDB.Minor == 150 && versionDB.Build == 1)
            {
                DebtorDebtUpdateAnalyse3150to31501 updateForm = new DebtorDebtUpdateAnalyse3150to31501();
                updateForm.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update debtor debt verson {0}", "3.150.0 -- 3.150.1");

          try
          {
            DeptorsDebtDS debtData = GetAllDebt(connection, updateTrans);
            foreach (DeptorsDebtDS.DeptorsDebtRow debt in debtData.DeptorsDebt)
            {
              //---------------------------------//
              // debt_sale - Продажа задолженности
              if (!debt.Isdebt_saleNull())
              {
                // Deserialize returns null for the JSON literal null, and such a value is
                // left as it is. Any failure here aborts the whole batch through the outer catch.
                DebtSaleData ddpid = jsSerializer.Deserialize<DebtSaleData>(debt.debt_sale);
                if (ddpid != null)
                {
                // item_sold follows IsSold even when the sum is missing.
                debt.item_sold = ddpid.IsSold;
                if (ddpid.IsSold && ddpid.SoldSum != "")
                  debt.price_sold = Convert.ToDouble(ddpid.SoldSum);

                // здесь тоже предусмотренно, на случай если сумма продажи ""
                if (ddpid.SoldSum == "" || ddpid.SoldSum == "0")
                  debt.price_sold = 0;
                }
              }
              // Null sums are set to 0. A row with all three sums present and no debt_sale is not
              // touched, so it stays Unchanged and is not sent.
              if (debt.IsExactSummNull())
                debt.ExactSumm = 0;

              if (debt.Issum_repaid_debtorNull())
                debt.sum_repaid_debtor = 0;

              if (debt.Issum_debitedNull())
                debt.sum_debited = 0;
            } // foreach

            // Обвновляем данные по ДЗ
            if ((debtData.DeptorsDebt.Count > 0) && debtData.HasChanges(DataRowState.Modified))
              Update(connection, updateTrans, debtData);
          }
          catch (Exception e)
          {
            // This also wraps the exceptions from GetAllDebt and Update, so callers see one outer
            // message with the cause inside.
            throw new Exception("Ошибка при обновлении данных дебиторской задолженности", e);
          }
        }

        private DeptorsDebtDS GetAllDebt(IDbConnection connection, IDbTransaction updateTrans)
        {
          // IsExact and IsWriteOff are computed by the query and are not part of the UPDATE.
          string sql = "SELECT *, DebtStatus=1 AS IsExact, DebtStatus=2 AS IsWriteOff FROM DeptorsDebt";
          try
          {
              using (IDbCommand oleDbCommand = connection.CreateCommand())
              {
                  oleDbCommand.CommandText = sql;
                  oleDbCommand.Transaction = updateTrans;

                  DeptorsDebtDS dDebt = new DeptorsDebtDS();
                  IDbDataAdapter adapter = connection.GetAdapter();
                  adapter.SelectCommand = oleDbCommand;
                  // Without this mapping, Fill would add a table named "Table" instead of loading
                  // the typed DeptorsDebt table.
                  adapter.TableMappings.Add("Table", "DeptorsDebt");

                  adapter.Fill(dDebt);
                  return dDebt;
              }
          }
          catch (Exception e)
          {
            throw new Exception("Ошибка при получении задолженности", e);
          }
        }

        private void Update(IDbConnection connection, IDbTransaction updateTrans, DeptorsDebtDS dDebt)
        {
          // The SET list writes every stored column from the row, not only the fields changed
          // above. The order of the placeholders must match AddUpdateParameters, whose last entry
          // is @id for the WHERE clause.
          StringBuilder updateCmdTxt = new StringBuilder();
          updateCmdTxt.Append("UPDATE DeptorsDebt ");
          updateCmdTxt.Append("SET manproc_id=@manproc_id, ");
          updateCmdTxt.Append("DebtNumber=@DebtNumber, ");
          updateCmdTxt.Append("DebitorName=@DebitorName, ");
          updateCmdTxt.Append("DebitorAddress=@DebitorAddress, ");
          updateCmdTxt.Append("Summ=@Summ, ");
          updateCmdTxt.Append("DebtDate=@DebtDate, ");
          updateCmdTxt.Append("DebtValue=@DebtValue, ");
          updateCmdTxt.Append("ExactSumm=@ExactSumm, ");
          updateCmdTxt.Append("ExactDate=@ExactDate, ");
          updateCmdTxt.Append("WriteBase=@WriteBase, ");
          updateCmdTxt.Append("WriteDate=@WriteDate, ");
          updateCmdTxt.Append("DebtStatus=@DebtStatus, ");
          updateCmdTxt.Append("inn=@inn, ");
          updateCmdTxt.Append("debitor_ogrn=@debitor_ogrn, ");
          updateCmdTxt.Append("comment=@comment, ");
          updateCmdTxt.Append("author=@author, ");
          updateCmdTxt.Append("item_sold=@item_sold, ");
          updateCmdTxt.Append("price_sold=@price_sold, ");
          updateCmdTxt.Append("date_sold=@date_sold, ");
          updateCmdTxt.Append("sold_contract_number=@sold_contract_number, ");
          updateCmdTxt.Append("item_exclude=@item_exclude, ");
          updateCmdTxt.Append("has_request = @has_request, ");
          updateCmdTxt.Append("debt_document_reason = @debt_document_reason, ");
          updateCmdTxt.Append("debt_date_reason = @debt_date_reason, ");
          updateCmdTxt.Append("debt_number_reason = @debt_number_reason, ");
          updateCmdTxt.Append("analyse_request_hash = @analyse_request_hash, ");
          updateCmdTxt.Append("analyse_data = @analyse_data, ");
          updateCmdTxt.Append("analyse_revision = @analyse_revision, ");
          updateCmdTxt.Append("analyse_price = @analyse_price, ");
          updateCmdTxt.Append("analyse_url = @analyse_url, ");
          updateCmdTxt.Append("debitor_contact_id = @debitor_contact_id, ");
          updateCmdTxt.Append("debt_pretenzion = @debt_pretenzion, ");
          updateCmdTxt.Append("debt_court = @debt_court, ");
          updateCmdTxt.Append("debt_executive_documents = @debt_executive_documents, ");
          updateCmdTxt.Append("debtor_bankruptcy = @debtor_bankruptcy, ");
          updateCmdTxt.Append("debt_sale = @debt_sale, ");
          updateCmdTxt.Append("allow_send_to_probili = @allow_send_to_probili, ");
          updateCmdTxt.Append("sum_debited = @sum_debited, ");
          updateCmdTxt.Append("sum_exacted = @sum_exacted, ");
          updateCmdTxt.Append("sum_repaid_debtor = @sum_repaid_debtor ");
          updateCmdTxt.Append("WHERE ID=@id");

          try
          {
            using (IDbCommand updateCmd = connection.CreateCommand())
            {
              updateCmd.CommandText = updateCmdTxt.ToString();
              updateCmd.Transaction = updateTrans;
              // The parameters must be attached before adapter.Update, which takes each row's
              // values through them.
              AddUpdateParameters(updateCmd);

              IDbDataAdapter adapter = connection.GetAdapter();
              adapter.UpdateCommand = updateCmd;
              adapter.TableMappings.Add("Table", "DeptorsDebt");
              // Each Modified row goes through UpdateCommand, and the "Table" mapping picks the
              // DeptorsDebt table of the set.
              adapter.Update(dDebt);
            }
          }
          catch (Exception e)
          {
            throw new Exception("Ошибка при обновлении записи о дебиторской задолженности", e);            
          }
        }

        /// <summary>
        /// Binds each placeholder of the DeptorsDebt update to the dataset column of the same name.
        /// </summary>
        internal static void AddUpdateParameters(IDbCommand updateCmd)
        {
          // The calls follow the placeholder order of both UPDATE statements, the SET list first
          // and then @id. A new column must be added at the same position here and in both SQL
          // strings.
          updateCmd.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
          updateCmd.AddParameterWithoutValue("@DebtNumber", DbType.Int32, 4, "DebtNumber");
          updateCmd.AddParameterWithoutValue("@DebitorName", DbType.String, 255, "DebitorName");
          updateCmd.AddParameterWithoutValue("@DebitorAddress", DbType.String, 255, "DebitorAddress");
          updateCmd.AddParameterWithoutValue("@Summ", DbType.Double, 8, "Summ");
          updateCmd.AddParameterWithoutValue("@DebtDate", DbType.DateTime, 0, "DebtDate");
          updateCmd.AddParameterWithoutValue("@DebtValue", DbType.Double, 8, "DebtValue");
          updateCmd.AddParameterWithoutValue("@ExactSumm", DbType.Double, 8, "ExactSumm");
          updateCmd.AddParameterWithoutValue("@ExactDate", DbType.DateTime, 0, "ExactDate");
          updateCmd.AddParameterWithoutValue("@WriteBase", DbType.String, 255, "WriteBase");
          updateCmd.AddParameterWithoutValue("@WriteDate", DbType.DateTime, 0, "WriteDate");
          updateCmd.AddParameterWithoutValue("@DebtStatus", DbType.Int32, 1, "DebtStatus");
          updateCmd.AddParameterWithoutValue("@inn", DbType.String, 50, "inn");
          updateCmd.AddParameterWithoutValue("@debitor_ogrn", DbType.String, 50, "debitor_ogrn");
          updateCmd.AddParameterWithoutValue("@comment", DbType.String, 0, "comment");
          updateCmd.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
          updateCmd.AddParameterWithoutValue("@item_sold", DbType.Boolean, 1, "item_sold");
          updateCmd.AddParameterWithoutValue("@price_sold", DbType.Double, 8, "price_sold");
          updateCmd.AddParameterWithoutValue("@date_sold", DbType.DateTime, 0, "date_sold");
          updateCmd.AddParameterWithoutValue("@sold_contract_number", DbType.String, 50, "sold_contract_number");
          updateCmd.AddParameterWithoutValue("@item_exclude", DbType.Boolean, 1, "item_exclude");
          updateCmd.AddParameterWithoutValue("@has_request", DbType.Boolean, 1, "has_request");
          updateCmd.AddParameterWithoutValue("@debt_document_reason", DbType.String, 255, "debt_document_reason");
          updateCmd.AddParameterWithoutValue("@debt_date_reason", DbType.DateTime, 0, "debt_date_reason");
          updateCmd.AddParameterWithoutValue("@debt_number_reason", DbType.String, 255, "debt_number_reason");
          updateCmd.AddParameterWithoutValue("@analyse_request_hash", DbType.String, 32, "analyse_request_hash");
          updateCmd.AddParameterWithoutValue("@analyse_data", DbType.String, 0, "analyse_data");
          updateCmd.AddParameterWithoutValue("@analyse_revision", DbType.Int32, 8, "analyse_revision");
          updateCmd.AddParameterWithoutValue("@analyse_price", DbType.String, 0, "analyse_price");
          updateCmd.AddParameterWithoutValue("@analyse_url", DbType.String, 0, "analyse_url");
          updateCmd.AddParameterWithoutValue("@debitor_contact_id", DbType.Guid, 0, "debitor_contact_id");
          updateCmd.AddParameterWithoutValue("@debt_pretenzion", DbType.String, 0, "debt_pretenzion");
          updateCmd.AddParameterWithoutValue("@debt_court", DbType.String, 0, "debt_court");
          updateCmd.AddParameterWithoutValue("@debt_executive_documents", DbType.String, 0, "debt_executive_documents");
          updateCmd.AddParameterWithoutValue("@debtor_bankruptcy", DbType.String, 0, "debtor_bankruptcy");
          updateCmd.AddParameterWithoutValue("@debt_sale", DbType.String, 0, "debt_sale");
          updateCmd.AddParameterWithoutValue("@allow_send_to_probili", DbType.Boolean, 1, "allow_send_to_probili");
          updateCmd.AddParameterWithoutValue("@sum_debited", DbType.Double, 8, "sum_debited");
          updateCmd.AddParameterWithoutValue("@sum_exacted", DbType.Double, 8, "sum_exacted");
          updateCmd.AddParameterWithoutValue("@sum_repaid_debtor", DbType.Double, 8, "sum_repaid_debtor");
          // The key parameter reads the "ID" column and feeds the WHERE clause of both updates.
          updateCmd.AddParameterWithoutValue("@id", DbType.Guid, 0, "ID");
        }
    }
}
