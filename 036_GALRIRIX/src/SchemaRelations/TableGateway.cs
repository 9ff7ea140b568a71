/*
 * Wraps one table of an OleDb database session for synchronization. It lazily loads the table's
 * rows and schema, indexes rows by their key values, and generates parameterized INSERT, UPDATE
 * and DELETE statements with matching parameter lists. When two gateways are compared, GetNewRows
 * finds the rows of this table that are absent from the other, or the rows present in both whose
 * values differ. The caches live in protected fields and are filled on first property access;
 * SetKeys replaces the key columns and clears the caches built from them. Commands run on the
 * session's connection and transaction, and each execution is logged with parameter values
 * substituted into the text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using GALRIRIX.SyncData;

namespace SchemaRelations
{
    internal class TableGateway
    {
        #region Constructor

        /// <summary>
        /// The session supplies the connection, the transaction and the column metadata used by
        /// every load and command.
        /// </summary>
        public TableGateway(string name, DbSync.DatabaseSession db)
        {
            this.Name = name;
            this.DB = db;
        }

        #endregion

        #region Fields

        /// <summary>
        /// Lazily filled caches. Only SetKeys resets anything, and only the key names, the key
        /// index and the delete SQL.
        /// </summary>
        protected DataTable SourceTable;
        protected DataTable SchemaTable;
        protected ColumnSync[] ColumnSyncs;
        protected string[] KeyNames;
        /// <summary>
        /// Maps the key string built by GetKeyString to the first source row with that key.
        /// </summary>
        protected Dictionary<string, DataRow> HashIndex;
        protected string InsertSql;
        /// <summary>
        /// Type templates with one parameter per column, in Columns order; commands receive new
        /// parameters copied from them.
        /// </summary>
        protected OleDbParameter[] ParameterCache;
        protected string DeleteSql;

        private string name;
        private DbSync.DatabaseSession db;

        #endregion

        #region Properties

        public string Name
        {
            get { return name; }
            protected set { name = value; }
        }
        /// <summary>
        /// Each get goes through the lazy loader, so the first access queries the database.
        /// </summary>
        public DataTable TableSource
        {
            get { return LoadSourceTable(); }
        }
        public DataTable TableSchema
        {
            get { return LoadSchemaTable(); }
        }
        public string[] Keys
        {
            get { return LoadKeys(); }
        }
        public Dictionary<string, DataRow> HashKeys
        {
            get { return LoadHashIndex(); }
        }
        /// <summary>
        /// Columns come from the schema-only table, not from TableSource, so reading them loads no
        /// rows.
        /// </summary>
        public DataColumnCollection Columns
        {
            get { return this.TableSchema.Columns; }
        }
        public ColumnSync[] ColumnsSync
        {
            get { return this.LoadColumnSyncs(); }
        }

        protected DbSync.DatabaseSession DB
        {
            get { return db; }
            set { db = value; }
        }
        public string InsertCommand
        {
            get { return this.BuildInsertSql(); }
        }

        public OleDbParameter[] Parameters
        {
            get { return this.BuildParameters(); }
        }

        public string QuereDeleteByKeys
        {
            get { return this.BuildDeleteSql(); }
        }

        #endregion

        #region Methods create object

        protected DataTable LoadSourceTable()
        {
            if (this.SourceTable == null)
            {
                DataTable dt = new DataTable(this.Name);
                OleDbDataAdapter adapter = this.GetAdapter();
                // Fill loads the rows; FillSchema then adds schema information such as the primary
                // key to the same table.
                adapter.Fill(dt);
                adapter.FillSchema(dt, SchemaType.Source);
                this.SourceTable = dt;
            }

            return this.SourceTable;
        }
        protected DataTable LoadSchemaTable()
        {
            if (this.SchemaTable == null)
            {
                DataTable dt = new DataTable(this.Name);
                OleDbDataAdapter adapter = this.GetAdapter();
                // A separate query reads only the schema, so column and key lookups need no data
                // rows.
                adapter.FillSchema(dt, SchemaType.Source);
                this.SchemaTable = dt;
            }

            return this.SchemaTable;
        }
        protected ColumnSync[] LoadColumnSyncs()
        {
            if (this.ColumnSyncs == null)
            {
                List<ColumnSync> list = new List<ColumnSync>();

                foreach (DataColumn dc in this.Columns)
                {
                    list.Add(new ColumnSync(dc));
                }

                this.ColumnSyncs = list.ToArray();
            }

            return this.ColumnSyncs;
        }
        protected string[] LoadKeys()
        {
            if (this.KeyNames == null)
            {
                // Defaults to the primary key reported by the provider; a table without one yields
                // an empty array unless SetKeys supplies names.
                this.KeyNames = this.TableSchema.PrimaryKey.Select(c => c.ColumnName).ToArray();
            }

            return this.KeyNames;
        }
        protected Dictionary<string, DataRow> LoadHashIndex()
        {
            if (this.HashIndex == null)
            {
                this.HashIndex = new Dictionary<string, DataRow>();

                foreach (DataRow row in this.TableSource.Rows)
                {
                    // A key string is each key value followed by ';', e.g. keys Id and Code with
                    // values 5 and "A" give "5;A;".
                    string key = this.GetKeyString(row);

                    // пустой ключ!!!
                    if (string.IsNullOrEmpty(key))
                        continue;

                    // The string is empty only when there are no key columns; in that case every
                    // row is skipped and the index stays empty. Of rows sharing a key, the first
                    // one is kept.
                    if (!this.HashIndex.ContainsKey(key))
                    {
                        this.HashIndex.Add(key, row);
                    }
                }
            }
            return this.HashIndex;
        }

        protected string GetKeyString(DataRow row)
        {
            StringBuilder value_key = new StringBuilder();

            // Keys is the property, so the primary key is loaded on first use; a DBNull value
            // contributes an empty string.
            foreach (string key in Keys)
            {
                value_key.Append(row[key].ToString() + ";");
            }

            return value_key.ToString();
        }

        protected string BuildInsertSql()
        {
            if (this.InsertSql == null)
            {
                List<string> col_names = new List<string>();
                StringBuilder sb_columns = new StringBuilder();
                StringBuilder sb_parameters = new StringBuilder();

                foreach (DataColumn dc in this.Columns)
                {
                    sb_columns.Append("[" + dc.ColumnName + "], ");
                    sb_parameters.Append("@" + dc.ColumnName + ", ");
                }

                string cols = sb_columns.ToString();
                string p_cols = sb_parameters.ToString();

                // Trimming removes the trailing ", " left by the loop.
                cols = cols.TrimEnd(new char[] { ' ', ',' });
                p_cols = p_cols.TrimEnd(new char[] { ' ', ',' });

                // Example for columns Id and Name in table T: INSERT INTO [T] ([Id], [Name])
                // VALUES (@Id, @Name).
                this.InsertSql = string.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", this.Name,
                    cols, p_cols);
            }
            return this.InsertSql;
        }

        /// <summary>
        /// Возвращает список OleDbParameter для каждого столбца.
        /// </summary>
        protected OleDbParameter[] BuildParameters()
        {
            if (this.ParameterCache == null)
            {
                List<OleDbParameter> list_params = new List<OleDbParameter>();

                DataRow row;

                foreach (DataColumn dc in this.Columns)
                {
                    // выбрать инфу о стобце
                    row = this.DB.TableColumns.Rows.Cast<DataRow>().FirstOrDefault(
                        r => (r["TABLE_NAME"].ToString() == this.Name) &&
                             (r["COLUMN_NAME"].ToString() == dc.ColumnName));

                    // Parameters follow Columns order, the same order as the INSERT text. OleDb
                    // binds parameters by position, so this order is what ties values to columns.
                    // The type comes from the session's column metadata, with table and column
                    // names matched exactly.
                    list_params.Add(new OleDbParameter("@" + dc.ColumnName, (OleDbType)row["DATA_TYPE"]));
                }

                this.ParameterCache = list_params.ToArray();
            }

            return this.ParameterCache;
        }

        protected string BuildDeleteSql()
        {
            if (this.DeleteSql == null)
            {
                StringBuilder sb_columns = new StringBuilder();

                if (Keys.Length > 0)
                {
                    for (int ctr = 0; ctr < this.Keys.Length - 1; ctr++)
                    {
                        // Key names are not bracketed here, unlike the INSERT column list.
                        sb_columns.Append(string.Format("{0} = @{0} AND ", this.Keys[ctr]));
                    }

                    sb_columns.Append(string.Format("{0} = @{0}", Keys.Last()));
                }

                // Example for keys Id and Code: DELETE FROM [T] WHERE (Id = @Id AND Code = @Code).
                this.DeleteSql = string.Format("DELETE FROM [{0}] WHERE ({1})", this.Name,
                    sb_columns.ToString());
            }

            return this.DeleteSql;
        }

        #endregion

        #region Methods private archives

        /// <summary>
        /// Задает ключ, совокупность которых идентифицирует строку в таблице
        /// </summary>
        /// <param name="keys">Ключи</param>
        public void SetKeys(string[] keys)
        {
            // Resetting the index and the delete SQL makes the next use rebuild them from the new
            // keys.
            this.KeyNames = keys;
            this.HashIndex = null;
            this.DeleteSql = null;
        }

        public void UpdateTable()
        {
            var adapter = GetAdapter();
            // A fresh adapter with its command builder writes the pending changes of the cached
            // TableSource back to the database.
            adapter.Update(this.TableSource);
        }

        public void SaveColumns(ColumnSync[] Columns)
        {
            DB.CreateTable(Name, Columns.ToArray());
        }

        public bool ContainsRow(DataRow search_row)
        {
            return FindRow(search_row) != null;
        }

        public DataRow FindRow(DataRow search_row)
        {
            // The key string uses this gateway's Keys, so the searched row must have columns with
            // those names, even when it comes from another table.
            string key = this.GetKeyString(search_row);

            DataRow dest_row = null;
            this.HashKeys.TryGetValue(key, out dest_row);
            return dest_row;
        }

        public T[] GetNewRows<T>(TableGateway table) where T : RowSync
        {
            var rows = new List<T>();

            foreach (DataRow dr in this.TableSource.Rows)
            {
                // ContainsRow uses the other gateway's keys and index.
                if (!table.ContainsRow(dr))
                {
                    // T needs a public parameterless constructor for Activator.CreateInstance.
                    var new_row = System.Activator.CreateInstance<T>();
                    new_row.Row = dr;
                    rows.Add(new_row);
                }
            }

            return rows.ToArray();
        }

        public RowSyncUpdate[] GetNewRows(TableGateway table)
        {
            var updates = new List<RowSyncUpdate>();

            foreach (DataRow dr in this.TableSource.Rows)
            {
                DataRow found_row = table.FindRow(dr);
                if (found_row == null) continue;

                // The other table's row is passed first and this table's row second, together with
                // this table's column list; a null result means no difference.
                var found_update = RowSyncUpdate.GetDiff(found_row, dr, this.ColumnsSync);

                if (found_update != null)
                    updates.Add(found_update);
            }

            return updates.ToArray();
        }

        protected static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(TableGateway));

        public OleDbDataAdapter GetAdapter()
        {
            return CreateAdapter(this.Name, this.DB.Connection, this.DB.Transaction);
        }
        public string BuildUpdateSql(string[] columns)
        {
            StringBuilder var_columns = new StringBuilder();
            StringBuilder keys_columns = new StringBuilder();

            foreach (string col_name in columns)
            {
                // Column names are bracketed in SET but key names in WHERE are not. The SET
                // parameters precede the key parameters, which is the order in which ExecuteUpdate
                // adds values.
                var_columns.AppendFormat("[{0}] = @{0}, ", col_name);
            }
            if (this.Keys.Length > 0)
            {
                for (int ctr = 0; ctr < this.Keys.Length - 1; ctr++)
                {
                    keys_columns.Append(string.Format("{0} = @{0} AND ", this.Keys[ctr]));
                }

                keys_columns.Append(string.Format("{0} = @{0}", Keys.Last()));
            }

            var v = var_columns.ToString();
            String vc = v.TrimEnd(new char[] { ' ', ',' });

            // Example for column Name and key Id: UPDATE [T] SET [Name] = @Name WHERE Id = @Id.
            return string.Format("UPDATE [{0}] SET {1} WHERE {2}", this.Name, 
                vc, keys_columns.ToString());
        }

        private OleDbParameter GetOleDbParameter(string name)
        {
            // Names may be given with or without the leading '@'.
            if (!name.StartsWith("@")) name = "@" + name;
            OleDbParameter template = Parameters.FirstOrDefault(p => string.Compare(p.ParameterName, name) == 0);
            // A new parameter is built from the cached template each time, so the template is
            // never attached to a command; the name must match a column name exactly.
            return new OleDbParameter(template.ParameterName, template.OleDbType);
        }
        private OleDbParameter GetOleDbParameter(string name, object value)
        {
            OleDbParameter param = GetOleDbParameter(name);
            param.Value = value;
            return param;
        }
        public void InsertRow(object[] list_values)
        {
            OleDbCommand command = new OleDbCommand(this.InsertCommand, this.DB.Connection, this.DB.Transaction);

            // list_values must be in Columns order and have at least as many items as Parameters.
            for (int ctr = 0; ctr < this.Parameters.Length; ctr++)
            {
                command.Parameters.Add(GetOleDbParameter(Parameters[ctr].ParameterName, list_values[ctr])); ;
            }

            ExecuteCommand(command);
        }

        public void DeleteByKeys(object[] values)
        {
            OleDbCommand command = new OleDbCommand(this.QuereDeleteByKeys, this.DB.Connection, this.DB.Transaction);

            // values are taken in Keys order to match the WHERE clause.
            for (int ctr = 0; ctr < this.Keys.Length; ctr++)
            {
                command.Parameters.Add(GetOleDbParameter(Keys[ctr], values[ctr])); ;
            }

            ExecuteCommand(command);
        }

        public void ExecuteUpdate(string query, string[] fields, object[] new_values, string[] keys, object[] key_values)
        {
            OleDbCommand command = new OleDbCommand(query, this.DB.Connection, this.DB.Transaction);

            // fields and new_values are paired by index and added before the keys, matching the
            // SET-then-WHERE order of BuildUpdateSql, since parameters bind by position.
            for (int ctr = 0; ctr < new_values.Length; ctr++)
            {
                command.Parameters.Add(GetOleDbParameter(fields[ctr], new_values[ctr]));
            }

            for (int ctr = 0; ctr < key_values.Length; ctr++)
            {
                command.Parameters.Add(GetOleDbParameter(keys[ctr], key_values[ctr]));
            }

            ExecuteCommand(command);
        }

        void ExecuteCommand(OleDbCommand cmd)
        {
            try
            {
                cmd.ExecuteNonQuery();
                // The statement is logged only after it succeeds.
                Log.Debug(GetCommandText(cmd));
            }
            catch (Exception ex)
            {
                Log.Error(GetCommandText(cmd), ex);
                // The failure is logged and then rethrown, so the caller still sees it.
                throw ex;
            }
        }

        private string GetCommandText(OleDbCommand cmd)
        {
            string str = cmd.CommandText;

            if (cmd.Parameters != null)
                foreach (OleDbParameter param in cmd.Parameters)
                {
                    // For logging only, each parameter name is replaced by its value in the text,
                    // e.g. "Id = @Id" with value 5 reads "Id = 5"; a null value becomes an empty
                    // string.
                    str = str.Replace(param.ParameterName, param.Value != null ? param.Value.ToString() : string.Empty);
                }

            return str;
        }

        public object[] GetKeyValues(DataRow row)
        {
            return TableGateway.ReadValues(row, this.Keys);
        }

        public DataRow FindRowByValues(FieldValue[] values)
        {
            // Linear scan in row order that returns the first row matching every field; an empty
            // values array therefore returns the first row.
            foreach (DataRow row in this.TableSource.Rows)
            {
                if (CompareByValues(row, values))
                {
                    return row;
                }
            }

            return null;
        }

        private bool CompareByValues(DataRow row, FieldValue[] values)
        {
            foreach (var value in values)
            {
                // Equals is called on the boxed value, so the stored type has to match as well: a
                // boxed int never equals a boxed long holding the same number.
                if (!value.Value.Equals(row[value.Field]))
                {
                    return false;
                }
            }
            return true;
        }
        #endregion

        #region static methods

        public static OleDbDataAdapter CreateAdapter(string table_name, OleDbConnection connection, OleDbTransaction transaction)
        {
            string do_select = UtilsDatabase.GetQuerySelectTable(table_name);

            OleDbCommand Command = new OleDbCommand(do_select, connection, transaction);
            OleDbDataAdapter Adapter = new OleDbDataAdapter(Command);
            // The command builder attached to the adapter supplies the insert, update and delete
            // commands that UpdateTable relies on, and brackets quote the names it generates.
            OleDbCommandBuilder build = new OleDbCommandBuilder(Adapter);
            build.QuotePrefix = "[";
            build.QuoteSuffix = "]";
            return Adapter;
        }

        public static object[] ReadValues(DataRow row, string[] keys)
        {
            var list = new List<object>();

            foreach (var key in keys)
            {
                // Values are returned in the order of the given key names.
                list.Add(row[key]);
            }

            return list.ToArray();
        }

        public static FieldValue[] ToFieldValues(DataRow row, string[] keys)
        {
            var list = new List<FieldValue>();

            foreach (var key in keys)
            {
                list.Add(new FieldValue(key, row[key]));
            }

            return list.ToArray();
        }

        #endregion
    }
}
