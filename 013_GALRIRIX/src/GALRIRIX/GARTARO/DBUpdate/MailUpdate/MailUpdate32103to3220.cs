/*
 * Sets the has_pinned_file flag of incoming, outgoing and other mail during the update to 3.220,
 * based on what the file storage holds. Run loads the Manager, MailIn, MailOut and MailOther
 * tables into typed DataSets kept in fields. It then walks each manager's client folders down to
 * the correspondence subfolders. For every mail subfolder that directly contains files, it sets
 * the flag on the row whose mail_id equals the folder name. The three DataSets are then written
 * back through data adapters, which issue an UPDATE for each modified row. Loading must come
 * before the folder walk, because the walk reads the DataSet fields, and every command uses the
 * caller's transaction.
 */
namespace GALRIRIX.GARTARO.DBUpdate.MailUpdate;

using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using static GALRIRIX.GARTARO.Data.DBCommon;

/// <summary>
/// Переход с 3.210.3 на 3.220 в части обновления поля has_pinned_file делопроизводства
/// </summary>
public class MailUpdate32103to3220
{
    private IDbConnection connection;
    private IDbTransaction _updateTrans;
    private const string docs2Directory = "Корреспонденция";
    private readonly ILog logger = LogManager.GetLogger(typeof(MailUpdate32103to3220));

    /// <summary>
    /// Filled in Run, changed in place by UpdateExistFiles, then written back by the Update
    /// methods.
    /// </summary>
    private MailDS mailDs;
    private MailOutDS mailOutDs;
    private MailOtherDS mailOtherDs;

    public static void UpdateMail3220(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
    {
        // As in the other updates, Build is -1 only for a two-part version, so this runs for
        // exactly 3.220 with no build number.
        if (versionDB.Major == 3 && versionDB.Minor == 220 && versionDB.Build < 0)
        {
            var mail = new MailUpdate32103to3220();
            mail.Update(oleDbConnection, updateTrans);
        }
    }

    public void Update(IDbConnection connection, IDbTransaction updateTrans)
    {
        logger.InfoFormat("Начало обновления делопроизводства версии {0}", "3.210.3 -- 3.220");
        this.connection = connection;
        _updateTrans = updateTrans;
        Run();
    }

    private void Run()
    {
        var managersDs = ReadManagers();
        mailDs = ReadIncomeMail();
        mailOutDs = ReadOutgoingMail();
        mailOtherDs = readOtherMail();
        foreach (ManagerDS.ManagerRow manager in managersDs.Manager)
        {
            // A manager whose folder does not exist is skipped, as is a client folder without the
            // correspondence subfolder.
            string managerPath = GetManagerPath(manager);
            if (Directory.Exists(managerPath))
            {
                DirectoryInfo managerDirectory = new(managerPath);
                DirectoryInfo[] clients = managerDirectory.GetDirectories();
                foreach (DirectoryInfo client in clients)
                {
                    string docsPath = Path.Combine(client.FullName, docs2Directory);
                    if (Directory.Exists(docsPath))
                    {
                        // Each mail type looks in its own subfolder of docsPath, named by
                        // GetMailDirectoryPath.
                        UpdateExistFiles(docsPath, MailTypeEnum.IncomingMail);
                        UpdateExistFiles(docsPath, MailTypeEnum.OutgoingMail);
                        UpdateExistFiles(docsPath, MailTypeEnum.Agreement);
                        UpdateExistFiles(docsPath, MailTypeEnum.Protocol);
                        UpdateExistFiles(docsPath, MailTypeEnum.Other);
                    }
                }
            }
        }

        // Fill leaves loaded rows Unchanged, so only rows flagged by the scan are Modified and get
        // an UPDATE.
        UpdateIncomingMail();
        UpdateOutgoingMail();
        updateOtherMail();
    }

    private void UpdateExistFiles(string docsPath, DBCommon.MailTypeEnum mailType)
    {
        string path = GetMailDirectoryPath(docsPath, mailType);
        if (!string.IsNullOrEmpty(path) && Directory.Exists(path))
        {
            DirectoryInfo mailDir = new(path);
            var mailDocs = mailDir.GetDirectories();
            for (int i = 0; i < mailDocs.Length; i++)
            {
                var folder = mailDocs[i];
                // GetFiles counts only files directly inside the folder, so a mail folder that
                // holds nothing but subfolders is not treated as having a pinned file.
                if (folder.GetFiles().Count() > 0)
                {
                    // The flag is only ever set to true; a row whose folder is empty or missing
                    // keeps its stored value.
                    switch (mailType)
                    {
                        case MailTypeEnum.IncomingMail:
                            // The folder name is compared as an exact, case-sensitive string with
                            // the Guid's default lowercase hyphenated form. A name in any other
                            // form, or one with no matching row, changes nothing. FirstOrDefault
                            // scans the whole table for each folder.
                            var mailInRow = mailDs.MailIn.FirstOrDefault(p => p.mail_id.ToString() == folder.Name);
                            if (mailInRow != null) mailInRow.has_pinned_file = true;
                            break;
                        case MailTypeEnum.OutgoingMail:
                            var mailOutRow = mailOutDs.MailOut.FirstOrDefault(p => p.mail_id.ToString() == folder.Name);
                            if (mailOutRow != null) mailOutRow.has_pinned_file = true;
                            break;
                        // Protocol, Agreement and Other folders all map to rows of the MailOther
                        // table.
                        case MailTypeEnum.Protocol:
                        case MailTypeEnum.Agreement:
                        case MailTypeEnum.Other:
                            var mailOtherRow = mailOtherDs.MailOther.FirstOrDefault(p => p.mail_id.ToString() == folder.Name);
                            if (mailOtherRow != null) mailOtherRow.has_pinned_file = true;
                            break;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Возвращает путь до директории управляющего
    /// </summary>
    private string GetManagerPath(ManagerDS.ManagerRow row)
    {
        // A null row gives an empty path, which Directory.Exists reports as missing, so the
        // manager is skipped.
        if (row == null) return string.Empty;
        if (!row.IsfilestorageNull() && !string.IsNullOrEmpty(row.filestorage))
        {
            // Path.Combine returns filestorage itself when it is a rooted path, so an absolute
            // value ignores the configured root.
            return Path.Combine(Settings.Instance.AConnectedFMRoot, row.filestorage);
        }
        else
        {
            // Without filestorage, the folder name is "Документы " plus lastname, a space, and the
            // first letters of firstname and middlename. For example, lastname "A/B", firstname
            // "C" and no middlename give "Документы A-B C".
            var sb = new StringBuilder();
            sb.Append("Документы ");
            sb.AppendFormat("{0} ", row.lastname);
            // A null or empty firstname or middlename is left out.
            if (!row.IsfirstnameNull() && !string.IsNullOrEmpty(row.firstname))
            {
                sb.Append(row.firstname[0]);
            }

            if (!row.IsmiddlenameNull() && !string.IsNullOrEmpty(row.middlename))
            {
                sb.Append(row.middlename[0]);
            }

            // Guillemets and double quotes are removed; the remaining characters that Windows
            // forbids in file names become '-', ' ' or '_'.
            sb.Replace('«'.ToString(), "");
            sb.Replace('»'.ToString(), "");
            sb.Replace("\\", "-");
            sb.Replace("/", "-");
            sb.Replace("<", " ");
            sb.Replace(">", " ");
            sb.Replace("?", "_");
            sb.Replace("\"", "");
            sb.Replace("|", " ");
            sb.Replace(":", " ");
            sb.Replace("*", "-");

            return Path.Combine(Settings.Instance.AConnectedFMRoot, sb.ToString());
        }
    }

    /// <summary>
    /// Any mail type without a case here returns an empty string, which UpdateExistFiles treats as
    /// no folder.
    /// </summary>
    private string GetMailDirectoryPath(string docsPath, DBCommon.MailTypeEnum mailType)
    {
        switch (mailType)
        {
            //входящие
            case MailTypeEnum.IncomingMail:
                return Path.Combine(docsPath, "Входящие");
            //исходящие
            case MailTypeEnum.OutgoingMail:
                return Path.Combine(docsPath, "Исходящие");
            //договоры
            case MailTypeEnum.Agreement:
                return Path.Combine(docsPath, "Договоры");
            //приказы
            case MailTypeEnum.Protocol:
                return Path.Combine(docsPath, "Приказы");
            //прочие
            case MailTypeEnum.Other:
                return Path.Combine(docsPath, "Прочие");
        }

        return string.Empty;
    }

    #region [Database]

    private ManagerDS ReadManagers()
    {
        try
        {
            using IDbCommand command = connection.CreateCommand();
            command.CommandText = "SELECT * FROM Manager";
            command.Transaction = _updateTrans;
            // Mapping the adapter's default source table "Table" to "Manager" makes Fill load the
            // rows into the typed Manager table instead of a new untyped one; the other reads map
            // their tables the same way.
            var adapter = connection.GetAdapter();
            adapter.TableMappings.Add("Table", "Manager");
            adapter.SelectCommand = command;

            ManagerDS managerDS = new();
            adapter.Fill(managerDS);
            return managerDS;
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при получении списка управляющих", ex);
        }
    }

    private MailDS ReadIncomeMail()
    {
        try
        {
            using IDbCommand command = connection.CreateCommand();
            command.CommandText = "SELECT * FROM MailIn";
            command.Transaction = _updateTrans;
            var adapter = connection.GetAdapter();
            adapter.SelectCommand = command;
            adapter.TableMappings.Add("Table", "MailIn");
            MailDS ds = new();
            adapter.Fill(ds);
            return ds;
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при получении входящих из делопроизводства", ex);
        }
    }

    private MailOutDS ReadOutgoingMail()
    {
        try
        {
            using IDbCommand command = connection.CreateCommand();
            command.CommandText = "SELECT * FROM MailOut";
            command.Transaction = _updateTrans;
            var adapter = connection.GetAdapter();
            adapter.SelectCommand = command;
            adapter.TableMappings.Add("Table", "MailOut");
            MailOutDS ds = new();
            adapter.Fill(ds);
            return ds;
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при получении исходящих из делопроизводства", ex);
        }
    }

    private MailOtherDS readOtherMail()
    {
        try
        {
            using IDbCommand command = connection.CreateCommand();
            command.CommandText = "SELECT * FROM MailOther";
            command.Transaction = _updateTrans;
            var adapter = connection.GetAdapter();
            adapter.SelectCommand = command;
            adapter.TableMappings.Add("Table", "MailOther");
            MailOtherDS ds = new();
            adapter.Fill(ds);
            return ds;
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при получении договоров, приказов и прочих из делопроизводства", ex);
        }
    }

    /// <param name="transaction">Транзакция, в котором выполняется этот метод</param>
    private void UpdateIncomingMail(IDbTransaction transaction = null)
    {
        try
        {
            // Only UpdateCommand is set, so the DataSet must contain no added or deleted rows.
            // That holds here, because the scan only edits existing rows.
            var adapter = connection.GetAdapter();
            adapter.TableMappings.Add("Table", "MailIn");
            adapter.UpdateCommand = GetUpdateIncomingMailCommand();
            adapter.UpdateCommand.Transaction = _updateTrans;
            adapter.Update(mailDs);
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при обновлении входящих в делопроизводстве", ex);
        }
    }

    /// <param name="transaction">Транзакция, в котором выполняется этот метод</param>
    private void UpdateOutgoingMail(IDbTransaction transaction = null)
    {
        try
        {
            var adapter = connection.GetAdapter();
            adapter.TableMappings.Add("Table", "MailOut");
            adapter.UpdateCommand = GetUpdateOutgoingMailCommand();
            adapter.UpdateCommand.Transaction = _updateTrans;
            adapter.Update(mailOutDs);
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при обновлении исходящих в делопроизводстве", ex);
        }
    }

    /// <param name="transaction">Транзакция, в котором выполняется этот метод</param>
    private void updateOtherMail(IDbTransaction transaction = null)
    {
        try
        {
            var adapter = connection.GetAdapter();
            adapter.TableMappings.Add("Table", "MailOther");
            adapter.UpdateCommand = GetUpdateOtherMailCommand();
            adapter.UpdateCommand.Transaction = _updateTrans;
            adapter.Update(mailOtherDs);
        }
        catch (Exception ex)
        {
            throw new BOException("Произошла ошибка при обновлении договоров, приказов и прочих в делопроизводстве", ex);
        }
    }

    private IDbCommand GetUpdateIncomingMailCommand()
    {
        IDbCommand command = connection.CreateCommand();
        // Only has_pinned_file is written, keyed by mail_id; other columns of a modified row are
        // not sent.
        command.CommandText = "UPDATE MailIn SET has_pinned_file = @has_pinned_file WHERE mail_id = @mail_id";
        command.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
        command.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
        return command;
    }

    private IDbCommand GetUpdateOutgoingMailCommand()
    {
        IDbCommand command = connection.CreateCommand();
        // Same statement as for MailIn, aimed at the MailOut table.
        command.CommandText = "UPDATE MailOut SET has_pinned_file = @has_pinned_file WHERE mail_id = @mail_id";
        command.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
        command.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
        return command;
    }

    private IDbCommand GetUpdateOtherMailCommand()
    {
        IDbCommand command = connection.CreateCommand();
        // Same statement again, aimed at MailOther, which holds agreements, protocols and other
        // mail.
        command.CommandText = "UPDATE MailOther SET has_pinned_file = @has_pinned_file WHERE mail_id = @mail_id";
        command.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
        command.AddParameterWithoutValue("@mail_id", DbType.Guid, 0, "mail_id");
        return command;
    }
    #endregion
}
