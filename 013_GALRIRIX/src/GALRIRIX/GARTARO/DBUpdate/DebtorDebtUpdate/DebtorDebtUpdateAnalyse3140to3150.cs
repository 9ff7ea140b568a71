/*
 * Migrates debtor-debt rows to the 3.150 layout inside the caller's transaction, in two passes
 * over DeptorsDebt. The first pass reads each row's analyse_data JSON into memory keyed by ID. It
 * then writes the short text, link and price from that JSON into their own columns, one UPDATE per
 * row. The second pass loads the whole table into the typed DeptorsDebtDS and fills the pretension
 * and sale JSON columns from older fields. It then sends the changed rows back through a
 * DataAdapter, using the parameter list shared with the 3.150.1 step.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.Domain.DebtorDebt;
using log4net;
using GALRIRIX.GARTARO.Data;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebtUpdate
{
  public class DebtorDebtUpdateAnalyse3140to3150
  {
    private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdateAnalyse3140to3150));
    /// <summary>
    /// Shared by both passes: it parses analyse_data here and writes the pretension and sale JSON
    /// later.
    /// </summary>
    private readonly JavaScriptSerializer jsSerializer = new JavaScriptSerializer();

    public static void UpdateDebtorDebtAnalyse(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
    {
      // Build is -1 when absent, so only a plain 3.150 runs this step; 3.150.1 is handled by
      // DebtorDebtUpdateAnalyse3150to31501.
      if (versionDB.Major == 3 && versionDB.Minor == 150 && versionDB.Build < 0)
      {
        DebtorDebtUpdateAnalyse3140to3150 updateForm = new DebtorDebtUpdateAnalyse3140to3150();
        updateForm.Update(oleDbConnection, updateTrans);
      }
    }

    public void Update(IDbConnection connection, IDbTransaction updateTrans)
    {
      log.InfoFormat("Start update debtor debt verson {0}", "3.140.0 -- 3.150");

      // Получаем текущие данные
      Dictionary<Guid, Dictionary<string, object>> curentData = GetCurentAnalyseData(connection, updateTrans);
      // Обновляем
      UpdateAnalyseData(connection, updateTrans, curentData);
      // This runs after the per-row analyse writes in the same transaction, so the table it loads
      // already holds them. Its full-row UPDATE therefore writes them back unchanged instead of
      // restoring the old JSON.
      UpdateAnalyseSolution(connection, updateTrans);
    }

    private Dictionary<Guid, Dictionary<string, object>> GetCurentAnalyseData(IDbConnection connection, IDbTransaction updateTrans)
    {
      Dictionary<Guid, Dictionary<string, object>> retDictionary = new Dictionary<Guid, Dictionary<string, object>>();
      using (IDbCommand maxCmd = connection.CreateCommand())
      {
        maxCmd.CommandText = "SELECT ID, analyse_data FROM DeptorsDebt";
        maxCmd.Transaction = updateTrans;

        IDataReader reader = null;
        try
        {
          using (reader = maxCmd.ExecuteReader())
          {
            if (reader != null)
            {
              while (reader.Read())
              {
                // A NULL column comes back as DBNull, not null, and DBNull.ToString() gives an
                // empty string. The IsNullOrEmpty check is what actually leaves such rows out of
                // the result.
                if (reader[1] != null)
                {
                  String data = reader[1].ToString();
                  if (string.IsNullOrEmpty(data))
                    continue;
                  // Malformed JSON throws and aborts the whole step through the catch below. A
                  // JSON null yields null, and that row is skipped.
                  Dictionary<string, object> jsonData = jsSerializer.Deserialize<Dictionary<string, object>>(data);
                  if (jsonData != null) {
                    string КраткоеОписание = jsonData["краткоеОписание"].ToString();
                    string СсылкаНаСправку = jsonData["ссылкаНаСправку"].ToString();
                    string ОценочнаяСтоимостьЗадолженности = jsonData["оценочнаяСтоимостьЗадолженности"].ToString();
                    Guid id = new Guid(reader[0].ToString());
                    retDictionary.Add(id, jsonData);
                  }
                }
              }
            }
          }
        }
        catch (Exception e)
        {
          if (reader != null)
            if (!reader.IsClosed)
              reader.Close();
          throw new Exception("Ошибка при обновлении данных об анализе дебиторской задолженности", e);
        }
      }
      return retDictionary;
    }

    private void UpdateAnalyseData(IDbConnection connection, IDbTransaction updateTrans, Dictionary<Guid, Dictionary<string, object>> data)
    {
      // Each entry becomes its own UPDATE. A missing key throws KeyNotFoundException and a null
      // value throws NullReferenceException. Neither is wrapped here, so either one propagates out
      // of Update and ends the migration.
      foreach (Guid id in data.Keys) {
        Dictionary<string, object> jsonData = data[id];

        // For example,
        // {"краткоеОписание":"Текст","ссылкаНаСправку":"u","оценочнаяСтоимостьЗадолженности":1500}
        // gives analyse_data "Текст", analyse_url "u" and analyse_price "1500", since ToString
        // turns the parsed number into text.
        string КраткоеОписание = jsonData["краткоеОписание"].ToString();
        string СсылкаНаСправку = jsonData["ссылкаНаСправку"].ToString();
        string ОценочнаяСтоимостьЗадолженности = jsonData["оценочнаяСтоимостьЗадолженности"].ToString();
        UpdateSigleAnalyseData(id, КраткоеОписание, СсылкаНаСправку, ОценочнаяСтоимостьЗадолженности, connection, updateTrans);
      }
    }

    private static void UpdateSigleAnalyseData(
      Guid id, string shortText, string url, string price, IDbConnection connection, IDbTransaction updateTrans)
    {
      StringBuilder cmdData = new StringBuilder();
      // The JSON in analyse_data is replaced by the short text itself, and analyse_revision is
      // reset to 0 for the row.
      cmdData.Append("UPDATE DeptorsDebt SET ");
      cmdData.Append("analyse_data = @analyse_data, ");
      cmdData.Append("analyse_price = @analyse_price, ");
      cmdData.Append("analyse_url = @analyse_url, ");
      cmdData.Append("allow_send_to_probili = @allow_send_to_probili, ");
      cmdData.Append("analyse_revision = 0 ");
      cmdData.Append("WHERE ID = @id");

      try
      {
        using (IDbCommand updateCmdData = connection.CreateCommand())
        {
          updateCmdData.CommandText = cmdData.ToString();
          updateCmdData.Transaction = updateTrans;

          // Parameters are added in the order their placeholders appear in the SQL. Keep them
          // aligned, because a positional provider such as OleDb binds by order and ignores the
          // names.
          updateCmdData.AddWithValue("@analyse_data", shortText);
          updateCmdData.AddWithValue("@analyse_price", price);
          updateCmdData.AddWithValue("@analyse_url", url);
          // Включаем тумблер разреешения отправки в пробили
          updateCmdData.AddWithValue("@allow_send_to_probili", true);
          updateCmdData.AddWithValue("@id", id);
          updateCmdData.ExecuteNonQuery();
        }
      }
      catch (Exception e)
      {
        throw new Exception("Ошибка при обновлении данных об анализе дебиторской задолженности", e);
      }
    }

    /// <summary>
    /// Обновление заключения ФССП и прочих.
    /// </summary>
    private void UpdateAnalyseSolution(IDbConnection connection, IDbTransaction updateTrans)
    {
      try
      {
        DeptorsDebtDS debtData = GetAllDebt(connection, updateTrans);
        foreach (DeptorsDebtDS.DeptorsDebtRow debt in debtData.DeptorsDebt)
        {
          //---------------------------------//
          // debt_pretenzion - Претензионная работа

          if (!debt.Ishas_requestNull() && debt.has_request)
          {
            DebtPretenzionInfoData ddpid = new DebtPretenzionInfoData();
            ddpid.IsSend = true;
            ddpid.IsAnswerReceived = false;
            ddpid.SendDate = "";
            ddpid.AnswerReceivedDate = "";
            ddpid.SendDate = "";
            ddpid.ApprovedSumm = "";
            ddpid.Notes = "";

            debt.debt_pretenzion = jsSerializer.Serialize(ddpid);
          }

          //---------------------------------//
          // debt_sale - Продажа задолженности
          if (!debt.IsDebtStatusNull() && debt.DebtStatus == 2) // exclude
          {
            debt.sum_debited = debt.Summ;
          }

          // A null status, or any status other than 2 or 3, leaves the sale fields untouched.
          if (!debt.IsDebtStatusNull() && debt.DebtStatus == 3) // sold
          {
            DebtSaleData ddpid = new DebtSaleData();
            ddpid.IsSold = true;
            if (!debt.Isprice_soldNull())
              ddpid.SoldSum = debt.price_sold.ToString();
            if (!debt.Isdate_soldNull())
              ddpid.SoldDate = debt.date_sold.ToShortDateString();
            if (!debt.Issold_contract_numberNull())
              ddpid.SoldDocNum = debt.sold_contract_number;
            ddpid.Notes = "";

            debt.debt_sale = jsSerializer.Serialize(ddpid);
          }
        } // foreach

        // Обвновляем данные по ДЗ
        if ((debtData.DeptorsDebt.Count > 0) && debtData.HasChanges(DataRowState.Modified))
          Update(connection, updateTrans, debtData);
      }
      catch (Exception e)
      {
        throw new Exception("Ошибка при обновлении данных деботорской задолженности", e);
      }
    }
    
    private DeptorsDebtDS GetAllDebt(IDbConnection connection, IDbTransaction updateTrans)
    {
      // IsExact and IsWriteOff are computed from DebtStatus by the query; the UPDATE below does
      // not write them.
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
                // Mapping the adapter's default "Table" result to "DeptorsDebt" makes Fill load
                // the typed table instead of adding a new table named "Table".
                adapter.TableMappings.Add("Table", "DeptorsDebt");

                adapter.Fill(dDebt);
                return dDebt;
            }
        }
        catch (Exception e)
        {
            throw new BOException("Произошла ошибка при получении данных о дебиторской задолженности", e);
        }
    }

    /// <summary>
    /// Pushes the modified rows back through a DataAdapter, with the parameters of the 3.150.1 step's
    /// update, whose SQL is the same.
    /// </summary>
    private void Update(IDbConnection connection, IDbTransaction updateTrans, DeptorsDebtDS dDebt)
    {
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
          // The shared parameters follow the SET list above and end with @id. Changing this SQL
          // means changing that list and the 3.150.1 SQL in step.
          DebtorDebtUpdateAnalyse3150to31501.AddUpdateParameters(updateCmd);

          IDbDataAdapter adapter = connection.GetAdapter();
          adapter.UpdateCommand = updateCmd;
          adapter.TableMappings.Add("Table", "DeptorsDebt");
          // UpdateCommand runs once for each Modified row; Unchanged rows are not sent. The same
          // "Table" mapping tells Update which table of the set to send. No insert or delete
          // command is needed, because the loop only edits rows loaded by Fill.
          adapter.Update(dDebt);
        }
      }
      catch (Exception e)
      {
        throw new BOException("Произошла ошибка при обновлении дебиторской задолженности", e);
      }
    }
  }
}
