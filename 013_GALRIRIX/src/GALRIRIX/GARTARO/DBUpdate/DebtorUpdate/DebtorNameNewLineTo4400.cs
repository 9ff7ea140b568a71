/*
 * Removes line breaks from the five name columns of every Deptor row as an upgrade step for
 * version 4.400. Update reads all debtors' names into a list, and for each debtor with a break in
 * any field it strips the breaks from all five fields and writes them back by deptor_id. The
 * connection and transaction are given once to the constructor and used by every command. Failures
 * are rethrown as DBUpdateException with a message naming the step that failed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using log4net;
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Очистка переводов строки из имен должников
    /// </summary>
    public class DebtorNameNewLineTo4400
    {
        /// <summary>
        /// Logger used by the static entry point to mark the start and end of the pass.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(DebtorNameNewLineTo4400));
        /// <summary>
        /// Соединение к хранилищу данных
        /// </summary>
        IDbConnection _oleDbConnection;
        /// <summary>
        /// Транзакция во время обновления
        /// </summary>
        IDbTransaction _updateTrans;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">подключение к хранилищу данных</param>
        /// <param name="tr">транзакция обновления</param>
        public DebtorNameNewLineTo4400(IDbConnection conn, IDbTransaction tr)
        {
            // Kept for the object's lifetime; GetDebtorsName and SetDebtorName both build their
            // commands on this connection and enlist them in this transaction.
            _oleDbConnection = conn;
            _updateTrans = tr;
        }

        /// <summary>
        /// Обновление информации о должнике
        /// </summary>
        /// <param name="versionDB">версия обновляемой БД</param>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        public static void UpdateDebtorNameNewLineTo4400(Version versionDB, IDbConnection conn,
            IDbTransaction updateTrans)
        {
            // Runs only for 4.400 given with two components, for which System.Version reports
            // Build as -1.
            if (versionDB.Major == 4 && versionDB.Minor == 400)
                if (versionDB.Build < 0)
                {
                    DebtorNameNewLineTo4400 up = new DebtorNameNewLineTo4400(conn, updateTrans);
                    try
                    {
                        log.Info("Начало обновления по исправлению переводов строк в именах должников..");
                        up.Update();
                        log.Info("Окончание обновления по исправлению переводов строк в именах должников.");
                    }
                    catch (Exception ex)
                    {
                        // Failures from the inner methods already arrive as DBUpdateException and
                        // are wrapped a second time here.
                        throw new DBUpdateException("Произошла ошибка при очистке символов перевода строки из имён должников, во время обновления базы до 4.4.", ex);
                    }
                }
        }

        /// <summary>
        /// Обновление
        /// </summary>
        public void Update()
        {
            // The full list is read and the reader closed before the first UPDATE runs on the same
            // connection and transaction.
            IEnumerable<DebtorName> debtorsName = GetDebtorsName();
            foreach (var nameRow in debtorsName)
            {
                // Debtors with no line break in any of the five fields are never written.
                if (HasNewLine(nameRow))
                {
                    ClearNewLineInName(nameRow);
                    SetDebtorName(nameRow);
                }   
            }
        }

        /// <summary>
        /// Получить информацию об должнике
        /// </summary>
        private IEnumerable<DebtorName> GetDebtorsName()
        {
            StringBuilder select = new StringBuilder();
            select.Append("SELECT deptor_id, last_name, first_name, middle_name, ");
            // OleDb connections get the column written as [name]; any other connection gets it
            // bare.
            if (IsSqlServerCode(_oleDbConnection))
                select.Append("[name], fullname ");
            else
                select.Append("name, fullname ");  
            select.Append("FROM Deptor");
            IDbCommand cmd = _oleDbConnection.CreateCommand();
            cmd.CommandText = select.ToString();
            cmd.Transaction = _updateTrans;
            try
            {
                var debtors = new List<DebtorName>();
                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DebtorName debtorName = new DebtorName();
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                // NULL columns are skipped, leaving the matching property null, so
                                // SetDebtorName writes NULL back for them.
                                if (reader.IsDBNull(i)) continue;
                                // Columns are matched by the name the reader reports, so [name] in
                                // the query still arrives here as name.
                                switch (reader.GetName(i))
                                {
                                    case "deptor_id":
                                        debtorName.DebtorId = reader.GetGuid(i);
                                        break;
                                    case "last_name":
                                        debtorName.Lastname = reader.GetString(i);
                                        break;
                                    case "first_name":
                                        debtorName.Firstname = reader.GetString(i);
                                        break;
                                    case "middle_name":
                                        debtorName.Middlename = reader.GetString(i);
                                        break;
                                    case "name":
                                        debtorName.Name = reader.GetString(i);
                                        break;
                                    case "fullname":
                                        debtorName.Fullname = reader.GetString(i);
                                        break;
                                    default: break;
                                }
                            }

                            debtors.Add(debtorName);
                        }
                    }
                }

                return debtors;
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении имён должника, во время обновления до 4.4.", ex);
            }
        }

        /// <summary>
        /// Имя должника содержит перевод строки
        /// </summary>
        /// <param name="debtorName">Наименование должника</param>
        /// <returns>true - имя должника содержит перевод строки; false - иначе</returns>
        private bool HasNewLine(DebtorName debtorName)
        {
            // Fields are checked in turn and the first one with a break decides; later fields are
            // not examined.
            if (HasNewLine(debtorName.Lastname))
                return true;
            if (HasNewLine(debtorName.Firstname))
                return true;
            if (HasNewLine(debtorName.Middlename))
                return true;
            if (HasNewLine(debtorName.Name))
                return true;
            if (HasNewLine(debtorName.Fullname))
                return true;
            return false;
        }

        /// <summary>
        /// Очистить символ перевода строки из наименования должника
        /// </summary>
        /// <param name="debtorName">Наименование должника</param>
        private void ClearNewLineInName(DebtorName debtorName)
        {
            // All five fields are cleaned, not only the one that matched, and all five are then
            // written back.
            debtorName.Lastname = ClearNewLineInName(debtorName.Lastname);
            debtorName.Firstname = ClearNewLineInName(debtorName.Firstname);
            debtorName.Middlename = ClearNewLineInName(debtorName.Middlename);
            debtorName.Name = ClearNewLineInName(debtorName.Name);
            debtorName.Fullname = ClearNewLineInName(debtorName.Fullname);
        }

        /// <summary>
        /// Имя должника содержит перевод строки
        /// </summary>
        /// <param name="name">имя должника</param>
        /// <returns>true - имя должника содержит перевод строки; false - иначе</returns>
        private bool HasNewLine(string name)
        {
            if (string.IsNullOrEmpty(name))
                return false;
            else
                return name.IndexOf("\r\n") != -1 || name.IndexOf("\n") != -1;
        }

        /// <summary>
        /// Очистить символ перевода строки из наименования должника
        /// </summary>
        /// <param name="name">Наименование должника</param>
        private string ClearNewLineInName(string name)
        {
            if (string.IsNullOrEmpty(name))
                return name;
            else
                return name.Replace("\r\n", "").Replace("\n", "");
        }

        /// <summary>
        /// Назначить новое наименование на должника
        /// </summary>
        /// <param name="debtorName">Наименование должника</param>
        private void SetDebtorName(DebtorName debtorName)
        {
            StringBuilder update = new StringBuilder();
            update.Append("UPDATE Deptor SET last_name = @last_name, ");
            update.Append("first_name = @first_name, ");
            update.Append("middle_name = @middle_name, ");
            if (IsSqlServerCode(_oleDbConnection))
                update.Append("[name] = @name, ");
            else
                update.Append("name = @name, ");
            update.Append("fullname = @fullname ");
            update.Append("WHERE deptor_id = @deptor_id");
            IDbCommand cmd = _oleDbConnection.CreateCommand();
            cmd.CommandText = update.ToString();
            cmd.Transaction = _updateTrans;
            // Name parts left empty by cleaning, such as a value that held only "\n", are stored
            // as NULL.
            AddParameterWithValue(cmd, "@last_name", DbType.String, AddDBNullIfNothing(debtorName.Lastname));
            AddParameterWithValue(cmd, "@first_name", DbType.String, AddDBNullIfNothing(debtorName.Firstname));
            AddParameterWithValue(cmd, "@middle_name", DbType.String, AddDBNullIfNothing(debtorName.Middlename));
            // Name and fullname keep empty strings without the empty-to-NULL conversion, unlike the
            // three name parts above; only null is stored as NULL.
            AddParameterWithValue(cmd, "@name", DbType.String, (object)debtorName.Name ?? DBNull.Value);
            AddParameterWithValue(cmd, "@fullname", DbType.String, (object)debtorName.Fullname ?? DBNull.Value);
            // The key comes from the row read earlier, so the UPDATE targets the debtor the names
            // were loaded from.
            AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, debtorName.DebtorId);
            try
            {
                using (cmd)
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при очистке символов перевода строки из имени должника, во время обновления базы до 4.4.", ex);
            }
        }

        /// <summary>
        /// Возвращает DBNull если объект равен null или является пустой строкой, иначе возвращает исходное значение.
        /// </summary>
        /// <param name="value">Исходное значение</param>
        private object AddDBNullIfNothing(object value)
        {
            // Null and empty strings both map to DBNull; any other value, including a string of
            // spaces, is passed through unchanged.
            if (value == null)
                return DBNull.Value;
            else if (value.GetType() == typeof(string) && string.IsNullOrEmpty((string) value))
            {
                return DBNull.Value;
            }
            else
            {
                return value;
            }
        }

        /// <summary>
        /// Добавить значение в параметр запроса
        /// </summary>
        /// <param name="cmd">Ссылка на объект запроса</param>
        /// <param name="paramName">Наименование параметра запроса</param>
        /// <param name="dbType">Тип параметра запроса</param>
        /// <param name="value">Значение параметра запроса</param>
        private void AddParameterWithValue(IDbCommand cmd, string paramName, DbType dbType, object value)
        {
            IDbDataParameter idParam;
            idParam = cmd.CreateParameter();
            idParam.ParameterName = paramName;
            idParam.DbType = dbType;
            idParam.Value = value;
            cmd.Parameters.Add(idParam);
        }

        /// <summary>
        /// Проверка соединения - для OleDb-подключений (SqlServer) вернет true, для остальных баз - false
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        private bool IsSqlServerCode(IDbConnection conn)
        {
            // Any OleDb connection counts as this dialect; the result only chooses between [name]
            // and name in the SQL.
            return conn is OleDbConnection;
        }
        /// <summary>
        /// One row's key and five name fields; a property stays null when its column was NULL.
        /// </summary>
        class DebtorName
        {
            public Guid DebtorId { get; set; }
            public string Lastname { get; set; }
            public string Firstname { get; set; }
            public string Middlename { get; set; }
            public string Name { get; set; }
            public string Fullname { get; set; }
        }
    }
}
