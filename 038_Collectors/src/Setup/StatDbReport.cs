/*
 * Writes one line per database table to StatDB.txt, giving the table name and its row count.
 * Execute issues a fixed list of Count(*) queries and hands each to QueryRowText. QueryRowText
 * runs the query on the shared static DBCommon.g_Connection and flattens the first result row into
 * text. The connection is neither opened nor closed here, so it has to be usable before this
 * provider runs. The file lines follow the order of the calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using log4net;
using log4net.Config;
using GALRIRIX.GARTARO.Data;

namespace Setup
{
	/// <summary>
	/// Провайдер для получения статистической информации о базе
	/// </summary>
	public class StatDbReport : Collectors.ReportBase
	{
		/// <summary>
		/// Журнал событий
		/// </summary>
		private readonly ILog log = LogManager.GetLogger(typeof (StatDbReport));

        /// <summary>
        /// Создание специфичного провайдера
        /// </summary>
        /// <param name="path">Путь для записи файла</param>
        public StatDbReport(string path)
            : base(path) { }

		/// <summary>
		/// Метод, получающий строковое значение по SQL-запросу
		/// </summary>
		/// <param name="sql">SQL-запрос</param>
		/// <returns>Возвращает присоединенные по конкатенации значения рекордсета: Название таблицы и количество записей в ней</returns>
		public string QueryRowText(string sql)
		{
			// The command comes from the shared connection, so it runs in whatever state that
			// connection was left in by other code.
			var cmd = DBCommon.g_Connection.CreateCommand();
			cmd.CommandText = sql;
			// The reader is closed before the next query: a provider allows one open reader per connection.
			// A table the schema doesn't hold (Creditor, FilterStorage) gives an empty line, and the
			// counts after it go on.
			try {
			using (var rec = cmd.ExecuteReader()) {
			// An empty result, or a null reader, returns an empty string. The caller still writes
			// a line for it, so every query produces exactly one line in the file.
			if (rec == null || !rec.Read())
				return string.Empty;
			// Only the first row is read, and every column in it is taken. For these Count(*)
			// queries that row is the literal table name plus the count.
			var ss = new List<string>();
			for (var i = 0; i < rec.FieldCount; i++)
				ss.Add(rec[i].ToString());
			// Values are joined with single spaces, e.g. a row of 'Account' and 12 gives "Account
			// 12". The column aliases never reach the file, only the values.
			return string.Join(" ", ss.ToArray());
			}
			} catch (System.Data.Common.DbException) { return string.Empty; }
		}

		/// <summary>
		/// Запись информации о количестве записей в таблицах
		/// </summary>
		public override void Execute()
		{
			// A failure other than a missing table (QueryRowText skips those), such as a closed
			// connection, jumps to the catch and stops the remaining counts; lines written before
			// it stay in the file.
			try
			{
				// The file is overwritten (append is false) and written as UTF-8. It is closed by
				// the using block even when the catch below ends the run early.
				using (var outfile = new StreamWriter(Path.Combine(OutputDirectory, "StatDB.txt"), false, Encoding.UTF8))
				{
                    // Each statement selects its table name as a literal next to Count(*), so a
                    // line names its own table without depending on where it sits in the file.
                    outfile.WriteLine(QueryRowText("SELECT 'Account' AS Таблица, Count(*) AS Количество FROM Account"));
                    outfile.WriteLine(QueryRowText("SELECT 'AccountCategory' AS Таблица, Count(*) AS Количество FROM AccountCategory"));
                    outfile.WriteLine(QueryRowText("SELECT 'AccountTransaction' AS Таблица, Count(*) AS Количество FROM AccountTransaction"));
                    outfile.WriteLine(QueryRowText("SELECT 'ActionDocument' AS Таблица, Count(*) AS Количество FROM ActionDocument"));
                    outfile.WriteLine(QueryRowText("SELECT 'ActionList' AS Таблица, Count(*) AS Количество FROM ActionList"));
                    outfile.WriteLine(QueryRowText("SELECT 'ActionStatus' AS Таблица, Count(*) AS Количество FROM ActionStatus"));
                    outfile.WriteLine(QueryRowText("SELECT 'Assembly' AS Таблица, Count(*) AS Количество FROM Assembly"));
                    outfile.WriteLine(QueryRowText("SELECT 'AssemblyRepresentative' AS Таблица, Count(*) AS Количество FROM AssemblyRepresentative"));
                    outfile.WriteLine(QueryRowText("SELECT 'Budget' AS Таблица, Count(*) AS Количество FROM Budget"));
                    outfile.WriteLine(QueryRowText("SELECT 'BudgetItem' AS Таблица, Count(*) AS Количество FROM BudgetItem"));
                    outfile.WriteLine(QueryRowText("SELECT 'BudgetItemType' AS Таблица, Count(*) AS Количество FROM BudgetItemType"));
                    outfile.WriteLine(QueryRowText("SELECT 'BudgetSettings' AS Таблица, Count(*) AS Количество FROM BudgetSettings"));
                    outfile.WriteLine(QueryRowText("SELECT 'Building' AS Таблица, Count(*) AS Количество FROM Building"));
                    outfile.WriteLine(QueryRowText("SELECT 'Commitment' AS Таблица, Count(*) AS Количество FROM Commitment"));
                    outfile.WriteLine(QueryRowText("SELECT 'ContactType' AS Таблица, Count(*) AS Количество FROM ContactType"));
                    outfile.WriteLine(QueryRowText("SELECT 'Creditor' AS Таблица, Count(*) AS Количество FROM Creditor"));
                    outfile.WriteLine(QueryRowText("SELECT 'CreditorClaim' AS Таблица, Count(*) AS Количество FROM CreditorClaim"));
                    outfile.WriteLine(QueryRowText("SELECT 'CreditorClaimHistory' AS Таблица, Count(*) AS Количество FROM CreditorClaimHistory"));
                    outfile.WriteLine(QueryRowText("SELECT 'CreditorClaimPawn' AS Таблица, Count(*) AS Количество FROM CreditorClaimPawn"));
                    outfile.WriteLine(QueryRowText("SELECT 'CreditorRegistry' AS Таблица, Count(*) AS Количество FROM CreditorRegistry"));
                    outfile.WriteLine(QueryRowText("SELECT 'Deptor' AS Таблица, Count(*) AS Количество FROM Deptor"));
                    outfile.WriteLine(QueryRowText("SELECT 'DeptorAccount' AS Таблица, Count(*) AS Количество FROM DeptorAccount"));
                    outfile.WriteLine(QueryRowText("SELECT 'DeptorContacts' AS Таблица, Count(*) AS Количество FROM DeptorContacts"));
                    outfile.WriteLine(QueryRowText("SELECT 'DeptorsDebt' AS Таблица, Count(*) AS Количество FROM DeptorsDebt"));
                    outfile.WriteLine(QueryRowText("SELECT 'Document' AS Таблица, Count(*) AS Количество FROM Document"));
                    outfile.WriteLine(QueryRowText("SELECT 'DocumentArchive' AS Таблица, Count(*) AS Количество FROM DocumentArchive"));
                    outfile.WriteLine(QueryRowText("SELECT 'DocumentGroup' AS Таблица, Count(*) AS Количество FROM DocumentGroup"));
                    outfile.WriteLine(QueryRowText("SELECT 'DocumentGroupValues' AS Таблица, Count(*) AS Количество FROM DocumentGroupValues"));
                    outfile.WriteLine(QueryRowText("SELECT 'DocumentParams' AS Таблица, Count(*) AS Количество FROM DocumentParams"));
                    outfile.WriteLine(QueryRowText("SELECT 'DocumentParamValues' AS Таблица, Count(*) AS Количество FROM DocumentParamValues"));
                    outfile.WriteLine(QueryRowText("SELECT 'FilterStorage' AS Таблица, Count(*) AS Количество FROM FilterStorage"));
                    outfile.WriteLine(QueryRowText("SELECT 'Finanaliz' AS Таблица, Count(*) AS Количество FROM Finanaliz"));
                    outfile.WriteLine(QueryRowText("SELECT 'Finanaliz_data' AS Таблица, Count(*) AS Количество FROM Finanaliz_data"));
                    outfile.WriteLine(QueryRowText("SELECT 'Header' AS Таблица, Count(*) AS Количество FROM Header"));
                    outfile.WriteLine(QueryRowText("SELECT 'ItemGroup' AS Таблица, Count(*) AS Количество FROM ItemGroup"));
                    outfile.WriteLine(QueryRowText("SELECT 'ItemList' AS Таблица, Count(*) AS Количество FROM ItemList"));
                    outfile.WriteLine(QueryRowText("SELECT 'MailIn' AS Таблица, Count(*) AS Количество FROM MailIn"));
                    outfile.WriteLine(QueryRowText("SELECT 'MailOther' AS Таблица, Count(*) AS Количество FROM MailOther"));
                    outfile.WriteLine(QueryRowText("SELECT 'MailOut' AS Таблица, Count(*) AS Количество FROM MailOut"));
                    outfile.WriteLine(QueryRowText("SELECT 'Manager' AS Таблица, Count(*) AS Количество FROM Manager"));
                    outfile.WriteLine(QueryRowText("SELECT 'ManagerDeptor' AS Таблица, Count(*) AS Количество FROM ManagerDeptor"));
                    outfile.WriteLine(QueryRowText("SELECT 'ManagerProcedure' AS Таблица, Count(*) AS Количество FROM ManagerProcedure"));
                    outfile.WriteLine(QueryRowText("SELECT 'ManagerProcedureTeam' AS Таблица, Count(*) AS Количество FROM ManagerProcedureTeam"));
                    outfile.WriteLine(QueryRowText("SELECT 'Params' AS Таблица, Count(*) AS Количество FROM Params"));
                    outfile.WriteLine(QueryRowText("SELECT 'ProcedureList' AS Таблица, Count(*) AS Количество FROM ProcedureList"));
                    // These are plain Count(*) queries with no filter, so each count covers every
                    // row in the table at the moment it is run.
                    outfile.WriteLine(QueryRowText("SELECT 'SystemTable' AS Таблица, Count(*) AS Количество FROM SystemTable"));
                    outfile.WriteLine(QueryRowText("SELECT 'UserList' AS Таблица, Count(*) AS Количество FROM UserList"));
                    outfile.WriteLine(QueryRowText("SELECT 'UserProcedure' AS Таблица, Count(*) AS Количество FROM UserProcedure"));
                    outfile.WriteLine(QueryRowText("SELECT 'Worker' AS Таблица, Count(*) AS Количество FROM Worker"));
                    outfile.WriteLine(QueryRowText("SELECT 'Worker' AS Таблица, Count(*) AS Количество FROM Worker"));

				}
			}
			catch (Exception ex)
			{
				// Errors are logged and not rethrown, so the exporter goes on to the next provider
				// and later packs whatever part of StatDB.txt was written.
				log.Error(ex);
			}
		}
	}
}
