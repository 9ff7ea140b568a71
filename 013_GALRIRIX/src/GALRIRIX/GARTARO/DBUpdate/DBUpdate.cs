/*
 * Applies pending database upgrades. RunUpdateDB gets the versions still to apply from
 * DBUpdateController. For each one it runs that version's embedded SQL script statement by
 * statement, then calls a fixed chain of data migrators, each given the version number so it can
 * decide whether to act. On an npgsql connection all of this shares one ReadCommitted transaction:
 * cancellation or an exception rolls it back, and it commits after an optional permissions
 * refresh. The public helpers further down do one-off conversions, such as rewriting assembly
 * times, photo folders, debtor lists and agenda XML, some from temporary tables they then drop.
 * They also include a renamer for the file storage tree.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.DBUpdate.AccountCategoryUpdate;
using GALRIRIX.GARTARO.DBUpdate.ActionDocumentsUpdate;
using GALRIRIX.GARTARO.DBUpdate.AppointmentUpdate;
using GALRIRIX.GARTARO.DBUpdate.CourtDocumentsUpdate;
using GALRIRIX.GARTARO.DBUpdate.AccountUpdate;
using GALRIRIX.GARTARO.DBUpdate.ContactUpdate;
using GALRIRIX.GARTARO.DBUpdate.ManagerProcedureUpdate;
using GALRIRIX.GARTARO.DBUpdate.ManagerDeptorUpdate;
using GALRIRIX.GARTARO.DBUpdate.CreditorClaimUpdate;
using GALRIRIX.GARTARO.DBUpdate.DBSchemaUpdate;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebt;
using GALRIRIX.GARTARO.DBUpdate.UserDataExchangeOptionsUpdate;
using log4net;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebtUpdate;
using GALRIRIX.GARTARO.DBUpdate.DebtorUpdate;
using GALRIRIX.GARTARO.DBUpdate.DebtorFamily;
using GALRIRIX.GARTARO.DBUpdate.ItemList;
using GALRIRIX.GARTARO.DBUpdate.JsonUpdate;
using GALRIRIX.GARTARO.DBUpdate.MailUpdate;
using GALRIRIX.GARTARO.DBUpdate.MettingUpdate;
using GALRIRIX.GARTARO.DBUpdate.DeptorAccountUpdate;
using GALRIRIX.GARTARO.DBUpdate.PGPermissionsUpdate;
using GALRIRIX.GARTARO.DBUpdate.Controllers;
using GALRIRIX.GARTARO.DBUpdate.ItemGroupUpdate;
using GALRIRIX.GARTARO.DBUpdate.AccountTransaction;


namespace GALRIRIX.GARTARO.DBUpdate
{
	public sealed class DBUpdate
	{
		private static readonly ILog log = LogManager.GetLogger(typeof(DBUpdate));


		/// <summary>
		/// bgw is optional; without it, progress goes to the console instead. curProgress is the
		/// starting step count and goes up once per version. It is passed by value to the two
		/// migrators that take it, so their own increments never come back here.
		/// </summary>
		public static void RunUpdateDB(System.Data.IDbConnection conn, BackgroundWorker bgw = null, int curProgress = 0)
        {
			IDbTransaction transaction = null;

			// Only npgsql connections get a transaction. Other connection types run every
			// statement with a null transaction, so versions finished before a failure or
			// cancellation stay applied.
			if (GALRIRIX.GARTARO.Data.DB.GetConnectionType(conn) == GALRIRIX.GARTARO.Data.DB.DBConnectionType.npgsql)
			{

				transaction = conn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
            }
			
            try
            {
                // Each entry carries DBVersion, NameScript and DateRelease. The versions are
                // processed in the order the controller returns them.
                var versions = DBUpdateController.GetVersionsToUpdate(conn);
                foreach (var e in versions)
                {
                    if (bgw != null)
                    {
                        curProgress++;
                        bgw.ReportProgress(curProgress, string.Format("Обновление базы данных до версии {0}", e.DBVersion));
                        // Cancellation is checked before each version's script runs. On npgsql,
                        // returning here after the rollback undoes every earlier version of this
                        // run too, and nothing is committed.
                        if (bgw.CancellationPending)
                        {
                            transaction?.Rollback();
                            return;
                        }
                    }
                    else
                    {
                        Console.WriteLine("Обновление базы данных до версии {0}", e.DBVersion.ToString());
                    }

                    // The version's script runs before the migrators in the same pass, so they
                    // work on the schema that script left behind.
                    RunScript(conn, e.NameScript, transaction);
                    // Every migrator is called on every pass, and each receives the version just
                    // scripted. Each one chooses from that version whether to do anything, so a
                    // new step means appending a call that checks its own version. The call order
                    // below is also the order in which the steps run.
                    DeptorAccountUpdate.DeptorAccountUpdate.UpdateDeptorAccount3130(e.DBVersion.Version, conn, transaction);
                    DeptorAccountUpdate31301To31302.UpdateDeptorAccount3132(e.DBVersion.Version, conn, transaction);
                    UserDataExchangeOptionsUpdate.UserDataExchangeOptionsUpdate.UpdateDataExchangeSettings3130(e.DBVersion.Version, conn, transaction);
                    UpdateDocument31201To3130.UpdateDocument3130(e.DBVersion.Version, conn, transaction);
                    Update31301To31302.UpdateDocumentGroupValues31302(e.DBVersion.Version, conn, transaction);
                    JsonUpdate31303To3140.UpdatePersonalItem3140(e.DBVersion.Version, conn, transaction);
					Update31303To3140.UpdateDocumentGroupValues3140(e.DBVersion.Version, conn, transaction);
					UpdateAppointments31303to3140.UpdateAppointments3140(e.DBVersion.Version, conn, transaction);
                    Update31201To3130.UpdateAccount(e.DBVersion.Version, conn, transaction);
                    CourtUpdate31303To3140.UpdateCourtAddress(e.DBVersion.Version, conn, transaction);
                    DebtorDebtUpdateAnalyse3140to3150.UpdateDebtorDebtAnalyse(e.DBVersion.Version, conn, transaction);
                    DebtorDebtUpdateAnalyse3150to31501.UpdateDebtorDebt(e.DBVersion.Version, conn, transaction);
                    Update31701To3180.UpdateAccountTransaction3180(e.DBVersion.Version, conn, transaction);
                    DebtorInfoUpdate.UpdateDebtorInfo(e.DBVersion.Version, conn, transaction);
                    Update31801To31900.UpdateDataExchangeOptions3190(e.DBVersion.Version, conn, transaction);
                    JsonUpdate31803To3190.UpdatePersonalItem3190(e.DBVersion.Version, conn, transaction);
                    AccountTransactionUpdate3190to3200.UpdateAccountTransaction3200(e.DBVersion.Version, conn, transaction);
                    ItemListUpdate3190to3200.UpdateItemList3200(e.DBVersion.Version, conn, transaction);
                    DebtorDebtUpdate3190to3200.UpdateDeptorDebt3200(e.DBVersion.Version, conn, transaction);
                    MailRegistryUpdate31901__3200.UpdateMailRegistry3200(e.DBVersion.Version, conn, transaction);
                    UpdateItemGroup3200To3210.UpdateitemGroup3200(e.DBVersion.Version, conn, transaction);
                    PersonalItemToItemList3200To3210.UpdatePersonalItem3200(e.DBVersion.Version, conn, transaction);
                    AccountUpdate32001to32100.UpdateAccount32100(e.DBVersion.Version, conn, transaction);
                    AccountTransactionUpdate3200to3210.UpdateAccountTransaction3210(e.DBVersion.Version, conn, transaction);
                    // bgw and curProgress are handed on so this migrator can report its own
                    // progress. Any change it makes to the count stays local to it.
                    DebtorAccountUpdate3210to32100.UpdateDebtorAccount32100(e.DBVersion.Version, conn, transaction, bgw, curProgress);
                    MailUpdate32103to3220.UpdateMail3220(e.DBVersion.Version, conn, transaction);
                    PersonalItemRemoveUndefined32103To32200.UpdatePersonalItemWithUndefined32200(e.DBVersion.Version, conn, transaction);
					PersonalPropertyUpdateMortgagee32103To32200.UpdatePersonalPropertyUpdateMortgagee32103To32200(e.DBVersion.Version, conn, transaction);
					WorkerUpdate32104To3220.UpdateWorker3220(e.DBVersion.Version, conn, transaction);
					MettingUpdate32104to3220.UpdateMetting3220(e.DBVersion.Version, conn, transaction);
					DebtorDebtUpdate32104to3220.UpdateDeptorDebt3220(e.DBVersion.Version, conn, transaction);
					// Besides the version, this migrator gets the release date of the current
					// entry and the global g_IsProPlus flag.
					UpdateAppointmentsAssigneeAndHistories32300.Update32300(e.DBVersion.Version, conn, transaction, e.DateRelease, Common.Common.g_IsProPlus);
					ItemListTo32300.UpdateItemList32300(e.DBVersion.Version, conn, transaction, bgw, curProgress);
					DeptorsDebtTo32300.UpdateDebtorsDebt32300(e.DBVersion.Version, conn, transaction);
                    DataExchangeTo32300.UpdateDataExchangeSettings32300(e.DBVersion.Version, conn, transaction);
					CourtDocumentsUpdateTo3230.UpdateCourtDocuments3230(e.DBVersion.Version, conn, transaction);
					PersonalPropertyUpdateMortgageeTo32301.UpdateItemListPersonalItemTo32301(e.DBVersion.Version, conn, transaction);
					UpdateAppointments32300to32301.UpdateAppointmentsFrom32300To32301(e.DBVersion.Version, conn, transaction, Common.Common.g_IsProPlus);
					CreditorClaimUpdate32301to3240.UpdateCreditorClaimTo3240(e.DBVersion.Version, conn, transaction);
					DeptorsDebt3240To3250.UpdateDeptorDebt3250(e.DBVersion.Version, conn, transaction);
					ManagerDeptorUpdate3240__3250.UpdateManagerDeptor2350(e.DBVersion.Version, conn, transaction, Common.Common.g_IsProPlus);
                    DataExchangeTo32500.UpdateDataExchangeSettings32500(e.DBVersion.Version, conn, transaction);
                    ManagerProcedureTo32600.UpdateManagerProcedure32600(e.DBVersion.Version, conn, transaction);
                    DebtorDebtTo3260.UpdateDebtorDebt3260(e.DBVersion.Version, conn, transaction);
                    ItemListTo3260.UpdateItemList3260(e.DBVersion.Version, conn, transaction);
                    MailTo3260.UpdateMail3260(e.DBVersion.Version, conn, transaction);
                    ContactRegionsUpdateTo32600.UpdateContactRegions3260(e.DBVersion.Version, conn, transaction);
                    DebtorsDebtExactWarningTo32601.CheckDebtorDebtExactSums32601(e.DBVersion.Version, conn, transaction);
                    DebtorSpouseJsonTo32700.UpdateDebtorSpouseAdresses3270(e.DBVersion.Version, conn, transaction);
					// Unlike its neighbours, this step takes no connection or transaction. It only
					// writes Settings.Instance, so a later rollback does not undo it.
					UpdateSettingsAdvancedVU(e.DBVersion.Version);
                    PersonalPropertyUpdateSale2702To3280.UpdateItemListPersonalItemTo3280(e.DBVersion.Version, conn, transaction);
					CourtDocumentsUpdateTo32900.UpdateCourtDocumentsTo3290(e.DBVersion.Version, conn, transaction);
                    ManagerProcedureTo32900.UpdateManagerProcedureTo3290(e.DBVersion.Version, conn, transaction);
                    ItemList32901To3300.UpdateItemListTo3300(e.DBVersion.Version, conn, transaction);
					DropIndexAndTableTo3300.UpdateDropIndexAndTableTo3300(e.DBVersion.Version, conn, transaction);
					PersonalPropertyUpdateReason33001To4100.UpdateItemListPersonalItemTo4100(e.DBVersion.Version, conn, transaction);
					DebtorDependentsJsonTo4200.UpdateDetorDependentsTo4200(e.DBVersion.Version, conn, transaction);
					ManagerProcedureTo43000.UpdateManagerProcedureTo43000(e.DBVersion.Version, conn, transaction);
					DebtorNameNewLineTo4400.UpdateDebtorNameNewLineTo4400(e.DBVersion.Version, conn, transaction);
					CourtDocumentsUpdateTo4400.UpdateCourtDocumentsTo4400(e.DBVersion.Version, conn, transaction);
					AssemblyTo5100.UpdateAssemblyTo5100(e.DBVersion.Version, conn, transaction);
					MailOutTo52002.UpdatePersonListJson(e.DBVersion.Version, conn, transaction);
					MoveDebtorJsonToDebtorFamilyTo6300.RunUpdate(e.DBVersion.Version, conn, transaction);
                    MoveDependentsHeirsToDebtorFamilyTo6400.RunUpdate(e.DBVersion.Version, conn, transaction);
                }

				// The permissions refresh runs once, after all versions, and only when the
				// configured PG user is a superuser.
				if (GALRIRIX.GARTARO.Data.DB.GetConnectionType(conn) == GALRIRIX.GARTARO.Data.DB.DBConnectionType.npgsql)
				{
					string user = Settings.Instance.PGDBUser;
					if (PGPermissionsBO.IsSuperuser(conn, user, transaction))
                    {
						bgw?.ReportProgress(curProgress, "Обновление прав на работу с объектами базы данных");
						ObjectsPermissionsUpdate(conn, transaction);
					}
				}
				
				// The null-conditional call makes the commit a no-op for connection types that
				// have no transaction.
				transaction?.Commit();
			}
			catch
			{
				// Rolls back whatever this run did on npgsql, then rethrows the original exception
				// with its stack intact.
				transaction?.Rollback();
				throw;
			}
		}

		/// <summary>
		/// The first four characters of scriptName must parse as a number with invariant culture.
		/// For example, a name starting "3.28" gives 3.28, which is above 2.69 and so turns on the
		/// ActionDocument and account-category hooks below.
		/// </summary>
		private static void RunScript(IDbConnection conn, string scriptName, IDbTransaction transaction = null)
		{
			double scriptVersion = double.Parse(scriptName.Substring(0, 4), CultureInfo.InvariantCulture);
			// This reads the global connection type, not the type of conn. On npgsql, "-pg" goes
			// in front of ".sql", so "x.sql" becomes "x-pg.sql". A name without ".sql" makes
			// IndexOf return -1, and Insert then throws.
			if (GALRIRIX.GARTARO.Data.DB.GConnectionType == GALRIRIX.GARTARO.Data.DB.DBConnectionType.npgsql)
			{
				scriptName = scriptName.Insert(scriptName.IndexOf(".sql"), "-pg");
			}

			string line = null;
			int lineNumber = 1;
			bool inCommand = false;
			string sqlCommand = string.Empty;
			// The embedded script is decoded as code page 1251.
			StreamReader reader = new StreamReader(GetScriptStream(scriptName), System.Text.Encoding.GetEncoding(1251));
			var accountCategoryIdUpdater = new AccountCategoryIdUpdate();

			try
			{
				// Each line is trimmed, and lines starting with "--" are skipped even inside a
				// statement. Blank lines are skipped only between statements. Kept lines are
				// joined with single spaces until one ends with ";". For example, "UPDATE T"
				// followed by "SET a = 1;" runs as "UPDATE T SET a = 1;", semicolon included.
				while (!reader.EndOfStream)
				{
					line = reader.ReadLine().Trim();
					if ((inCommand || line != string.Empty) && !line.StartsWith("--"))
					{
						if (!inCommand)
						{
							inCommand = true;
						}

						if (sqlCommand.Length > 0) sqlCommand += " ";
						sqlCommand += line;
						if (line.EndsWith(";"))
						{
							// For scripts above 2.69, the hooks look at the statement before it
							// runs. UpdateDocumentsActions gets the whole joined statement, while
							// the account-category check sees only its final line.
							if(scriptVersion > 2.69){ 
								UpdateDocumentsActions(sqlCommand, conn, transaction);

								if (accountCategoryIdUpdater.IsInsertAccountCategoryCommand(line))
                                {
									accountCategoryIdUpdater.UpdateCategoryIdIfExist(line, conn, transaction);
								}
							}
							ExecuteSQLLine(conn, sqlCommand, transaction);
							sqlCommand = string.Empty;
							inCommand = false;

						}
					}
					lineNumber++;
				}
				// Text left over at end of file that never ended with ";" still runs as one last
				// statement.
				if (inCommand)
				{
					ExecuteSQLLine(conn, sqlCommand, transaction);
				}
			}
			catch (Exception ex)
			{
				// The wrapper names the script (with "-pg" if it was added) and lineNumber.
				// lineNumber starts at 1 and goes up after each line is handled, so a failure
				// while running a statement that ends on line n reports n. A failure in the
				// leftover statement reports the total line count plus one.
				throw new Exception($"Ошибка в обновлении {scriptName} в строке {lineNumber}", ex);
			}
		}

		/// <summary>
		/// Runs before each script statement. It removes ActionDocument rows that would clash with
		/// the statement. GUID literals are single-quoted on npgsql and brace-wrapped otherwise,
		/// and the three regexes are rebuilt from that form on every call.
		/// </summary>
		private static void UpdateDocumentsActions(string v, IDbConnection conn, IDbTransaction transaction = null)
        {
			try
			{
				string reg;
				if (DB.GetConnectionType(conn) == DB.DBConnectionType.npgsql)
					reg = @"\'[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\'";
				else
					reg = @"\{[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\}";

				Regex guidRegex = new Regex(reg);
				Regex updateRegex = new Regex(UpdateActionDocumentPattern(reg));
				Regex insertRegex = new Regex(InsertActionDocumentPattern(reg));

				// The update pattern takes the first GUID in the statement as the document id. It
				// then deletes every ActionDocument row for that document that has the custom flag
				// set.
				if (updateRegex.IsMatch(v))
				{
					MatchCollection r = guidRegex.Matches(v);
					Guid docid = new Guid(TrimGuidString(r[0].ToString()));

					ActionDocumentDS adDS = ActionDocumentBO.GetByDocumentId(docid, transaction);
					if (adDS.ActionDocument.Count > 0)
					{
						foreach (ActionDocumentDS.ActionDocumentRow row in adDS.ActionDocument)
						{
							if (row.custom)
							{
								ActionDocumentOperations.Delete(conn, transaction, row.document_id, row.procedure_id, row.action_id);
							}
						}
					}
				}
				else if (insertRegex.IsMatch(v))
				{
					MatchCollection r = guidRegex.Matches(v);
					Guid procid = new Guid(TrimGuidString(r[0].ToString()));
					Guid actionid = new Guid(TrimGuidString(r[1].ToString()));
					Guid docid = new Guid(TrimGuidString(r[2].ToString()));

					ActionDocumentDS adDS = ActionDocumentOperations.GetByDocumentAndActionAndProcedure(conn, transaction, procid, actionid, docid);
					if (adDS.ActionDocument.Count > 0)
					{
						ActionDocumentOperations.Delete(conn, transaction, docid, procid, actionid);
					}

				}
			}
			catch (Exception ex)
			{
				// Wrapping happens here and again in RunScript, which adds the script name and
				// line.
				throw new Exception("Ошибка при обновлении мероприятий", ex);
			}
		}

		/// <summary>
		/// {0} is the GUID literal pattern, used twice. Each \s stands for exactly one whitespace
		/// character, and the spaces around "=" are optional. Because RunScript joins lines with
		/// single spaces, "UPDATE ActionDocument SET document_id = {G} WHERE document_id = {G};"
		/// matches even when the script split it across lines.
		/// </summary>
		private static string UpdateActionDocumentPattern(string guidRegex)
		{
			return string.Format(@"UPDATE\sActionDocument\sSET\sdocument_id\s?=\s?{0}\sWHERE\sdocument_id\s?=\s?{0}\;", guidRegex);
		}

		/// <summary>
		/// All three VALUES slots must be GUID literals in the form chosen for the connection type.
		/// Matching is case-sensitive and not anchored, so the text may appear anywhere in the
		/// statement.
		/// </summary>
		private static string InsertActionDocumentPattern(string guidRegex)
		{
			return string.Format(@"INSERT\sINTO\sActionDocument\s?\(procedure_id\,\s?action_id\,\s?document_id\)\sVALUES\s\({0}\,\s?{0}\,\s?{0}\)\;", guidRegex);
		}

		/// <summary>
		/// Strips braces and single quotes from both ends, so both "{G}" and "'G'" become text that
		/// Guid can parse.
		/// </summary>
		private static string TrimGuidString(string v)
        {
            return v.Trim('{', '}', '\'');
        }

        /// <summary>
        /// Runs one joined statement as a non-query. The transaction is attached only when one is
        /// given.
        /// </summary>
        private static void ExecuteSQLLine(IDbConnection conn, string command, IDbTransaction transaction = null)
		{
			IDbCommand dbCommand = conn.CreateCommand();
			dbCommand.CommandText = command;
			if (transaction != null)
				dbCommand.Transaction = transaction;

			dbCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Any embedded resource whose name ends with scriptName counts. The first one in the
		/// assembly's listing wins, and the search stops there.
		/// </summary>
		private static Stream GetScriptStream(string scriptName)
		{
			string resourceName = null;
			Stream stream = null;
			foreach (string res in typeof(DBUpdate).Assembly.GetManifestResourceNames())
			{
				if (res.EndsWith(scriptName))
				{
					resourceName = res;
					break;
				}
			}

			if (!string.IsNullOrEmpty(resourceName))
			{
				stream = typeof(DBUpdate).Assembly.GetManifestResourceStream(resourceName);
			}

			// No matching resource, or a null stream for it, stops the update with an exception
			// that names the script.
			if (stream == null || resourceName == null)
			{
				throw new Exception($"Ошибка в программе. Не найден скрипт обновления {scriptName}, обратитесь к разработчикам.");
			}

			return stream;
		}

		/// <summary>
		/// Reached only from RunUpdateDB, and only on npgsql when the configured user is a
		/// superuser. The work is done in the same transaction.
		/// </summary>
		private static void ObjectsPermissionsUpdate(IDbConnection conn, IDbTransaction transaction)
        {
			var updater = new PermissionsUpdate();
			updater.Update(conn, transaction);
		}
            

		/// <summary>
		/// Acts only when the version is exactly Major 3, Minor 280 and Build below zero, which is
		/// how System.Version reports an undefined build. So new Version(3, 280) qualifies, but
		/// 3.280.1 does not. In that case the AdvancedVU setting is copied onto every
		/// report-section flag listed below, all true or all false.
		/// </summary>
		private static void UpdateSettingsAdvancedVU(Version lastVersionFromBase)
		{
			if (lastVersionFromBase.Major == 3 && lastVersionFromBase.Minor == 280 && lastVersionFromBase.Build < 0)
			{
				if (Settings.Instance.AdvancedVU)
				{
					Settings.Instance.ManReportNShowExpenseSection = true;
					Settings.Instance.ManReportNShowCurrentClaimsSection = true;
					Settings.Instance.ManReportNShowActionReportSection = true;
					Settings.Instance.ManReportNShowCompleteMeetingsSection = true;
					Settings.Instance.ManReportNShowOtherDataSection = true;
					Settings.Instance.ManReportNShowSubsidiarySection = true;

					Settings.Instance.ManReportKPShowCurrentClaimsSection = true;
					Settings.Instance.ManReportKPShowActionReportSection = true;
					Settings.Instance.ManReportKPShowCompleteMeetingsSection = true;
					Settings.Instance.ManReportKPShowOtherDataSection = true;

					Settings.Instance.ManReportRDShowExpenseSection = true;
					Settings.Instance.ManReportRDShowActionReportSection = true;
					Settings.Instance.ManReportRDShowCompleteMeetingsSection = true;
					Settings.Instance.ManReportRDShowOtherDataSection = true;

					Settings.Instance.ManReportRIShowActionReportSection = true;
					Settings.Instance.ManReportRIShowCompleteMeetingsSection = true;
					Settings.Instance.ManReportRIShowOtherDataSection = true;
					Settings.Instance.ManReportRIShowLivingWageSection = true;

					Settings.Instance.ManReportODShowCurrentClaimsSection = true;
					Settings.Instance.ManReportODShowActionReportSection = true;
					Settings.Instance.ManReportODShowCompleteMeetingsSection = true;
					Settings.Instance.ManReportODShowOtherDataSection = true;
				}
				else
				{
					Settings.Instance.ManReportNShowExpenseSection = false;
					Settings.Instance.ManReportNShowCurrentClaimsSection = false;
					Settings.Instance.ManReportNShowActionReportSection = false;
					Settings.Instance.ManReportNShowCompleteMeetingsSection = false;
					Settings.Instance.ManReportNShowOtherDataSection = false;
					Settings.Instance.ManReportNShowSubsidiarySection = false;

					Settings.Instance.ManReportKPShowCurrentClaimsSection = false;
					Settings.Instance.ManReportKPShowActionReportSection = false;
					Settings.Instance.ManReportKPShowCompleteMeetingsSection = false;
					Settings.Instance.ManReportKPShowOtherDataSection = false;

					Settings.Instance.ManReportRDShowExpenseSection = false;
					Settings.Instance.ManReportRDShowActionReportSection = false;
					Settings.Instance.ManReportRDShowCompleteMeetingsSection = false;
					Settings.Instance.ManReportRDShowOtherDataSection = false;

					Settings.Instance.ManReportRIShowActionReportSection = false;
					Settings.Instance.ManReportRIShowCompleteMeetingsSection = false;
					Settings.Instance.ManReportRIShowOtherDataSection = false;
					Settings.Instance.ManReportRIShowLivingWageSection = false;

					Settings.Instance.ManReportODShowCurrentClaimsSection = false;
					Settings.Instance.ManReportODShowActionReportSection = false;
					Settings.Instance.ManReportODShowCompleteMeetingsSection = false;
					Settings.Instance.ManReportODShowOtherDataSection = false;
				}
			}
		}

		/// <summary>
		/// Loads every account transaction and cuts transaction_date down to its day. date_created
		/// becomes that day plus the current clock time, and the clock goes up one second per row.
		/// The first row gets now's hh:mm:ss and the next gets one second more, so creation times
		/// follow load order. All rows are saved in one call.
		/// </summary>
		public static void AccountTransactionUpdate()
		{
			try
			{
				var ds = AccountTransactionBO.GetAllTransactionForSearch();
				DateTime now = DateTime.Now;
				foreach (AccountDS.AccountTransactionRow row in ds.AccountTransaction)
				{
					row.transaction_date = new DateTime(row.transaction_date.Year, row.transaction_date.Month, row.transaction_date.Day);
					row.date_created = new DateTime(row.transaction_date.Year, row.transaction_date.Month, row.transaction_date.Day, now.Hour, now.Minute, now.Second);
					now = now.AddSeconds(1);
				}
				AccountTransactionBO.Update(ds);
			}
			catch (Exception e)
			{
				throw new DBUpdateException("Ошибка при обновлении даты в доходах/расходах", e);
			}
		}

		/// <summary>
		/// Converts every AssemblyDates row first. Only after that does it drop the five text time
		/// columns the conversion read, since the reader needs them. No transaction is used.
		/// </summary>
		public static void AssemblyUpdate(IDbConnection conn)
		{
			try
			{
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "SELECT * FROM AssemblyDates";
					using (IDataReader dataReader = command.ExecuteReader())
					{
						// Each UPDATE is issued on the same connection while this reader is still
						// open over AssemblyDates.
						UpdateAssemblyDates(dataReader, conn);
					}
				}
				DeleteColumn("AssemblyDates", "assembly_time", conn);
				DeleteColumn("AssemblyDates", "assembly_doc_time_begin", conn);
				DeleteColumn("AssemblyDates", "assembly_doc_time_end", conn);
				DeleteColumn("AssemblyDates", "assembly_reg_time_begin", conn);
				DeleteColumn("AssemblyDates", "assembly_reg_time_end", conn);
			}
			catch (Exception e)
			{
				throw new DBUpdateException("Ошибка при обновлении дат в собраниях", e);
			}
		}

		/// <summary>
		/// Renames each item's photo folder from its numeric id to its GUID, using TempItemList for
		/// the mapping. It then drops TempItemList, even if some renames were skipped.
		/// </summary>
		public static void ItemListPhotoUpdate(IDbConnection conn)
		{
			try
			{
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "SELECT * FROM TempItemList";
					using (IDataReader dataReader = command.ExecuteReader())
					{
						UpdateItemList(dataReader, conn);
					}
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "DROP TABLE TempItemList";
					command.ExecuteScalar();
				}
			}
			catch (Exception e)
			{
				throw new DBUpdateException("Ошибка при обновлении фотографий конкурсной массы", e);
			}
		}

		/// <summary>
		/// Builds a map from old numeric deptor_id to GUID out of TempDeptor, and uses it to
		/// rewrite the packed debtor list of every Manager row. The four Manager columns are
		/// dropped only when at least one manager exists. TempDeptor and the two analytics columns
		/// are dropped in every case.
		/// </summary>
		public static void DeptorInfoUpdate(IDbConnection conn)
		{
			try
			{
				Hashtable hashtable = new Hashtable();
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "SELECT * FROM TempDeptor";
					using (IDataReader dataReader = command.ExecuteReader())
					{
						while (dataReader.Read())
						{
							// The key is boxed as long, and Update looks it up with the long
							// DeptorId. Hashtable uses Equals, and a boxed int never equals a
							// boxed long, so the key type must stay long. A duplicate deptor_id
							// makes Add throw.
							long key = Convert.ToInt32(dataReader["deptor_id"]);
							Guid value = StringToGuid(dataReader["deptor_guid"].ToString());
							hashtable.Add(key, value);
						}
					}
				}
				ManagerDS ds = ManagerBO.GetAll();
				foreach (ManagerDS.ManagerRow row in ds.Manager)
				{
					Update(row, hashtable);
				}
				if (ds.Manager.Count > 0)
				{
					ManagerBO.Update(ds);
					using (IDbCommand command = conn.CreateCommand())
					{
						command.CommandText = "ALTER TABLE Manager DROP COLUMN sro_address_json";
						command.ExecuteScalar();
					}
					using (IDbCommand command = conn.CreateCommand())
					{
						command.CommandText = "ALTER TABLE Manager DROP COLUMN corresp_address_json";
						command.ExecuteScalar();
					}
					using (IDbCommand command = conn.CreateCommand())
					{
						command.CommandText = "ALTER TABLE Manager DROP COLUMN arbitr_login";
						command.ExecuteScalar();
					}
					using (IDbCommand command = conn.CreateCommand())
					{
						command.CommandText = "ALTER TABLE Manager DROP COLUMN arbitr_pass";
						command.ExecuteScalar();
					}
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "DROP TABLE TempDeptor";
					command.ExecuteScalar();
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "ALTER TABLE Manager DROP COLUMN analitics_login";
					command.ExecuteScalar();
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "ALTER TABLE Manager DROP COLUMN analitics_pswd";
					command.ExecuteScalar();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Ошибка при обновлении информации о предприятиях по АУ", e);
			}
		}

		/// <summary>
		/// Maps old numeric document ids to GUIDs from TempDocument, rewrites the agenda XML of
		/// each assembly that refers to them, and then drops TempDocument. Rows for which
		/// UpdateAgendaText returns false are left untouched.
		/// </summary>
		public static void AgendaTextUpdate(IDbConnection conn)
		{
			try
			{
				Hashtable doc = new Hashtable();
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "SELECT * FROM TempDocument";
					using (IDataReader dataReader = command.ExecuteReader())
					{
						while (dataReader.Read())
						{
							long key = Convert.ToInt32(dataReader["document_id"]);
							Guid value = StringToGuid(dataReader["document_guid"].ToString());
							doc.Add(key, value);
						}
					}
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "SELECT * FROM AssemblyDates";
					using (IDataReader dataReader = command.ExecuteReader())
					{
						while (dataReader.Read())
						{
							string chText;
							if (UpdateAgendaText(dataReader, doc, out chText))
							{
								// The rewritten text and the id are sent as parameters, so XML
								// quotes in the agenda need no escaping.
								string updateCommandText = "UPDATE AssemblyDates SET agenda_text = @agenda_text WHERE assembly_id = @assembly_id";
								using (IDbCommand upcommand = conn.CreateCommand())
								{
									upcommand.CommandText = updateCommandText;
									AddParameter(upcommand, "@agenda_text", chText);
									AddParameter(upcommand, "@assembly_id", dataReader["assembly_id"]);
									upcommand.ExecuteScalar();
								}
							}
						}
					}
				}
				using (IDbCommand command = conn.CreateCommand())
				{
					command.CommandText = "DROP TABLE TempDocument";
					command.ExecuteScalar();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Ошибка при обновлении повестки дня собраний кредиторов", e);
			}
		}

		/// <summary>
		/// For each row, a parsed time is added to the day part of assembly_date. assembly_date
		/// itself is rewritten only when assembly_time parses. The four begin/end columns are
		/// always written and fall back to midnight of that day. For example, a day with "14:30"
		/// stores that day at 14:30.
		/// </summary>
		private static void UpdateAssemblyDates(IDataReader dataReader, IDbConnection conn)
		{
			while (dataReader.Read())
			{
				long assemblyId = Convert.ToInt32(dataReader["assembly_id"]);
				DateTime aDate = Convert.ToDateTime(dataReader["assembly_date"]);
				if (GetTimeFromString(Convert.ToString(dataReader["assembly_time"]), out TimeSpan aTime))
					UpdateAssemblyDates(assemblyId, "assembly_date", aDate.Date.Add(aTime), conn);
				if (GetTimeFromString(Convert.ToString(dataReader["assembly_doc_time_begin"]), out aTime))
					UpdateAssemblyDates(assemblyId, "assembly_doc_begin", aDate.Date.Add(aTime), conn);
				else
					UpdateAssemblyDates(assemblyId, "assembly_doc_begin", aDate.Date, conn);
				if (GetTimeFromString(Convert.ToString(dataReader["assembly_doc_time_end"]), out aTime))
					UpdateAssemblyDates(assemblyId, "assembly_doc_end", aDate.Date.Add(aTime), conn);
				else
					UpdateAssemblyDates(assemblyId, "assembly_doc_end", aDate.Date, conn);
				if (GetTimeFromString(Convert.ToString(dataReader["assembly_reg_time_begin"]), out aTime))
					UpdateAssemblyDates(assemblyId, "assembly_reg_begin", aDate.Date.Add(aTime), conn);
				else
					UpdateAssemblyDates(assemblyId, "assembly_reg_begin", aDate.Date, conn);
				if (GetTimeFromString(Convert.ToString(dataReader["assembly_reg_time_end"]), out aTime))
					UpdateAssemblyDates(assemblyId, "assembly_reg_end", aDate.Date.Add(aTime), conn);
				else
					UpdateAssemblyDates(assemblyId, "assembly_reg_end", aDate.Date, conn);
			}
		}

		/// <summary>
		/// Keeps a cache from manproc_id to the photo folder under the procedure folder, so each
		/// procedure is looked up once. A folder named after the old numeric item id is moved to
		/// the GUID name only when it exists and the target does not.
		/// </summary>
		private static void UpdateItemList(IDataReader dataReader, IDbConnection conn)
		{
			Hashtable photoDir = new Hashtable();
			while (dataReader.Read())
			{
				long itemId = Convert.ToInt32(dataReader["item_id"]);
				Guid guid = StringToGuid(dataReader["item_guid"].ToString());
				Guid manProcId = StringToGuid(dataReader["manproc_id"].ToString());
				string dirPath = string.Empty;
				if (photoDir.Contains(manProcId))
					dirPath = photoDir[manProcId].ToString();
				if (!photoDir.Contains(manProcId))
				{
					// Takes row 0 of the lookup, so a manproc_id with no ManagerProcedure row
					// throws and ends the whole conversion.
					ManagerProcedureDS.ManagerProcedureRow man = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
					string procedureFolderPath = FileStorageBO.GetProcedureFolderPath(man.manager_id, man.deptor_id, man.procedure_id);
					dirPath = Path.Combine(procedureFolderPath, "Фотографии");
					photoDir.Add(manProcId, dirPath);
				}
				if (Directory.Exists(dirPath))
				{
					string oldPath = Path.Combine(dirPath, itemId.ToString());
					string newPath = Path.Combine(dirPath, guid.ToString());
					if (Directory.Exists(oldPath) && !Directory.Exists(newPath))
					{
						try
						{
							// A failed move is ignored for that item, and the loop goes on with
							// the next row.
							Directory.Move(oldPath, newPath);
						}
						catch (Exception)
						{
						}
					}
				}
			}
		}

		/// <summary>
		/// Rows with a null or empty deptor_info are left as they are. Each old entry keeps its
		/// names and gets the GUID mapped from its numeric DeptorId. The list is sorted with
		/// GuidComparer and repacked, and the checksum from the ref argument goes into
		/// deptor_check_sum.
		/// </summary>
		private static void Update(ManagerDS.ManagerRow row, Hashtable hash)
		{
			if (!row.Isdeptor_infoNull() && row.deptor_info != string.Empty)
			{
				GALRIRIX.GARTARO.Data.BO.DeptorList nDeptorList = new GALRIRIX.GARTARO.Data.BO.DeptorList();
				nDeptorList.List = new ArrayList();
				DeptorList oldDeptorList = DeptorBO.UnPackDeptorList<DeptorList>(row.deptor_info.ToString());
				foreach (DeptorInfo item in oldDeptorList.List)
				{
					// Unboxing a missing key from the Hashtable gives null, so an id not found in
					// TempDeptor throws here.
					GALRIRIX.GARTARO.Data.BO.DeptorInfo deptorInfo = new GALRIRIX.GARTARO.Data.BO.DeptorInfo(item.Name, item.FullName, (Guid)hash[item.DeptorId]);
					nDeptorList.List.Add(deptorInfo);
				}
				GuidComparer comparer = new GuidComparer();
				nDeptorList.List.Sort(comparer);
				string str = string.Empty;
				row.deptor_info = DeptorBO.GetEncryptDeveloperPackage(nDeptorList, ref str);
				row.deptor_check_sum = str;
			}
		}

		/// <summary>
		/// Only text that contains "id_bulletin_user" is parsed. Text that is not valid XML returns
		/// false and the row stays unchanged. The root must be an &lt;agenda&gt; element, because
		/// its children are walked directly.
		/// </summary>
		private static bool UpdateAgendaText(IDataReader dataReader, Hashtable doc, out string chText)
		{
			object text = dataReader["agenda_text"];
			if (text != DBNull.Value && text.ToString().Contains("id_bulletin_user"))
			{
				string agendaText = text.ToString();
				XmlDocument xmlDocument = new XmlDocument();
				try
				{
					xmlDocument.LoadXml(agendaText);
				}
				catch
				{
					chText = null;
					return false;
				}

				foreach (XmlNode item in xmlDocument["agenda"].ChildNodes)
				{
					XmlNode xmlIdBulletin = item["id_bulletin_user"];
					if (xmlIdBulletin != null)
					{
						string idBulletin = xmlIdBulletin.InnerText;
						long longBulletin = 0;
						// Only numeric ids are replaced, so values that are already GUIDs stay as
						// they are. -1, or an id missing from doc, becomes Guid.Empty's text. For
						// example, 12 with doc[12] = G becomes G.
						if (long.TryParse(idBulletin, out longBulletin))
						{
							if (longBulletin == -1 || doc[longBulletin] == null)
								xmlIdBulletin.InnerText = Guid.Empty.ToString();
							else
								xmlIdBulletin.InnerText = doc[longBulletin].ToString();
						}
					}
				}
				chText = xmlDocument.InnerXml;
				return true;
			}
			else
			{
				chText = null;
				return false;
			}
		}

		/// <summary>
		/// Looks only at the direct subfolders of mDirBase. The name is cut out by removing the
		/// base path plus one separator, so mDirBase must not end with a separator. For example,
		/// "root" with child "root\архив" gives "архив".
		/// </summary>
		public static void MoveFileStorage(string mDirBase)
		{
			foreach (string archiveDir in Directory.GetDirectories(mDirBase))
			{
				string dirName = archiveDir.Remove(0, mDirBase.Length + 1);
				if (dirName.ToLower() == "архив" || dirName.ToLower().StartsWith("документы "))
				{
					DropPlusFromFolderNames(archiveDir);
				}
			}
		}

		/// <summary>
		/// Recurses into nested folders with the same matching names. Any other folder whose path
		/// ends with one of the four suffixes loses its final "+", so "Name, КП+" becomes "Name,
		/// КП". If that name is taken, the contents are merged into it instead.
		/// </summary>
		private static void DropPlusFromFolderNames(string mDirBase)
		{
			foreach (string manDir in Directory.GetDirectories(mDirBase))
			{
				string manName = manDir.Remove(0, mDirBase.Length + 1);
				if (manName.ToLower() == "архив" || manName.ToLower().StartsWith("документы "))
				{
					DropPlusFromFolderNames(manDir);
				}
				else if (manDir.EndsWith(", Н+") || manDir.EndsWith(", КП+") || manDir.EndsWith(", ВУ+") || manDir.EndsWith(", ОД+"))
				{
					string newpath = manDir.Substring(0, manDir.Length - 1);
					if (!Directory.Exists(newpath))
					{
						Directory.Move(manDir, newpath);
					}
					else
					{
						MergeDirectories(manDir, manDir.Substring(0, manDir.Length - 1));
					}
				}
			}
		}

		/// <summary>
		/// Moves files and folders from fromDir into intoDir; a clashing
		/// file gets " (n)" before its extension, e.g. "a.pdf" becomes "a (1).pdf".
		/// </summary>
		private static void MergeDirectories(string fromDir, string intoDir)
		{
			string[] files = Directory.GetFiles(fromDir);
			foreach (string file in files)
			{
				// Replace swaps every occurrence of the path text, which assumes fromDir occurs
				// only as the prefix.
				string newFile = file.Replace(fromDir, intoDir);
				string newname = newFile;
				int i = 1;
				// The counter restarts at 1 for each file and goes up until a free name is found.
				// If "a (1).pdf" is already there, the file becomes "a (2).pdf".
				while (File.Exists(newname))
				{
					string extension = Path.GetExtension(newFile);
					newname = string.Format("{0} ({1}){2}", string.IsNullOrEmpty(extension) ? newFile : newFile.Replace(extension, ""), i++, extension);
				}
				File.Move(file, newname);
			}
			string[] subdirs = Directory.GetDirectories(fromDir);
			// A subfolder that also exists in the target is merged recursively, and any other
			// subfolder is moved whole. fromDir itself is left in place.
			foreach (string subdir in subdirs)
			{
				string newSubdir = subdir.Replace(fromDir, intoDir);
				if (Directory.Exists(newSubdir))
					MergeDirectories(subdir, newSubdir);
				else
					Directory.Move(subdir, newSubdir);
			}
		}

		/// <summary>
		/// Null, empty or malformed text gives Guid.Empty instead of an exception. Only
		/// FormatException is caught.
		/// </summary>
		private static Guid StringToGuid(string str)
		{
			Guid guid = Guid.Empty;
			if (!string.IsNullOrEmpty(str))
			{
				try
				{
					guid = new Guid(str);
				}
				catch (FormatException)
				{
					guid = Guid.Empty;
				}
			}
			return guid;
		}

		/// <summary>
		/// Scans the digit runs from the right. The last number is the minutes and the one before
		/// it is the hours. "14:30" gives 14:30, and "9.05" gives 9:05. A single number fails: the
		/// second match still has Groups[0], but its value is empty and TryParse rejects it. Hours
		/// above 23 or minutes above 59 also return false.
		/// </summary>
		private static bool GetTimeFromString(string str, out TimeSpan time)
		{
			// TimeSpan.MinValue serves as the "not parsed" marker that the return line tests for.
			time = TimeSpan.MinValue;
			Match match = Regex.Match(str, "\\d+", RegexOptions.RightToLeft);
			Match matchH = match.NextMatch();
			if (match.Groups.Count > 0 && matchH.Groups.Count > 0)
			{
				int valH;
				int valM;
				if (int.TryParse(match.Groups[0].Value, out valM) && int.TryParse(matchH.Groups[0].Value, out valH))
				{
					if (valM >= 0 && valM <= 59 && valH >= 0 && valH <= 23)
						time = new TimeSpan(valH, valM, 0);
				}
			}
			return time != TimeSpan.MinValue;
		}

		/// <summary>
		/// Writes the date as a #-delimited literal formatted with the en-EN culture. The column
		/// name and id are formatted straight into the command text.
		/// </summary>
		private static void UpdateAssemblyDates(long id, string param, DateTime date, IDbConnection conn)
		{
			string sqlCommand = string.Format("UPDATE AssemblyDates SET {0} = #{1}# WHERE assembly_id = {2}", param, date.ToString(CultureInfo.CreateSpecificCulture("en-EN")), id);
			using (IDbCommand command = conn.CreateCommand())
			{
				command.CommandText = sqlCommand;
				command.ExecuteScalar();
			}
		}

		/// <summary>
		/// Here the value goes in as a parameter, while the column name and id are still put into
		/// the SQL text.
		/// </summary>
		public static void UpdateAssemblyDates(long id, string param, string text, IDbConnection conn)
		{
			string sqlCommand = string.Format("UPDATE AssemblyDates SET {0} = @text WHERE assembly_id = {1}", param, id);
			using (IDbCommand command = conn.CreateCommand())
			{
				command.CommandText = sqlCommand;
				AddParameter(command, "@text", text);
				command.ExecuteScalar();
			}
		}

		private static void AddParameter(IDbCommand command, string name, object value)
		{
			IDbDataParameter parameter = command.CreateParameter();
			parameter.ParameterName = name;
			// A null value is sent as DBNull.Value, so the column is set to SQL NULL.
			parameter.Value = value ?? DBNull.Value;
			command.Parameters.Add(parameter);
		}

		public static void DeleteColumn(string table, string column, IDbConnection conn)
		{
			string sqlCommand = $"ALTER TABLE {table} DROP COLUMN {column}";
			using (IDbCommand command = conn.CreateCommand())
			{
				command.CommandText = sqlCommand;
				command.ExecuteScalar();
			}
		}

		/// <summary>
		/// column is placed after ADD COLUMN as given, so it can carry a type. For example, ("T",
		/// "c INTEGER") gives "ALTER TABLE T ADD COLUMN c INTEGER".
		/// </summary>
		public static void CreateColumn(string table, string column, IDbConnection conn)
		{
			string sqlCommand = $"ALTER TABLE {table} ADD COLUMN {column}";
			using (IDbCommand command = conn.CreateCommand())
			{
				command.CommandText = sqlCommand;
				command.ExecuteScalar();
			}
		}

		/// <summary>
		/// This is the old shape of a debtor entry, with a numeric DeptorId. Update unpacks stored
		/// lists into it and converts each entry to the GUID-based
		/// GALRIRIX.GARTARO.Data.BO.DeptorInfo.
		/// </summary>
		[Serializable]
		public class DeptorInfo
		{
			public string Name;
			public string FullName;
			public long DeptorId;

			public DeptorInfo()
			{
			}

			public DeptorInfo(string name, string fullname, long id)
			{
				this.Name = name;
				this.FullName = fullname;
				this.DeptorId = id;
			}
		}

		[Serializable]
		public class DeptorList
		{
			/// <summary>
			/// XmlSerializer reads and writes each array item as a &lt;list&gt; element of type
			/// DeptorInfo, with no wrapping array element.
			/// </summary>
			[XmlElement("list", typeof(DeptorInfo))]
			public ArrayList List;
		}

	}
}
