/*
 * Specializes Replica for one database schema: it registers two claim conflict finders, fills the
 * table catalogue used when copying and merging, and checks that master and replica carry the same
 * database id. The base constructor runs first and builds ListTableInfo and the merge logger from
 * that one list, so entries setTables adds afterwards land in the list the logger was given.
 * SystemTable, KeyId and FieldValue name the table, key row and column that hold the database id.
 */
using System;
using System.Data;

namespace GALRIRIX.SyncData {
	public class GARTAROReplica:Replica {
		public const string SystemTable = "SystemTable";
		public const string KeyId = "IDDATABASE";
		public const string FieldValue = "value";
		
		public GARTAROReplica(string file_db_master, string connection, string folder_root_master, string[] folders) : base(file_db_master, connection, folder_root_master, folders) {
			// These types reach the master SyncDatabase as CustomFindersConflicts during Merge;
			// setting them in the constructor puts them in place before any merge can run.
			CustomFindersConflicts = new[] {typeof (FinderConflictsInsertClaims), typeof(FinderConflictsUpdateClaims)};
			setTables();
		}

		/// <summary>
		/// Compares the value stored under key IDDATABASE in SystemTable of both databases.
		/// Rows.Find needs a primary key on the loaded table, and if the key row is absent,
		/// indexing its null result throws, which the catch logs, giving false. Values are compared
		/// with object.Equals, so both must match in type as well as value. If either table comes
		/// back null, false is returned without logging.
		/// </summary>
		public override bool EqualMasterIDAndReplicaID(string connection_replica) {
			try {
				DataTable dtMaster = UtilsDatabase.GetDataTable(ConnectionMaster, SystemTable);
				DataTable dtReplica = UtilsDatabase.GetDataTable(connection_replica, SystemTable);
				if (dtMaster != null && dtReplica != null) {
					object masterID = dtMaster.Rows.Find(KeyId)[FieldValue];
					object replicaID = dtReplica.Rows.Find(KeyId)[FieldValue];
					if (masterID != null && replicaID != null && !Convert.IsDBNull(masterID) && !Convert.IsDBNull(replicaID)) {
						return masterID.Equals(replicaID);
					}
					// A DBNull value is not null, so it prints as an empty string here, not as
					// '-'.
					_log.ErrorFormat("master_id: '{0}'; replica_id: '{1}'", masterID ?? "-", replicaID ?? "-");
				}
			}
			catch (Exception ex) {
				// Connection and query errors end here, so callers only see false; Merge then
				// throws SyncExceptionDiffDatabases.
				_log.Error(ex);
			}
			return false;
		}

		/// <summary>
		/// Each TableInfo gets the table name, a Russian description with bracketed column
		/// references, a plural caption or null, a grammatical gender, an optional array of column
		/// groups and a flag. Merge and CreateReplica copy this list with ToArray, so entries added
		/// after those calls do not reach them.
		/// </summary>
		private void setTables() {
			ListTableInfo.Add(
				new TableInfo("Account", "счет '[account_name]' по предприятию '[deptor(deptor_id:deptor_id).name]'", "счета", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("AccountTransaction", "операция [transaction_date:d] [amount:C] по счету '[Account.account_name]'", "операции", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("ActionDocument", "привязка документа к мероприятию", "привязки документов к мероприятиям", Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("ActionList", "мероприятие '[name]'", "мероприятия", Gender.It, null, true));
			ListTableInfo.Add(
				new TableInfo("ActionStatus", "статус мероприятия", "статусы мероприятий", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("AssemblyDates", "собрание '[assembly_date:d]'", "собрания", Gender.It, null, true));
			ListTableInfo.Add(
				new TableInfo("AssemblyRepresentative", "представитель '[name]'", "представители", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("BudgetSettings", "привязка типа строки бюджета к категории", null, Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("Building", "объект строительста '[name]'", "объекты строительста", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("Contact", "контрагент '[lastname]'", "контрагенты", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("ContactType", "тип контрагента '[name]'", null, Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("Deptor", "предприятие '[name]'", "предприятия", Gender.It, null, true));
			ListTableInfo.Add(
				new TableInfo("DeptorAccount", "счет предприятия 'р/c:[account]' '[contact(account_contact_id:contact_id).lastname]'", "счета предприятий", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("DeptorContacts", "привязка контрагента к предприятию", null, Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("DeptorsDebt", "дебитор '[DebitorName]'", "дебиторы", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("DeptorsProperty", "объект КМ '[PropName]'", "объекты КМ", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("Document", "документ '[name]'", "документы", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("DocumentArchive", "архив документа", "архивы документов", Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("DocumentGroup", "тип документа", null, Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("DocumentGroupValues", "привязка документа к типу", null, Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("DocumentParams", "привязка параметра к документу", null, Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("DocumentParamValues", "параметр в созданных документах", "параметры в созданных документах", Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("FilterStorage", "фильтр", "фильтры", Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("Finanaliz", "фин.анализ '[name]'", "фин.анализы", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("Finanaliz_data", "данные фин.анализа", "данные фин.анализов", Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("Header", "шаблон заголовка АУ", null, Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("ItemGroup", "группа КМ '[name]'", "группы КМ", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("ItemList", "объект КМ '[name]'", "объекты КМ", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("MailIn", "входящая корреспонденция '[document_name]'", "входящая корреспонденция", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("MailOut", "исходящая корреспонденция '[document_name]'", "исходящая корреспонденция", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("MailOther", "прочая корреспонденция '[document_name]'", "прочая корреспонденция", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("ManagerDeptor", "привязка ау к предприятию", null, Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("ManagerProcedure", "процедура '[ProcedureList.shortname]' по предприятию '[Deptor.Name]'", "процедуры", Gender.She, null, true));
			ListTableInfo.Add(
				new TableInfo("ManagerProcedureTeam", "привлеченный специалист '[lastname]'", "привлеченные специалисты", Gender.He, null, true));
			ListTableInfo.Add(
				new TableInfo("Params", "параметр в документе '[name]'", "параметры в документе", Gender.He, null, false));
			ListTableInfo.Add(
				new TableInfo("ProcedureList", "шаблон процедуры '[name]'", "шаблоны процедур", Gender.He, null, true));

			// The table that EqualMasterIDAndReplicaID reads is catalogued under the same
			// SystemTable name.
			ListTableInfo.Add(
				new TableInfo(SystemTable, "системная информация", "системная информация", Gender.She, null, false));

			ListTableInfo.Add(
				new TableInfo("UserProcedure", "привязка пользователя к процедуре", null, Gender.She, null, false));
			ListTableInfo.Add(
				new TableInfo("Worker", "работник '[lastname]'", "работники предприятий", Gender.He, null, true));

			// From here on the fifth argument is set: each inner array is one group of column
			// names, for example category_name together with category_type.
			ListTableInfo.Add(
				new TableInfo("AccountCategory", "категория '[category_name]'", "категории", Gender.She, new[] { new[] { "category_name", "category_type" } }, true));
			ListTableInfo.Add(
				new TableInfo("Commitment", "вид обязательства '[commitment_name]'", "виды обязательств", Gender.He, new[] { new[] { "commitment_name" } }, true));
			ListTableInfo.Add(
				new TableInfo("Budget", "бюджет '[date_composition:d]'", "бюджеты", Gender.He, new[] { new[] { "manproc_id" } }, true));
			ListTableInfo.Add(
				new TableInfo("BudgetItem", "статья бюджета", "статьи бюджетов", Gender.She, new[] { new[] { "budget_id", "itemtype_id" } }, false));

			ListTableInfo.Add(
				new TableInfo("Manager", "управляющий '[lastname]'", "управляющие", Gender.He, new[] { new[] { "firstname", "lastname", "middlename" } }, true));
			ListTableInfo.Add(
				new TableInfo("UserList", "пользователь '[login]'", "пользователи", Gender.He, new[] { new[] { "login" } }, true));

			// The claim, history and pawn tables list prev_id and next_id as separate one-column
			// groups, the same names FinderConflictsClaims declares as PREV_ID and NEXT_ID.
			ListTableInfo.Add(
				new TableInfo("CreditorClaim", "требование '№[number_line] [claim_date:d] [claim_sum:C]'", "требования", Gender.It, new[] { new[] {"prev_id"}, new[] {"next_id"} }, true));
			ListTableInfo.Add(
				new TableInfo("CreditorClaimHistory", "погашение '№[number_line] [date_paid:d]'", "погашения", Gender.It, new[] { new[] { "prev_id" }, new[] { "next_id" } }, true));
			ListTableInfo.Add(
				new TableInfo("CreditorClaimPawn", "залог '№[number_line] [date_in:d]'", "залоги", Gender.He, new[] { new[] { "prev_id" }, new[] { "next_id" } }, true));
			// Here CreditorRegistry has a four-column group plus prev_id and next_id as single
			// groups.
			ListTableInfo.Add(
				new TableInfo("CreditorRegistry", "запись о кредиторе в реестре '[Creditor.Name]'", "записи о кредиторе в реестре", Gender.She, new[] { new[] { "manproc_id", "contact_id", "queue", "part" }, new[] { "prev_id" }, new[] { "next_id" } }, true));
			// This CreditorRegistry entry puts manproc_id, contact_id, prev_id, queue and part
			// into one five-column group.
			ListTableInfo.Add(
				new TableInfo("CreditorRegistry", "запись о кредиторе в реестре '[Creditor.Name]'", "записи о кредиторе в реестре", Gender.She, new[] { new[] { "manproc_id", "contact_id", "prev_id", "queue", "part" } }, true));
		}
	}
}
