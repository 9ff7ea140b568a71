/*
 * Holds one OLE DB connection and an optional transaction for a database, runs non-query SQL
 * inside that transaction, and drops or recreates foreign-key relations from a loaded schema. The
 * Connection and Transaction properties are shared state: OpenConnection lazily opens the
 * connection and all other database methods go through it. Commands pick up whatever Transaction
 * is current, so BeginTransaction must come before commands that should commit or roll back
 * together. DropRelations and CreateRelations read Relations, so LoadRelations has to run first.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using GALRIRIX.SyncData;
using App.Replication;
using SchemaRelations;

namespace DbSync
{
	/// <summary>
	/// Работа с базой данных
	/// </summary>
	internal abstract class DatabaseSession: IDisposable
	{
		#region Свойства
		
		public Logger Logger { get; set; }
		public string ConnectionString { get; protected set; }
		public OleDbConnection Connection { get; protected set; }
		public OleDbTransaction Transaction { get; protected set; }
		
		public RelationSchema Relations { get; protected set; }
		public DataTable TableColumns { get; protected set; }
		public TableInfo[] ListTableInfo { get; set; }

		#endregion Свойства

		#region Соединения и транзакции

		public OleDbConnection OpenConnection()
		{
			// A connection that exists but is not open is replaced with a new object rather than
			// reopened.
			if (this.Connection == null || this.Connection.State != ConnectionState.Open)
			{
				this.Connection = new OleDbConnection(ConnectionString);
				this.Connection.Open();
			}
			return this.Connection;
		}

		public void BeginTransaction()
		{
			this.Transaction = this.OpenConnection().BeginTransaction();
		}
		public void CommitTransaction()
		{
			// Commit and rollback do nothing when no transaction is active, so a second call is
			// harmless.
			if (this.Transaction != null)
			{
				this.Transaction.Commit();

				this.Transaction.Dispose();
				// Clearing the property makes later commands run without a transaction and turns a
				// repeat commit into a no-op.
				this.Transaction = null;
			}
		}

		public void RollbackTransaction()
		{
			if (this.Transaction != null)
			{
				this.Transaction.Rollback();

				this.Transaction.Dispose();
				this.Transaction = null;
			}
		}

		#endregion Соединения и транзакции


		#region Загрузка данных
		
		/// <summary>
		/// Обновляет все связи в БД
		/// </summary>
		public void LoadRelations()
		{
			this.OpenConnection();
			this.Relations = RelationSchema.LoadRelations(this.Connection);
		}

		

		public void CreateTable(string table_name, ColumnSync[] Columns)
		{
			string query = BuildCreateTableQuery(table_name, Columns);
			this.ExecuteCommand(query);
		}

		protected void ExecuteCommand(string query)
		{
			this.OpenConnection();
			using (OleDbCommand com = this.Connection.CreateCommand())
			{
				com.CommandText = query.ToString();
				// When no transaction is open this is null and the command runs on its own.
				com.Transaction = this.Transaction;
				com.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Удаляет все связи в БД
		/// </summary>
		protected void DropRelations()
		{
			// Drop commands run in the order of Relations.Relations; an exception stops the loop
			// and leaves the remaining relations in place.
			foreach (RelationInfo r in this.Relations.Relations) {
				this.ExecuteCommand(r.CommandDrop);
			}
		}

		/// <summary>
		/// Создает все связи из Релейшнов
		/// </summary>
		protected void CreateRelations()
		{
			foreach (RelationInfo r in this.Relations.Relations) {
				this.ExecuteCommand(r.CommandCreate);
			}
		}

		#endregion Загрузка данных
		
		#region IDisposable
		
		public void Dispose()
		{
			// Only closes the connection; an open Transaction is neither committed nor rolled back
			// here.
			if (this.Connection != null) {
				this.Connection.Close();
			}
			this.Connection = null;
		}
		
		
		#endregion IDisposable
		
		#region Protected-методы
		
		/// <summary>
		/// Example: table T with columns A of type int and B of type text gives the create-table
		/// prefix from UtilsDatabase followed by " ( [A] int, [B] text );", with each Type.Title
		/// inserted as written.
		/// </summary>
		protected static string BuildCreateTableQuery(string table_name, ColumnSync[] Columns)
		{
			StringBuilder query = new StringBuilder();
			query.AppendFormat(UtilsDatabase.GetQueryCreateTable(table_name));
			query.Append(" ( ");

			for (int i = 0; i < Columns.Length; i++)
			{
				query.AppendFormat("[{0}] {1}", Columns[i].Name, Columns[i].Type.Title);
				// The separator goes between columns only, never after the last one.
				if (i < Columns.Length - 1) query.Append(", ");
			}

			query.Append(" );");

			return query.ToString();
		}
		
		#endregion Protected-методы
	}
	
	
}
