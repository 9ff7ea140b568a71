/*
 * Brings the document-management database to 3.260 by clearing MailOut.contact_id values that
 * point at no Contact row, then adding a foreign key from MailOut.contact_id to Contact. Update
 * stores the connection and transaction in fields and collects the dangling ids. It sets each of
 * those contact_id values to null and then runs ALTER TABLE. The cleanup comes first because the
 * new constraint is checked against existing rows. Every command joins the caller's transaction.
 */
namespace GALRIRIX.GARTARO.DBUpdate.MailUpdate;

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Text;
using log4net;
using Npgsql;
using GALRIRIX.GARTARO.Data;
using static GALRIRIX.GARTARO.Data.DBCommon;

/// <summary>
/// Обновление БД Dms(Делопроизводства) до версии 3.26
/// </summary>
public class MailTo3260
{
    private IDbConnection connection;
    private IDbTransaction _updateTrans;
    private List<Guid> outgoingLetterIdsWithIncorrectReference;
    private static ILog logger = LogManager.GetLogger(typeof(MailTo3260));

    public static void UpdateMail3260(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
    {
        // Version.Build is -1 when only major and minor are given, so this matches exactly 3.260
        // with no build number; 3.260.0 does not match.
        if (versionDb.Major == 3 && versionDb.Minor == 260 && versionDb.Build < 0)
        {
            var mail = new MailTo3260();
            mail.Update(conn, updateTrans);
        }
    }

    public void Update(IDbConnection connection, IDbTransaction updateTrans)
    {
        logger.Info("Начало обновления данных делопроизводства 3.250.1--3.260");
        this.connection = connection;
        _updateTrans = updateTrans;
        // The ids go into a field that UpdateIncorrectReferences reads, so this call has to come
        // first.
        outgoingLetterIdsWithIncorrectReference = GetOutgoingLetterIdsWithInvalidLink();
        UpdateIncorrectReferences();
        CreateForeignKey();
        logger.Info("Завершили обновление данных делопроизводства");
    }

    /// <summary>
    /// Проставляет null в contact_id для некорректных данных
    /// </summary>
    private void UpdateIncorrectReferences()
    {
        try
        {
            foreach (var id in outgoingLetterIdsWithIncorrectReference)
            {
                UpdateOutgoing(id);
            }
        }
        catch (Exception ex)
        {
            // A DBUpdateException from UpdateOutgoing is wrapped again, so callers get a plain
            // Exception that holds the detail as its inner exception.
            throw new Exception($"Ошибка при обновлении данных делопроизводства до версии 3.26", ex);
        }
    }

    private void UpdateOutgoing(Guid id)
    {
        try
        {
            using var command = CreateUpdateCommand(id);
            command.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
            throw new DBUpdateException("Произошла ошибка при обновлении исходящего", ex);
        }
    }

    /// <summary>
    /// Возвращает id писем исходящих, а которых contact_id ссылается в пустоту
    /// </summary>
    private List<Guid> GetOutgoingLetterIdsWithInvalidLink()
    {
        List<Guid> list = new();
        // The LEFT JOIN leaves C.contact_id null when no contact matches; the second condition
        // excludes letters that never had a contact.
        string commandText = @"SELECT MO.mail_id FROM MailOut AS MO LEFT JOIN Contact AS C ON C.contact_id = MO.contact_id WHERE C.contact_id is null AND MO.contact_id is not null";
        try
        {
            using var command = connection.CreateCommand();
            command.CommandText = commandText;
            command.Transaction = _updateTrans;
            using var reader = command.ExecuteReader();
            while (reader.Read())
            {
                // The direct cast requires the provider to return mail_id as a Guid; any other
                // type throws, and that is wrapped below.
                Guid mail_id = (Guid)reader[0];
                list.Add(mail_id);
            }
        }
        catch (Exception ex)
        {
            throw new DBUpdateException("Произошла ошибка при получении исходящих", ex);
        }

        return list;
    }

    private void CreateForeignKey()
    {
        try
        {
            using var command = connection.CreateCommand();
            command.Transaction = _updateTrans;
            // Only OleDb gets the plain form; every other connection, Npgsql included, gets the
            // PostgreSQL form. That form checks after each statement by default but can be
            // deferred to commit within a transaction.
            if (connection is OleDbConnection)
            {
                command.CommandText = CreateForeignKeyForOleDbConnection();
            }
            else
            {
                command.CommandText = CreateForeignKeyForNpgsqlConnection();
            }

            command.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при создании связи исходящих и контрагентов", ex);
        }
    }

    /// <summary>
    /// The caller owns the returned command and disposes it with using.
    /// </summary>
    private IDbCommand CreateUpdateCommand(Guid id)
    {
        const string commandText = @"UPDATE MailOut SET contact_id = null WHERE mail_id = @mail_id";
        IDbCommand command;
        command = connection.CreateCommand();

        command.CommandText = commandText;
        AddParameter(command, "@mail_id", DbType.Guid, id);

        command.Transaction = _updateTrans;
        return command;
    }

    private string CreateForeignKeyForOleDbConnection()
    {
        StringBuilder sb = new();
        sb.Append("ALTER TABLE MailOut ");
        sb.Append("ADD CONSTRAINT MailOut_FK_Contact ");
        // ON DELETE SET NULL makes a later contact deletion null the letter's contact_id instead
        // of failing, and ON UPDATE CASCADE carries a changed contact_id into MailOut.
        sb.Append("FOREIGN KEY (contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE SET NULL;");

        return sb.ToString();
    }

    private string CreateForeignKeyForNpgsqlConnection()
    {
        StringBuilder sb = new();
        sb.Append("ALTER TABLE MailOut ");
        sb.Append("ADD CONSTRAINT MailOut_FK_Contact ");
        sb.Append("FOREIGN KEY (contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE SET NULL DEFERRABLE INITIALLY IMMEDIATE;");

        return sb.ToString();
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
