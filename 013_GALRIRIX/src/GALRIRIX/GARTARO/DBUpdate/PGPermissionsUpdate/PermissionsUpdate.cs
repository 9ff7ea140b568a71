using Npgsql;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.PGPermissionsUpdate
{
    /// <summary>
    /// Обновление прав пользователей базы данных
    /// </summary>
    public class PermissionsUpdate
    {
        /// <summary>
        /// Схема базы данных
        /// </summary>
        private const string s_schemaName = "public";
        
        /// <summary>
        /// Обновляет права пользователей базы данных
        /// </summary>
        /// <param name="conn">Подключение к базе данных</param>
        /// <param name="updateTrans">Транзакция для выполнения запросов</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Only an NpgsqlConnection is accepted, and the check is on the exact type, so a
            // subclass or a wrapping connection is also rejected before any query runs.
            EnsureConnectionSupported(conn); 
            
            // Список пользователей
            List<string> usernameList = GetUsernameList(conn, updateTrans);

            // Считываем пользователей, для которых нужно обновить права означенные в запросах
            UpdateSelectInsertDeleteUpdatePermissions(usernameList, conn, updateTrans);

            // Все права для последовательностей
            UpdateSequencesPermissions(usernameList, conn, updateTrans);

            // Все права для функций
            UpdateFunctionsPermissions(usernameList, conn, updateTrans);
        }

        /// <summary>
        /// Обновление прав пользователей на таблицы и представления
        /// </summary>
        /// <param name="usernameList">Список пользователей</param>
        /// <param name="conn">Подключение к базе данных</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdateSelectInsertDeleteUpdatePermissions(List<string> usernameList, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Список таблиц
            List<string> tableList = GetDatabaseTableList(conn, updateTrans);

            // Список пользователей, для которых нужно обновить права
            List<TablePermission>  upList = new List<TablePermission>();

            // Проверка пользователей на полноту прав обращения к базе данных
            foreach (var username in usernameList)
            {
                // Полный список таблиц и открываемых к ним прав для указанного пользователя
                var tablePermDict = GetUserPrivilegeOfTables(username, conn, updateTrans);

                // Every user is checked against every table and view in the schema. A table the
                // user holds no right on at all has no entry in the dictionary and is handled in
                // the else branch.
                foreach (var tableName in tableList)
                {
                    if (tablePermDict.ContainsKey(tableName))
                    {
                        var perm = tablePermDict[tableName];

                        // Если права открыты недостаточно
                        if (!(perm.CanDelete && perm.CanInsert && perm.CanSelect) || !perm.CanUpdate)
                        {
                            upList.Add(perm);
                        }
                    }
                    else
                    {
                        // This user has none of the four rights on the table, so a permission
                        // object with all flags false is queued for a full grant.
                        upList.Add(new TablePermission
                        {
                            Username= username,
                            TableName= tableName
                        });
                    }
                }
            }

            // Обновление прав у пользователей
            foreach (var up in upList)
            {
                // Grants run only after all reads are done, and they run inside the caller's
                // transaction. If one GRANT fails, a BOException is thrown and the remaining
                // grants are not issued.
                SetUserPrivilegeToTable(up.Username, up.TableName, conn, updateTrans);
            }
        }

        /// <summary>
        /// Получение списка пользователей базы данных
        /// </summary>
        /// <param name="conn">Подключение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <returns></returns>
        /// <exception cref="BOException"></exception>
        private List<string> GetUsernameList(IDbConnection conn, IDbTransaction updateTrans)
        {
            var result = new List<string>();

            // Формируем запрос
            StringBuilder sb = new StringBuilder();
            // Only roles that already hold one of the four rights on some object in the schema are
            // returned. A role with no such right is never listed, so it gets no grants here.
            sb.Append("SELECT u.grantee FROM (");
            sb.Append("SELECT grantee FROM information_schema.table_privileges ");
            sb.Append("WHERE table_schema = @schemaname ");
            sb.Append("AND privilege_type IN ('SELECT','UPDATE','DELETE','INSERT') ");
            sb.Append("GROUP BY grantee");
            sb.Append(") u ");
            // The join with pg_roles drops superusers, because they bypass privilege checks and
            // need no grants. It also drops grantees such as PUBLIC that have no row in pg_roles.
            sb.Append("INNER JOIN pg_catalog.pg_roles r ON r.rolname = u.grantee ");
            sb.Append("WHERE rolsuper = false");

            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sb.ToString();
                    cur.Transaction = updateTrans;

                    // Параметры команды
                    cur.AddWithValue("@schemaname", s_schemaName);

                    // Читаем данные
                    using (var read = cur.ExecuteReader())
                    {
                        while (read.Read())
                        {
                            if (!read.IsDBNull(0))
                            {
                                result.Add(read.GetString(0));
                            }
                        }
                        read.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка пользователей", ex);
            }
        }

        /// <summary>
        /// Получение списка таблиц и представлений базы данных
        /// </summary>
        /// <param name="conn">Подключение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <returns></returns>
        /// <exception cref="BOException"></exception>
        private List<string> GetDatabaseTableList(IDbConnection conn, IDbTransaction updateTrans)
        {
            var result = new List<string>();

            // Формируем запрос
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT table_name FROM information_schema.tables ");
            sb.Append("WHERE table_schema = @schemaname ");
            sb.Append("AND table_type IN ('BASE TABLE','VIEW')");

            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sb.ToString();
                    cur.Transaction = updateTrans;

                    // Параметры команды
                    cur.AddWithValue("@schemaname", s_schemaName);

                    // Читаем данные
                    using (var read = cur.ExecuteReader())
                    {
                        while (read.Read())
                        {
                            if (!read.IsDBNull(0))
                                result.Add(read.GetString(0));
                        }
                        read.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка таблиц базы данных", ex);
            }
        }

        /// <summary>
        /// Получение прав пользователя на таблицы и представления
        /// </summary>
        /// <param name="username">Имя пользователя</param>
        /// <param name="conn">Подключение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <returns></returns>
        /// <exception cref="BOException"></exception>
        private Dictionary<string, TablePermission> GetUserPrivilegeOfTables(string username, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Список таблиц
            Dictionary<string, TablePermission> tablesDict = new Dictionary<string, TablePermission>();

            // Формируем запрос
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT table_name, privilege_type FROM information_schema.table_privileges ");
            sb.Append("WHERE table_schema = @schemaname ");
            sb.Append("AND privilege_type IN ('SELECT','UPDATE','DELETE','INSERT') ");
            sb.Append("AND grantee = @username");

            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sb.ToString();
                    cur.Transaction = updateTrans;

                    // Параметры команды
                    cur.AddWithValue("@schemaname", s_schemaName);
                    cur.AddWithValue("@username", username);

                    // Читаем данные
                    using (var read = cur.ExecuteReader())
                    {
                        // Each row is a single table and privilege pair, so the rights for one
                        // table arrive over several rows and are merged into one object per table
                        // name.
                        while (read.Read())
                        {
                            if (read.IsDBNull(0) || read.IsDBNull(1))
                            {
                                continue;
                            }

                            string tableName = read.GetString(0);

                            if (string.IsNullOrEmpty(tableName))
                            {
                                continue;
                            }

                            string permName = read.GetString(1);

                            TablePermission userPerm = null;

                            if (tablesDict.ContainsKey(tableName))
                            {
                                userPerm = tablesDict[tableName];
                            }
                            else
                            {
                                userPerm = new TablePermission
                                {
                                    TableName = tableName,
                                    Username = username
                                };

                                tablesDict.Add(tableName, userPerm);
                            }

                            // Privilege names other than the four listed are ignored. The query
                            // already limits rows to those four names.
                            this.SetPrivilegeName(userPerm, permName);
                        }
                        read.Close();
                    }
                }

                return tablesDict;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении прав на таблицы и представления", ex);
            }
        }

        /// <summary>
        /// Устанавливает конкретное право
        /// </summary>
        /// <param name="userPerm">Права пользователя на таблицу</param>
        /// <param name="permName">Имя права</param>
        private void SetPrivilegeName(TablePermission userPerm, string permName)
        {
            switch (permName)
            {
                case "SELECT":
                    {
                        userPerm.CanSelect = true;
                        break;
                    }
                case "UPDATE":
                    {
                        userPerm.CanUpdate = true;
                        break;
                    }
                case "DELETE":
                    {
                        userPerm.CanDelete = true;
                        break;
                    }
                case "INSERT":
                    {
                        userPerm.CanInsert = true;
                        break;
                    }
            }
        }

        /// <summary>
        /// Выдает права пользователю на таблицу
        /// </summary>
        /// <param name="username"></param>
        /// <param name="tableName"></param>
        /// <param name="updateTrans"></param>
        private void SetUserPrivilegeToTable(string username, string tableName, IDbConnection conn, IDbTransaction updateTrans)
        {
            // The table name and user name are quoted so that mixed case and special characters
            // survive. The schema name is a constant and is written unquoted.
            string sql = $"GRANT SELECT, UPDATE, INSERT, DELETE ON TABLE {s_schemaName}.{QuoteIdentifier(tableName)} TO {QuoteIdentifier(username)}";

            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sql;
                    cur.Transaction = updateTrans;
                    cur.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = $"Произошла ошибка при выдаче прав на таблицу {tableName} пользователю {username}";
                throw new BOException(message, ex);
            }
        }

        /// <summary>
        /// Обновление прав пользователей на последовательности
        /// </summary>
        /// <param name="usernameList">Список пользователей</param>
        /// <param name="conn">Подключение к базе данных</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdateSequencesPermissions(List<string> usernameList, IDbConnection conn, IDbTransaction updateTrans)
        {
            foreach (var username in usernameList)
            {
                UpdateSequencePrivilege(username, conn, updateTrans);
            }
        }

        /// <summary>
        /// Обновление права пользователя на последовательность
        /// </summary>
        /// <param name="username">Имя пользователя</param>
        /// <param name="conn">Подключение</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdateSequencePrivilege(string username, IDbConnection conn, IDbTransaction updateTrans)
        {
            // SQL-код обновления прав пола USAGE на последовательности
            string sql = $"GRANT USAGE ON ALL SEQUENCES IN SCHEMA \"{s_schemaName}\" TO {QuoteIdentifier(username)}";
            // Подключение к базе данных
            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sql;
                    cur.Transaction = updateTrans;

                    cur.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = $"Произошла ошибка при выдаче прав на последовательности пользователю {username}";
                throw new BOException(message, ex);
            }
        }

        /// <summary>
        /// Обновление прав пользователей на функции обращения к базе данных
        /// </summary>
        /// <param name="usernameList">Список пользователей</param>
        /// <param name="conn">Подключение к базе данных</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdateFunctionsPermissions(List<string> usernameList, IDbConnection conn, IDbTransaction updateTrans)
        {
            foreach (var username in usernameList)
            {
                UpdateFunctionPrivilege(username, conn, updateTrans);
            }
        }

        /// <summary>
        /// Обновление права пользователя на вызов функций обращения к базе данных
        /// </summary>
        /// <param name="username">Имя пользователя</param>
        /// <param name="conn">Подключение</param>
        /// <param name="updateTrans">Транзакция</param>
        private void UpdateFunctionPrivilege(string username, IDbConnection conn, IDbTransaction updateTrans)
        {
            // SQL-код выдачи права EXECUTE на функции
            string sql = $"GRANT EXECUTE ON ALL FUNCTIONS IN SCHEMA \"{s_schemaName}\" TO {QuoteIdentifier(username)}";
            // Подключение к базе данных
            try
            {
                using (var cur = conn.CreateCommand())
                {
                    cur.CommandText = sql;
                    cur.Transaction = updateTrans;

                    cur.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = $"Произошла ошибка при выдаче прав на вызов функций пользователю {username}";
                throw new BOException(message, ex);
            }
        }

        /// <summary>
        /// Заключает идентификатор в кавычки с экранированием
        /// </summary>
        /// <param name="name">Идентификатор</param>
        /// <returns></returns>
        private static string QuoteIdentifier(string name)
        {
            // Embedded double quotes are doubled, so a name like ab"c becomes "ab""c". A null name
            // turns into an empty quoted identifier.
            return "\"" + (name ?? string.Empty).Replace("\"", "\"\"") + "\"";
        }

        /// <summary>
        /// Проверяет поддерживаемость выбранного тила подключения
        /// </summary>
        /// <param name="conn"></param>
        /// <exception cref="NotSupportedException"></exception>
        private void EnsureConnectionSupported(IDbConnection conn)
        {
            if (!conn.GetType().Equals(typeof(NpgsqlConnection)))
            {
                throw new NotSupportedException("Данный тип подключения не поддерживается");
            }
        }

        /// <summary>
        /// Права пользователя
        /// </summary>
        private class TablePermission
        {
            /// <summary>
            /// Имя пользователя
            /// </summary>
            public string Username { get; set; } = null;

            /// <summary>
            /// Имя таблицы
            /// </summary>
            public string TableName { get; set; } = null;

            /// <summary>
            /// Право на SELECT
            /// </summary>
            public bool CanSelect { get; set; } = false;

            /// <summary>
            /// Право на INSERT
            /// </summary>
            public bool CanInsert { get; set; } = false;

            /// <summary>
            /// Право на UPDATE
            /// </summary>
            public bool CanUpdate { get; set; } = false;

            /// <summary>
            /// Право на DELETE
            /// </summary>
            public bool CanDelete { get; set; } = false;
        }
    }
}
