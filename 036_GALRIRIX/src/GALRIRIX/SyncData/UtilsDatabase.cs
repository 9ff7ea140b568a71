using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Gender.
    /// </summary>
    public enum Gender { He, She, It }
    
    /// <summary>
    /// Вспомогательные методы для работы с базой данных.
    /// </summary>
    public class UtilsDatabase
    {
        #region Task

        /// <summary>
        /// One shared MD5 instance; ComputeHash on a shared instance is not meant for several
        /// threads at once.
        /// </summary>
        private static MD5 md5 = new MD5CryptoServiceProvider();

        /// <summary>
        /// Получить все таблицы в БД.
        /// </summary>
        /// <param name="connection_string"></param>
        /// <returns></returns>
        public static string[] GetTables(string connection_string)
        {
            using (OleDbConnection connection = new OleDbConnection(connection_string))
            {
                return GetTables(connection);
            }
        }

        /// <summary>
        /// Получить все таблицы в БД.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static string[] GetTables(OleDbConnection connection)
        {
            // Opens a closed connection and leaves it open; the string overload closes it through
            // using.
            if (connection.State == ConnectionState.Closed)
                connection.Open();
            List<string> tables = new List<string>();
            var table_schema = connection.GetSchema("Tables", new string[] { null, null, null, "TABLE" });
            foreach (System.Data.DataRow r in table_schema.Rows)
            {
                // Tables without TABLE_NAME in the schema add nothing.
                if (table_schema.Columns.Contains("TABLE_NAME"))
                    tables.Add(r["TABLE_NAME"].ToString());
            }
            return tables.ToArray();
        }

        /// <summary>
        /// Получить DataSet, с информацией о Схеме: таблицах и колонках без данных.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static DataSet GetSchemaDS(OleDbConnection connection)
        {
            DataSet ds = new DataSet();
            string[] tables = UtilsDatabase.GetTables(connection);
            foreach (string table_name in tables)
            {
                var da = new OleDbDataAdapter(UtilsDatabase.GetQuerySelectTable(table_name), connection);
                da.FillSchema(ds, SchemaType.Source, table_name);
            }

            return ds;
        }

        /// <summary>
        /// Получить DataSet, с информацией о Схеме: таблицах, колонках и данными.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static DataSet GetDataDS(OleDbConnection connection)
        {
            DataSet ds = new DataSet();
            string[] tables = UtilsDatabase.GetTables(connection);
            foreach (string table_name in tables)
            {
                var da = new OleDbDataAdapter(UtilsDatabase.GetQuerySelectTable(table_name), connection);
                da.Fill(ds, table_name);
                // Fill runs before FillSchema, so the data is loaded first and the key and column
                // details are added after.
                da.FillSchema(ds, SchemaType.Source, table_name);
            }
            return ds;
        }        

        /// <summary>
        /// Получить DataTable, с информацией о Схеме: Колонках и данными.
        /// </summary>
        /// <param name="connection_string"></param>
        /// <param name="table_name"></param>
        /// <returns></returns>
        public static DataTable GetDataTable(string connection_string, string table_name)
        {
            using (OleDbConnection connection = new OleDbConnection(connection_string))
            {
                return GetDataTable(connection, table_name);
            }
        }  

        /// <summary>
        /// Получить DataTable, с информацией о Схеме: Колонках и данными.
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="table_name"></param>
        /// <returns></returns>
        public static DataTable GetDataTable(OleDbConnection connection, string table_name)
        {
            DataTable table = new DataTable(table_name);
            //А далее выполняем загрузку данных.
            var da = new OleDbDataAdapter(UtilsDatabase.GetQuerySelectTable(table_name), connection);
            da.Fill(table);
            da.FillSchema(table, SchemaType.Source);
            return table;
        }

        /// <summary>
        /// Получить описание схемы БД: таблицы и их колонки.
        /// </summary>
        /// <param name="connection_string"></param>
        /// <returns></returns>
        public static string GetSchema(string connection_string)
        {
            using (OleDbConnection connection = new OleDbConnection(connection_string))
            {
                return GetSchema(connection);
            }
        }

        /// <summary>
        /// Получить описание схемы БД: таблицы и их колонки.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static string GetSchema(OleDbConnection connection)
        {
            if (connection.State == ConnectionState.Closed)
                connection.Open();
            StringBuilder text = new StringBuilder();
            DataSet ds = GetSchemaDS(connection);
            foreach (DataTable table in ds.Tables.Cast<DataTable>().OrderBy(t => t.TableName))
            {
                text.AppendFormat("Table: {0}\r\n", table.TableName);
                foreach (DataColumn column in table.Columns.Cast<DataColumn>().OrderBy(c => c.ColumnName))
                {
                    text.AppendFormat("  Column: {0}\r\n", column.ColumnName);
                }
                text.AppendLine();
            }
            return text.ToString();
        }      

        /// <summary>
        /// возвращает строку: SELECT * FROM [ТАБЛИЦА].
        /// </summary>
        /// <param name="name_table"></param>
        /// <returns></returns>
        public static string GetQuerySelectTable(string name_table)
        {
            return string.Format("SELECT * FROM [{0}]", name_table);
        }

        /// <summary>
        /// Возвращает строку:  CREATE TABLE [ТАБЛИЦА].
        /// </summary>
        /// <param name="name_table"></param>
        /// <returns></returns>
        public static string GetQueryCreateTable(string name_table)
        {
            return string.Format("CREATE TABLE [{0}]", name_table);
        }

        /// <summary>
        /// Получить хэш значение от строки.
        /// </summary>
        /// <param name="text">Строку для обработки.</param>
        /// <returns>Полученный хэш.</returns>
        public static string Hash(string text)
        {
            return UtilsDatabase.Hash(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// Получить хэш значение от массива байт.
        /// </summary>
        /// <param name="bytes">Массив байт для обработки.</param>
        /// <returns>Полученный хэш.</returns>
        public static string Hash(byte[] bytes)
        {
            //Получаем байтовый хешв
            byte[] hash_bytes = md5.ComputeHash(bytes);
            //Полученный хеш, перевдим из байт в строку, при этом удаляем знаки "-":
            string hash = BitConverter.ToString(hash_bytes).Replace("-", string.Empty); 
            // Always 32 uppercase hex digits, from 16 bytes of MD5.
            return hash;
        }

        /// <summary>
        /// Получить форматированную строку.
        /// </summary>
        /// <param name="format">Формат в виде: D, E, F...</param>
        /// <returns>Значение в виде "-" в случае: форматирование не задано, значение =null NULL. В остальных случаях: значение форматированное.</returns>
        public static string FormatObject(object value, string format)
        {
            if ((value == null) || value is DBNull)
                return "-";
            if (string.IsNullOrEmpty(format))
                return value.ToString();
            //Создаем формат для строки.
            string stringFormat = string.Format("0:{1}", value, format);
            return string.Format("{" + stringFormat + "}", value);
        }

        #endregion
    }
}
