/*
 * Rewrites the JSON stored in MailOut.personList_json during the update to 5.200.2, changing the
 * type reference ".CertificateModel" to ".MarriageCertificateModel". The static entry point checks
 * the version, builds an instance around the caller's connection and transaction, and runs
 * ProcessPersonLists. That method first reads every matching row and computes its new JSON. It
 * then writes each value back with a parameterized UPDATE, all inside one transaction that is
 * either the caller's or one it opens and commits itself.
 */
namespace GALRIRIX.GARTARO.DBUpdate.MailUpdate;

/// <summary>
/// Переход с outgoingLetter на 52002
/// </summary>
using System;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using log4net;
using Npgsql;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebtUpdate;

public class MailOutTo52002
{
    private IDbConnection connection;

    public bool IsPG
    {
        get { return connection is NpgsqlConnection; }
    }
    private IDbTransaction _updateTrans;
    private readonly ILog logger = LogManager.GetLogger(typeof(DebtorDebtUpdateAnalyse3150to31501));

    private MailOutTo52002(IDbConnection connection, IDbTransaction updateTrans)
    {
        this.connection = connection;
        this._updateTrans = updateTrans;
    }

    /// <summary>
    /// Обновление поля personList_json в таблице MailOut во время обновления DB до версии 5.2.0.2
    /// </summary>
    public static void UpdatePersonListJson(Version versionDB, IDbConnection connection, IDbTransaction updateTrans)
    {
        // Runs only when the first three components are exactly 5.200.2; the revision is not
        // checked, and any other version leaves the table untouched.
        if (versionDB.Major == 5 && versionDB.Minor == 200 && versionDB.Build == 2)
        {
            var mailOut = new MailOutTo52002(connection, updateTrans);
            mailOut.ProcessPersonLists();
        }
    }

    internal void ProcessPersonLists()
    {
        logger.InfoFormat("Начало обновления поля personList_json в таблице MailOut {0}", "5.200.1 -- 5.200.2");

        bool registerTransaction = false;
        if (_updateTrans == null)
        {
            //вызов без транзакции: открываем и фиксируем свою
            registerTransaction = true;
            _updateTrans = connection.BeginTransaction(IsolationLevel.ReadCommitted);
        }

        // All rows are read and the reader is closed before the first UPDATE, so no reader is open
        // on the connection while the updates run.
        var idWithNewJson = GetUpdatedPersonLists();
        foreach (var pair in idWithNewJson)
            UpdatePersonListJson(pair.Key, pair.Value);

        // The commit is reached only after every row has been written; an exception skips it.
        if (registerTransaction)
        {
            _updateTrans.Commit();
            _updateTrans.Dispose();
            _updateTrans = null;
        }
    }

    /// <summary>
    /// Возвращает исправленные значения personList_json по id исходящих
    /// </summary>
    private Dictionary<Guid, string> GetUpdatedPersonLists()
    {
        Dictionary<Guid, string> keyValues = new();

        // The LIKE filter is broader than the regex in GetJson: a value that contains only
        // ".CertificateModelX" is still selected, then written back unchanged.
        string commandText = @"SELECT mail_id, personList_json FROM MailOut WHERE (personList_json IS NOT NULL) AND (personList_json LIKE '%.CertificateModel%')";
        try
        {
            using var command = connection.CreateCommand();
            command.CommandText = commandText;
            command.Transaction = _updateTrans;
            using var reader = command.ExecuteReader();

            while (reader.Read())
            {
                // Converting through ToString accepts either a Guid or a string from the provider;
                // text that is not in a Guid format makes the constructor throw, and that
                // exception is wrapped below.
                var mail_id = new Guid(reader[0].ToString());
                var personListJson = GetJson(reader[1].ToString());
                // Add throws on a repeated mail_id, which also surfaces as DBUpdateException.
                keyValues.Add(mail_id, personListJson);
            }
        }
        catch (Exception ex)
        {
            throw new DBUpdateException("Произошла ошибка при обновлении поля personList_json во время обновления БД до 5.2.0.2.", ex);
        }
        return keyValues;
    }

    /// <summary>
    /// Unlike the read, errors here are not wrapped and reach ProcessPersonLists as they are.
    /// </summary>
    private void UpdatePersonListJson(Guid mail_id, string personListJson)
    {
        string commandText = @"UPDATE MailOut SET personList_json = @personList_json WHERE mail_id = @mail_id";

        using var command = connection.CreateCommand();
        command.CommandText = commandText;
        command.Transaction = _updateTrans;
        AddParameter(command, "@personList_json", DbType.String, personListJson);
        AddParameter(command, "@mail_id", DbType.Guid, mail_id);
        command.ExecuteNonQuery();
    }

    private string GetJson(string oldJson)
    {
        // Replaces every occurrence of the exact type name after a dot, e.g. "X.CertificateModel" becomes
        // "X.MarriageCertificateModel".
        return Regex.Replace(oldJson, @"\.CertificateModel\b", ".MarriageCertificateModel");
    }

    private void AddParameter(IDbCommand cmd, string parameterName, DbType type, object value)
    {
        IDbDataParameter parameter = cmd.CreateParameter();
        parameter.ParameterName = parameterName;
        parameter.DbType = type;
        parameter.Value = value;
        cmd.Parameters.Add(parameter);
    }
}
