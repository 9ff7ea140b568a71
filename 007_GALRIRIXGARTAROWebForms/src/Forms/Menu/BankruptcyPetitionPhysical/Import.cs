/*
 * Imports a bankruptcy petition JSON exchange file into an existing managed procedure, on a
 * background thread. RunImport stores the JSON and the procedure id and starts DoProcess.
 * DoProcess deserializes the file into DataBankrot, checks that the procedure's debtor has the
 * file's INN, and calls ImportToDBS. ImportToDBS fills in-memory datasets with creditor claims and
 * registry rows, debts, inventory items, item groups, contacts and bank accounts, and lists the
 * record numbers whose fields are missing or unparsable. DoProcess saves the datasets through the
 * BO classes only when no record was listed. The helpers share TargetManProc, _dataBankrot and
 * numbering counters passed by ref.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Common.Validation;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using static GALRIRIX.GARTARO.Data.DBCommon;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
using GALRIRIX.Common.Sys;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
	/// <summary>
	/// Holds the state of a single import run. RunImport sets the inputs; the results are read from
	/// IsSuccessful, IsNoDataToImport, LogWork, ImportException and TargetManProc once the thread
	/// has finished.
	/// </summary>
	public class Import : ThreadProc
	{
		/// <summary>
		/// Receives the diagnostic trace (the raw JSON at Debug level, progress at Info level).
		/// This is separate from LogWork, which holds the result text.
		/// </summary>
		readonly ILog _log = LogManager.GetLogger(typeof(Import));
		/// <summary>
		/// Set by DoProcess before any import helper runs. The helpers read its sections without
		/// null checks.
		/// </summary>
		DataBankrot _dataBankrot;
		/// <summary>
		/// Stays null unless the procedure loaded by id belongs to a debtor whose INN equals the
		/// file's profile INN. Every import helper dereferences it, so they may run only after that
		/// check.
		/// </summary>
		public ManagerProcedureDS.ManagerProcedureRow TargetManProc = null;
		private string _json;
		/// <summary>
		/// Used for the claim and registry numbering lookups. Its value is the same procedure that
		/// TargetManProc.manproc_id refers to after a match.
		/// </summary>
		private Guid _manProcId;
		/// <summary>
		/// True only when ImportToDBS flagged no record. It stays false when the procedure check
		/// fails or an exception is thrown before ImportToDBS completes.
		/// </summary>
		public bool IsSuccessful { get; private set; }
		/// <summary>
		/// Set only on the saving path. It is true when every dataset was empty, so nothing was
		/// written.
		/// </summary>
		public bool IsNoDataToImport { get; private set; }
		/// <summary>
		/// Holds one of two texts. When validation fails, it is the header plus the flagged records
		/// per section. After saving, ImportToDBS's text is overwritten with the creation summary.
		/// </summary>
		public string LogWork { get; private set; }

		#region Interface

		/// <summary>
		/// Set only in DoProcess's catch block. It remains null when the INN check fails, because
		/// that path just sets State.Error and returns.
		/// </summary>
		private Exception _importException = null;

		public Exception ImportException
		{
			get { return _importException; }
		}

		/// <summary>
		/// Entry point. It saves the inputs for DoProcess and starts DoProcess on a new thread, so
		/// the results are not ready when this call returns.
		/// </summary>
		public void RunImport(string json, Guid ManProcId)
		{
			_json = json;
			_manProcId = ManProcId;
			// The progress range is 0..20. DoProcess advances it by assigning Position 4, 10, 15
			// and 20 at fixed milestones. Cancellation is turned off.
			ProcArgs.UseReversInc = true;
			ProcArgs.UseAutoInc = true;
			ProcArgs.Count = 20;
			ProcArgs.Position = 0;
			ProcArgs.CanCanceled = false;
			CurrentThread = new System.Threading.Thread(DoProcess);
			Start();
		}

		/// <summary>
		/// Thread body. It runs in order: deserialize, match the procedure, build the datasets,
		/// then save only if there are no validation errors. Any exception from parsing, lookups or
		/// saving lands in the catch block and marks the run as Error.
		/// </summary>
		private void DoProcess()
		{
			try
			{
				_log.Debug("Json: " + _json);

				var serializer = new JavaScriptSerializer();
				// Malformed JSON throws here and is handled by the catch block.
				_dataBankrot = serializer.Deserialize<DataBankrot>(_json);

				_log.Info($"Версия файла импорта: {_dataBankrot.Info.version}");

				// Найдем менеджерскую процедуру в проги, в случае если данных о ней нет - отменяем импорт
				var manProcDS = ManagerProcedureBO.GetByManProcId(_manProcId);
				// GetByManProcId may return no row; in that case TargetManProc stays null and the
				// run ends as Error below.
				if(manProcDS.ManagerProcedure.Count > 0)
				{
					var manProcRow = manProcDS.ManagerProcedure[0];
					var deptorDS = DeptorBO.GetById(manProcRow.deptor_id);
					// Plain string equality. An INN that differs only in formatting does not
					// match, and the import is refused.
					if(deptorDS.Deptor.Count > 0 && deptorDS.Deptor[0].inn == _dataBankrot.Main.profile.inn)
						TargetManProc = manProcRow;
				}
				// Mismatch path: no exception is recorded and nothing is written.
				if(TargetManProc == null)
				{
					ProcArgs.State = State.Error;
					return;
				}

				ProcArgs.Position = 4;

				// Реестр кредиторов
				IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList = new List<CreditorRegistryDS.CreditorRegistryRow>();

				// 3-я очередь: необеспечено
				IList<CreditorRegistryDS> monetaryCreditorDS = new List<CreditorRegistryDS>();
				// 3-я очередь: штрафы 2
				IList<CreditorRegistryDS> monetaryPenaltiesCreditorDS = new List<CreditorRegistryDS>();
				// 3-я очередь: необеспечено 
				IList<CreditorRegistryDS> paymentsCreditorDS = new List<CreditorRegistryDS>();
				// 3-я очередь: штрафы 1
				IList<CreditorRegistryDS> paymentsPenaltiesCreditorDS = new List<CreditorRegistryDS>();

				// Реестр  долгов
				DeptorsDebtDS monetaryDeptorsDS = new DeptorsDebtDS();
				DeptorsDebtDS paymentsDeptorsDS = new DeptorsDebtDS();

				ItemListDS itemDS = new ItemListDS();
				ItemGroupDS groupDS = new ItemGroupDS();
				ContactDS contacDS = new ContactDS();
				DeptorAccountDS deptorAccountDS = new DeptorAccountDS();

				// Импорт из json обменника
				ImportToDBS(creditorsList,
							monetaryCreditorDS, monetaryPenaltiesCreditorDS, paymentsCreditorDS, paymentsPenaltiesCreditorDS,
							monetaryDeptorsDS, paymentsDeptorsDS,
							itemDS, groupDS, contacDS, deptorAccountDS);

				// Past this point the datasets hold everything parsed from the file. Nothing has
				// been written yet.
				ProcArgs.Position = 10;
				// When any record was flagged, nothing is saved and LogWork keeps the list of
				// flagged records.
				if(IsSuccessful)
				{
					// Сохранение записей штатным образом 
					StringBuilder importLog = new StringBuilder("В процессе импорта было создано:" + Environment.NewLine);
					// Stays true only if every dataset checked below is empty; that value becomes
					// IsNoDataToImport.
					bool noDataToImport = true;

					// Contacts are saved first. Claims, registry rows and bank accounts carry
					// contact ids that were created in contacDS.
					if(contacDS.Contact.Count != 0)
					{
						ContactBO.Create(contacDS);
						noDataToImport = false;
					}

					if(monetaryCreditorDS.Count > 0)
					{
						// Each claim (principal or fines) was built in its own CreditorRegistryDS,
						// so each one is created separately.
						foreach(var creditorReg in monetaryCreditorDS)
							CreditorClaimBO.Create(creditorReg, "");
						noDataToImport = false;
					}

					if(monetaryPenaltiesCreditorDS.Count > 0)
					{
						foreach(var creditorReg in monetaryPenaltiesCreditorDS)
							CreditorClaimBO.Create(creditorReg, "");
						noDataToImport = false;
					}

					if(paymentsCreditorDS.Count > 0)
					{
						foreach(var creditorReg in paymentsCreditorDS)
							CreditorClaimBO.Create(creditorReg, "");
						noDataToImport = false;
					}

					if(paymentsPenaltiesCreditorDS.Count > 0)
					{
						foreach(var creditorReg in paymentsPenaltiesCreditorDS)
							CreditorClaimBO.Create(creditorReg, "");
						noDataToImport = false;
					}

					// Сохранение информации о записях в лог
					int notIncludedInRegistryCount = monetaryCreditorDS.Count + monetaryPenaltiesCreditorDS.Count + paymentsCreditorDS.Count + paymentsPenaltiesCreditorDS.Count;
					// Counts one per claim dataset. Example: two monetary creditors, one of them
					// with fines, plus one tax payment gives 2 + 1 + 1 = 4.
					if(notIncludedInRegistryCount > 0)
						importLog.AppendLine("Не включенных в реестр требований кредиторов: " + notIncludedInRegistryCount);

					ProcArgs.Position = 15;

					// Сохранение записей штатным образом 
					if(monetaryDeptorsDS.DeptorsDebt.Count > 0)
					{
						DeptorDebtsBO.Create(monetaryDeptorsDS);
						noDataToImport = false;
					}
					if(paymentsDeptorsDS.DeptorsDebt.Count > 0)
					{
						DeptorDebtsBO.Create(paymentsDeptorsDS);
						noDataToImport = false;
					}

					// The debt line is added only when at least one debt row exists, unlike the
					// inventory line below.
					if(monetaryDeptorsDS.DeptorsDebt.Count != 0 || paymentsDeptorsDS.DeptorsDebt.Count != 0)
					{
						// Sums the row counts of both debt datasets, for example 3 monetary + 2
						// payment rows gives 5.
						int deptorsDebtCount = monetaryDeptorsDS.DeptorsDebt.Count + paymentsDeptorsDS.DeptorsDebt.Count;
						importLog.AppendLine("Объектов дебиторской задолженности: " + deptorsDebtCount);
					}

					// Сохранение записей штатным образом
					if(deptorAccountDS.DeptorAccount.Count != 0)
					{
						// Bank accounts are saved before items, because account items store the
						// deptor_account_id in item.bank.
						DeptorAccountBO.Create(deptorAccountDS);
						noDataToImport = false;
					}

					// Сохранение записей штатным образом
					if(groupDS.ItemGroup.Count != 0)
					{
						// Groups are saved before items, because items built in this run can point
						// at groups created in groupDS.
						ItemGroupBO.Create(groupDS);
						noDataToImport = false;
					}

					if(itemDS.ItemList.Count != 0)
					{
						ItemListBO.Create(itemDS);
						noDataToImport = false;
					}

					// This line is written even when the count is zero.
					int itemDSCount = itemDS.ItemList.Count;
					importLog.AppendLine("Объектов конкурсной массы: " + itemDSCount);

					// сохранение выполненной работы
					LogWork = importLog.ToString();
					IsNoDataToImport = noDataToImport;
					ProcArgs.Position = 20;
				}

				// Completed is set on both the saved and the flagged path. Callers tell them apart
				// by IsSuccessful.
				ProcArgs.State = State.Complite;
			}
			catch(Exception ex)
			{
				// Any failure, including one thrown midway through the Create calls, ends here.
				// Rows already written by earlier Create calls are not rolled back by this code.
				ProcArgs.State = State.Error;

				_importException = ex;
				CurrentThread.Abort();
			}
		}

		/// <summary>
		/// Загрузка данных в бд
		/// </summary>
		private void ImportToDBS(IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList, IList<CreditorRegistryDS> monetaryDS, IList<CreditorRegistryDS> monetaryPenaltiesDS, IList<CreditorRegistryDS> paymentsDS, IList<CreditorRegistryDS> paymentsPenaltiesDS, DeptorsDebtDS monetaryDeptorsDS, DeptorsDebtDS paymentsDeptorsDS, ItemListDS itemDS, ItemGroupDS groupDS, ContactDS contacDS, DeptorAccountDS deptorAccountDS)
		{
			// лог импорта
			StringBuilder log = new StringBuilder();
			// The header is written unconditionally. It is kept in LogWork only when validation
			// fails, because DoProcess replaces LogWork after saving.
			log.AppendLine("Для импорта данных в программу ПАУ необходимо корректно заполнить все обязательные поля в следующих записях:" + Environment.NewLine);

			#region Кредиторы

			StringBuilder creditorsLog = new StringBuilder();

			{
				// Creditors are processed first. Their contact rows in contacDS can then be found
				// by FindContact and GetBankIdterAccountsNode lookups later in the run.
				ImportCreditorsList(creditorsList, monetaryDS, monetaryPenaltiesDS, paymentsDS, paymentsPenaltiesDS, contacDS, creditorsLog);

				if(creditorsLog.Length != 0)
				{
					log.AppendLine("Кредиторы:");
					log.Append(creditorsLog);
					log.AppendLine();
				}
			}
			#endregion

			#region Должники

			StringBuilder debtsLog = new StringBuilder();
			// Debts are numbered from the procedure's last stored debt number plus one. The same
			// counter continues into the inventory item numbers below.
			long debtsNumber = DeptorDebtsBO.GetLastNumber(TargetManProc.manproc_id) + 1;

			{
				// On return, debtsNumber is one past the last debt number assigned. For example,
				// last stored 4, two monetary and one payment debt take 5, 6, 7, and the counter
				// ends at 8.
				ImportDebtsList(monetaryDeptorsDS, paymentsDeptorsDS, ref debtsNumber, debtsLog);

				if(debtsLog.Length != 0)
				{
					log.AppendLine("Должники:");
					log.Append(debtsLog);
					log.AppendLine();
				}
			}

			#endregion

			#region Имущество

			StringBuilder statementLog = new StringBuilder();

			{
				// Receives the advanced counter, so with the example above the first inventory
				// item gets number 8.
				ImportStatementOfAssets(itemDS, groupDS, contacDS, deptorAccountDS, ref debtsNumber, statementLog);

				if(statementLog.Length != 0)
				{
					log.AppendLine("Имущество:");
					log.Append(statementLog);
				}
			}

			#endregion

			// Success means all three section logs are empty; a single flagged record in any
			// section blocks saving.
			IsSuccessful = true;
			if(creditorsLog.Length != 0 || debtsLog.Length != 0 || statementLog.Length != 0)
				IsSuccessful = false;

			LogWork = log.ToString();
		}

		/// <summary>
		/// Загрузка реестра кредиторов
		/// </summary>
		private void ImportCreditorsList(IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList, IList<CreditorRegistryDS> monetaryDS, IList<CreditorRegistryDS> monetaryPenaltiesDS, IList<CreditorRegistryDS> paymentsDS, IList<CreditorRegistryDS> paymentsPenaltiesDS, ContactDS contactDS, StringBuilder log)
		{
			// Builds two claim lists, one for monetary obligations and one for mandatory payments.
			// Each source record adds a principal claim and, when fines are present, a separate
			// fines claim. Record numbers in the log are 1-based positions within each list.
			_log.Info("Импорт списка кредиторов {");

			Creditors creditors = _dataBankrot.Creditors;

			IList<Contact> serializedContacts = _dataBankrot.Contacts;

			// счетчики
			long claimNo = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, 3);
			// Both counters come from storage for this procedure. They are incremented by ref for
			// each claim and each new registry row, so numbering continues across both lists.
			long creditorNo = CreditorRegistryBO.GetNextNumber(_manProcId, Guid.Empty);

			//В программе не существует неденежных обязательств!!! Оставим этот метод на будущее
			foreach(CreditorsNonMonetary nonMonetary in creditors.Data.NonMonetary)
			{
				// Non-monetary obligations are only logged. They create no rows and never cause a
				// validation error.
				_log.Info("Неденежное обязательство не подлежит импорту: " + nonMonetary.content_obligation);
			}

			//Денежные обязательства
			StringBuilder monetaryLog = new StringBuilder();
			for(int i = 0; i < creditors.Data.Monetary.Count; i++)
			{
				CreditorsMonetary creditorsMonetary = creditors.Data.Monetary[i];
				// An empty creditor id yields a null contact. FindContact then flags the record
				// and attaches a blank contact. An id absent from Contacts throws instead.
				Contact contact = GetContactById(serializedContacts, creditorsMonetary.creditor_id);

				ImportCreditorsMonetaryNode(creditorsList, creditorsMonetary, contact, monetaryDS, monetaryPenaltiesDS, contactDS, ref claimNo, ref creditorNo, monetaryLog, i + 1);
			}

			if(monetaryLog.Length != 0)
			{
				log.AppendLine("Денежные обязательства");
				// Only lists that contain flagged records get a heading. The lines are reordered
				// by RemoveDupesInLog.
				log.AppendLine(RemoveDupesInLog(monetaryLog));
			}

			//Обязательные платежи
			StringBuilder paymentsLog = new StringBuilder();
			// Shares claimNo and creditorNo with the monetary loop above, so a creditor that
			// already has a registry row from that loop keeps its creditor number.
			for(int i = 0; i < creditors.Data.Payments.Count; i++)
			{
				CreditorsPayments paymentse = creditors.Data.Payments[i];
				Contact contact = GetContactById(serializedContacts, paymentse.creditor_id);

				ImportCreditorsPaymentsNode(creditorsList, paymentse, contact, paymentsDS, paymentsPenaltiesDS, contactDS, ref claimNo, ref creditorNo, paymentsLog, i + 1);
			}

			if(paymentsLog.Length != 0)
			{
				log.AppendLine("Обязательные платежи");
				log.AppendLine(RemoveDupesInLog(paymentsLog));
			}

			_log.Info("}");
		}

		/// <summary>
		/// Загрузка списка дебиторов
		/// </summary>
		private void ImportDebtsList(DeptorsDebtDS monetaryDS, DeptorsDebtDS paymentsDS, ref long debtNumber, StringBuilder log)
		{
			// Creates one debt row per monetary obligation and per mandatory payment. Each row
			// takes the current debtNumber, which is incremented after each record, so both lists
			// share one continuous sequence.
			_log.Info("Импорт списка дебиторов {");

			Debtors serializedDebtors = _dataBankrot.Debtors;
			IList<Contact> serializedContacts = _dataBankrot.Contacts;

			// Non-monetary debts are skipped apart from a trace line.
			for(int i = 0; i < serializedDebtors.Data.NonMonetary.Count; i++)
			{
				_log.Info("Неденежное обязательство не подлежит импорту: " + serializedDebtors.Data.NonMonetary[i].content_obligation);
			}

			//Денежные обязательства
			StringBuilder monetaryLog = new StringBuilder();
			for(int i = 0; i < serializedDebtors.Data.Monetary.Count; i++)
			{
				DebtorsMonetary monetary = serializedDebtors.Data.Monetary[i];
				Contact contact = GetContactById(serializedContacts, monetary.debtor_id);

				ImportDebtsMonetaryNode(monetary, contact, monetaryDS, monetaryLog, i + 1, ref debtNumber);

				// Incremented here rather than in the node method, which only reads the value.
				debtNumber++;
			}

			if(monetaryLog.Length != 0)
			{
				log.AppendLine("Денежные обязательства");
				log.AppendLine(RemoveDupesInLog(monetaryLog));
			}

			//Обязательные платежи
			StringBuilder paymentsLog = new StringBuilder();
			// Payment debts continue the numbering where the monetary debts stopped.
			for(int i = 0; i < serializedDebtors.Data.Payments.Count; i++)
			{
				DebtorsPayments payments = serializedDebtors.Data.Payments[i];
				Contact contact = GetContactById(serializedContacts, payments.debtor_id);

				ImportDebtsPaymentsNode(payments, contact, paymentsDS, paymentsLog, i + 1, ref debtNumber);

				debtNumber++;
			}

			if(paymentsLog.Length != 0)
			{
				log.AppendLine("Обязательные платежи");
				log.AppendLine(RemoveDupesInLog(paymentsLog));
			}

			_log.Info("}");
		}

		/// <summary>
		/// Загрузка описи имуществами (конкурсной массы)
		/// </summary>
		private void ImportStatementOfAssets(ItemListDS itemDS, ItemGroupDS groupDS, ContactDS contactDS, DeptorAccountDS deptorAccountDS, ref long numberInInventory, StringBuilder log)
		{
			// Imports the inventory sections in a fixed order: immovable, movable, accounts,
			// shares, other securities, cash. They share one item-number counter, so item numbers
			// run on across sections in that order.
			_log.Info("Импорт описи {");
			Inventory inventory = _dataBankrot.Inventory;

			// The counter is narrowed to short for item_number. Increments happen on this local
			// copy only, so the caller's numberInInventory is not advanced.
			short lastNumber = (short)numberInInventory;
			#region Недвижимое имущество

			StringBuilder immovableLog = new StringBuilder();
			{
				// Immovable items go into named subgroups that are created on demand. Movable
				// items use the fixed transport group.
				ImportStatementOfAssetsImmovableNode(inventory.Data.Immovable, itemDS, groupDS, ref lastNumber, immovableLog);

				if(immovableLog.Length != 0)
				{
					log.AppendLine("Недвижимое имущество");
					log.AppendLine(immovableLog.ToString());
				}
			}
			#endregion
			#region Движимое имущество

			StringBuilder movableLog = new StringBuilder();
			{
				ImportStatementOfAssetsMovableNode(inventory.Data.Movable, itemDS, ref lastNumber, movableLog);

				if(movableLog.Length != 0)
				{
					log.AppendLine("Движимое имущество");
					log.AppendLine(movableLog.ToString());
				}
			}
			#endregion
			#region Счета в кредитных организациях

			StringBuilder accountLog = new StringBuilder();
			{
				// Accounts also create deptor account rows and, when needed, bank contacts in the
				// passed datasets.
				ImportStatementOfAssetsAccountsNode(inventory.Data.Accounts, itemDS, contactDS, deptorAccountDS, ref lastNumber, accountLog);

				if(accountLog.Length != 0)
				{
					log.AppendLine("Сведения о счетах в банках и иных кредитных организациях");
					log.AppendLine(accountLog.ToString());
				}
			}
			#endregion
			#region Акции и иное участие в коммерческих организациях

			StringBuilder sharesLog = new StringBuilder();
			{
				ImportStatementOfAssetsShares(inventory.Data.Shares, itemDS, ref lastNumber, sharesLog);

				if(sharesLog.Length != 0)
				{
					log.AppendLine("Акции и иное участие в коммерческих организациях");
					log.AppendLine(sharesLog.ToString());
				}
			}
			#endregion
			#region Иные ценные бумаги

			StringBuilder otherSecuritiesLog = new StringBuilder();
			{
				// May create a custom securities group in groupDS, but only when this section has
				// entries.
				ImportStatementOfAssetsOtherSecurities(inventory.Data.OtherSecurities, itemDS, groupDS, ref lastNumber, otherSecuritiesLog);

				if(otherSecuritiesLog.Length != 0)
				{
					log.AppendLine("Иные ценные бумаги");
					log.AppendLine(otherSecuritiesLog.ToString());
				}
			}
			#endregion
			#region Наличные денежные средства

			StringBuilder cashLog = new StringBuilder();
			{
				ImportStatementOfAssetsCash(inventory.Data.Cash, itemDS, groupDS, ref lastNumber, cashLog);

				if(cashLog.Length != 0)
				{
					log.AppendLine("Сведения о наличных денежных средствах и ином ценном имуществе");
					log.AppendLine(cashLog.ToString());
				}
			}
			#endregion

			_log.Info("}");
		}

		/// <summary>
		/// Builds one item from a land, house, apartment, garage or other immovable record. The
		/// item is always added to the dataset; missing or bad fields only add the record's section
		/// number to the log.
		/// </summary>
		private void ImportStatementOfAssetsImmovableNode(ImmovableBase immovable, ItemListDS itemDS, Guid groupId, ref short lastNumber, StringBuilder log, int numberInSecton)
		{
			ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);

			bool error = false;
			string nameFormat = "{0}, {1}, {2}";
			// Example: name "Участок", area "600", address "г. N" gives "Участок, 600 кв.м, г. N".
			// An empty area still yields " кв.м".
			item.name = String.Format(nameFormat, immovable.name, immovable.area + " кв.м", immovable.address.text);
			// Name, area and address are required; an empty value in any of them flags the record.
			if(immovable.name == string.Empty || immovable.address.text == string.Empty || immovable.area == string.Empty)
				error = true;

			item.manproc_id = TargetManProc.manproc_id;
			item.group_id = groupId;
			item.item_number = lastNumber++;

			double cost = 0d;
			// Parsed with the current culture. An empty cost leaves price 0 without an error,
			// while non-numeric text is flagged.
			if(!double.TryParse(immovable.cost, out cost))
				error = error || immovable.cost != string.Empty;
			item.price_balance = cost;

			var dateFormat = "Импортированные данные: {0} {1} {2} {3} {4}";
			// Empty parts collapse to nothing. With only the area "600" set, the appended text is
			// "Импортированные данные: площадь (кв.м) - 600" followed by four spaces.
			item.comment = item.comment + string.Format(dateFormat,
														immovable.area != string.Empty ?
														"площадь (кв.м) - " + immovable.area : string.Empty,
														immovable.purchase_name != string.Empty ?
														", основание приобретения - " + immovable.purchase_name : string.Empty,
														immovable.purchase_number != string.Empty ?
														" " + immovable.purchase_number : string.Empty,
														immovable.purchase_date != string.Empty ?
														" от " + immovable.purchase_date : string.Empty,
														immovable.description != string.Empty ?
														", примечание - " + immovable.description : string.Empty);

			// Prices other than the balance price start at zero for imported items.
			item.price_permanent = 0;
			item.price_estimation = 0;
			item.price_sold = 0;
			item.item_sum = 0;
			item.tag = 0;

			// The row is added before the error check, so flagged records are still present in the
			// dataset. They are never saved, though, because validation failure prevents any
			// Create call.
			itemDS.ItemList.AddItemListRow(item);

			if(error)
				log.AppendLine(GetNumberOfRecord(numberInSecton));
		}

		/// <summary>
		/// Builds one vehicle item. typeName is the section label and comes first in the item name.
		/// </summary>
		private void ImportStatementOfAssetsMovableNode(ItemListDS itemDS, ref short lastNumber, StringBuilder log, MovableBase movable, string typeName, int numberInSection)
		{
			bool error = false;
			ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);
			string nameFormat = "{0}, {1}{2}{3}";
			// Example: typeName "Легковой автомобиль", name "X", model "Y", empty VIN gives
			// "Легковой автомобиль,  X, Y". The comma is followed by both the format's space and
			// the space prefixed to the name.
			item.name = String.Format(nameFormat,
										typeName,
										movable.name != string.Empty ? ' ' + movable.name : string.Empty,
										movable.model != string.Empty ? ", " + movable.model : string.Empty,
										movable.identification_number != string.Empty ? ", " + movable.identification_number : string.Empty);

			item.manproc_id = TargetManProc.manproc_id;
			// All vehicle kinds go to one system transport group, unlike immovable items, which
			// get subgroups by name.
			item.group_id = DBCommon.GetGuid(SystemItemGroups.TransportType);
			item.item_number = lastNumber++;

			// The year must be exactly four digits, for example "2015". An empty or two-digit year
			// flags the record and leaves made_year unset.
			if(new System.Text.RegularExpressions.Regex("^\\d{4}$").IsMatch(movable.year))
				item.made_year = short.Parse(movable.year);
			else
				error = true;

			item.price_balance = 0;
			int intSumm;
			// Only whole numbers are accepted. "350000" is stored, "350000.50" is flagged, and an
			// empty cost is not flagged.
			if(int.TryParse(movable.cost, out intSumm))
				item.price_balance = intSumm;
			else
				error = error || !string.IsNullOrEmpty(movable.cost);

			item.comment = item.comment + "Импортированные данные: примечание - " + movable.description;

			item.price_permanent = 0;
			item.price_estimation = 0;
			item.price_sold = 0;
			item.item_sum = 0;
			item.tag = 0;

			itemDS.ItemList.AddItemListRow(item);

			if(error)
				log.AppendLine(GetNumberOfRecord(numberInSection));
		}

		/// <summary>
		/// Creates one quick-receipt item per bank account, with type6 = 1 to tell it apart from
		/// cash items (type6 = 2). The item is linked to a deptor account row, which is either
		/// found or created by GetBankIdterAccountsNode.
		/// </summary>
		private void ImportStatementOfAssetsAccountsNode(IList<Accounts> accountses, ItemListDS itemDS, ContactDS contactDS, DeptorAccountDS deptorAccountDS, ref short lastNumber, StringBuilder log)
		{
			int numberInSecton = -1;

			foreach(Accounts account in accountses)
			{
				bool error = false;
				ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);

				// Bank name and account number are required; an empty value in either flags the
				// account.
				if(account.name == string.Empty || account.account_number == string.Empty)
					error = true;

				item.name = String.Format("{0} р/с {1}", account.name, account.account_number);

				item.manproc_id = TargetManProc.manproc_id;
				item.group_id = DBCommon.GetGuid(SystemItemGroups.QuickReceipt);
				item.item_number = lastNumber++;
				item.type6 = 1;
				item.valuta = account.valuta;
				double balance;
				// The default-style current-culture parse acts as a gate. The stored sum is then
				// parsed again with NumberStyles.Currency. An empty balance gives 0 without an
				// error.
				if(double.TryParse(account.balance, out balance))
				{
					item.item_sum = double.Parse(account.balance,
												NumberStyles.Currency);
				}
				else
				{
					error = error || account.balance != string.Empty;
					item.item_sum = 0;
				}
				// Can add a deptor account row and a bank contact. It can also set error when a
				// new bank's BIK or account number has the wrong length.
				item.bank = GetBankIdterAccountsNode(account, ref error, contactDS, deptorAccountDS);

				var dateFormat = "Импортированные данные: {0} {1}";
				item.comment = item.comment + string.Format(dateFormat,
															account.date_opening != string.Empty ?
															"дата открытия счета - " + account.date_opening : string.Empty,
															account.description != string.Empty ?
															", примечание - " + account.description : string.Empty);

				item.price_balance = 0;
				item.price_permanent = 0;
				item.price_estimation = 0;
				item.price_sold = 0;
				item.tag = 0;

				itemDS.ItemList.AddItemListRow(item);

				// Produces the 1-based position of each account: the first pass uses the index of
				// the account, and later passes add one.
				numberInSecton = numberInSecton == -1 ? accountses.IndexOf(account) + 1 : numberInSecton + 1;
				if(error)
					log.AppendLine(GetNumberOfRecord(numberInSecton));
			}
		}

		/// <summary>
		/// Creates one item per shareholding, in the system shares group. The name combines capital
		/// kind, legal form, company name and address. Only name and address are checked for
		/// emptiness.
		/// </summary>
		private void ImportStatementOfAssetsShares(IList<Shares> shareses, ItemListDS itemDS, ref short lastNumber, StringBuilder log)
		{
			int numberInSecton = -1;

			foreach(Shares shares in shareses)
			{
				// form_incorporation is an index into this array. Any value other than "0".."7"
				// throws, which fails the whole import through DoProcess's catch block.
				string[] shareSelectItems = new[] {
													"Акционерное общество",
													"Публичное акционерное общество",
													"Общество с ограниченной ответственностью",
													"Полное товарищество",
													"Товарищество на вере",
													"Крестьянское (фермерское) хозяйство",
													"Производственный кооператив",
													"Хозяйственное партнерство"};
				bool error = false;
				ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);

				//если название организации и адрес пустое то помечаем как ошибочную запись
				if(shares.name == string.Empty || shares.address.text == string.Empty)
					error = true;

				item.name = string.Format("Доля в {0} {1} {2} ({3})",
											StringUtils.GetTextToPadezh(shares.capital, Padezh.Accusative),
											StringUtils.GetTextToPadezh(shareSelectItems[int.Parse(shares.form_incorporation)], Padezh.Nominative),
											shares.name,
											shares.address.text);

				item.manproc_id = TargetManProc.manproc_id;
				item.group_id = DBCommon.GetGuid(SystemItemGroups.Shares);
				item.item_number = lastNumber++;

				// The capital kind text is repeated in the comment only when capital_sum is
				// non-empty; each other part is skipped when its field is empty.
				var dateFormat = "Импортированные данные: {0} {1} {2} {3} {4} {5} {6} {7}";
				item.comment = item.comment + string.Format(dateFormat,
															shares.capital_sum != string.Empty ?
															StringUtils.GetTextToPadezh(shares.capital, Padezh.Nominative) + " - " + shares.capital_sum : string.Empty,
															shares.proportion_portion != string.Empty ?
															", доля участия - " + shares.proportion_portion : string.Empty,
															shares.proportion_nominal != string.Empty ?
															", номинальная стоимость - " + shares.proportion_nominal : string.Empty,
															shares.proportion_stock != string.Empty ?
															", количество акций - " + shares.proportion_stock : string.Empty,
															shares.participation_agreement != string.Empty ?
															", договор/акт - " + shares.participation_agreement : string.Empty,
															shares.participation_date != string.Empty ?
															", дата - " + shares.participation_date : string.Empty,
															shares.participation_number != string.Empty ?
															", номер - " + shares.participation_number : string.Empty,
															shares.description != string.Empty ?
															", примечание - " + shares.description : string.Empty);

				item.item_sum = 0;
				item.price_balance = 0;
				item.price_permanent = 0;
				item.price_estimation = 0;
				item.price_sold = 0;
				item.tag = 0;

				itemDS.ItemList.AddItemListRow(item);

				numberInSecton = numberInSecton == -1 ? shareses.IndexOf(shares) + 1 : numberInSecton + 1;
				if(error)
					log.AppendLine(GetNumberOfRecord(numberInSecton));
			}
		}

		/// <summary>
		/// Creates one item per non-equity security. The quantity and the total cost must both be
		/// whole numbers.
		/// </summary>
		private void ImportStatementOfAssetsOtherSecurities(IList<OtherSecurities> otherSecuritieses, ItemListDS itemDS, ItemGroupDS groupDS, ref short lastNumber, StringBuilder log)
		{
			// The early return keeps the "Ценные бумаги" group from being created when this
			// section is empty.
			if(!otherSecuritieses.Any())
				return;

			// Looked up once for the whole section, under the immovable parent group.
			Guid groupId = GetGroupByName(groupDS, "Ценные бумаги", AssetsType.OwnAssets, SystemItemGroups.ImmovableType);
			int numberInSecton = -1;

			foreach(OtherSecurities otherSecurities in otherSecuritieses)
			{
				// A security with no issuer is flagged, although the item is still built.
				bool error = otherSecurities.person_released_security == string.Empty;

				ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);
				item.name = otherSecurities.name + " " + StringUtils.GetTextToPadezh(otherSecurities.person_released_security, Padezh.Nominative);
				item.manproc_id = TargetManProc.manproc_id;
				item.group_id = groupId;
				item.item_number = lastNumber++;

				int totalCost;
				// Unlike most cost fields, an empty total_cost is flagged here as well.
				if(int.TryParse(otherSecurities.total_cost, out totalCost))
					item.price_balance = totalCost;
				else
					error = true;

				int total;
				if(int.TryParse(otherSecurities.total, out total))
					item.quantity = total;
				else
					error = true;

				// The unit is stored in the valuta column for these items.
				item.valuta = "шт.";
				item.comment = item.comment +
								"Импортированные данные:" +
								(otherSecurities.nominal != string.Empty ? " номинальная величина обязательства - " + otherSecurities.nominal : string.Empty) +
								(otherSecurities.description != string.Empty ? ", примечание - " + otherSecurities.description : string.Empty);
				item.item_sum = 0;
				item.price_permanent = 0;
				item.price_estimation = 0;
				item.price_sold = 0;
				item.tag = 0;

				itemDS.ItemList.AddItemListRow(item);

				numberInSecton = numberInSecton == -1 ? otherSecuritieses.IndexOf(otherSecurities) + 1 : numberInSecton + 1;
				if(error)
					log.AppendLine(GetNumberOfRecord(numberInSecton));
			}
		}

		/// <summary>
		/// Cash funds become quick-receipt items with the amount in item_sum. Jewelry, art,
		/// professional and other valuables go into one custom group with the amount in
		/// price_balance. Each category has its own log heading.
		/// </summary>
		private void ImportStatementOfAssetsCash(Cash cashItems, ItemListDS itemDS, ItemGroupDS groupDS, ref short lastNumber, StringBuilder log)
		{
			// Declared outside the loop so that its last value can be passed on to AddOtherMoney.
			// AddOtherMoney resets its own error flag per row, though.
			bool fundError = false;

			//Наличные денежные средства
			for(int i = 0; i < cashItems.Fund.Count; i++)
			{
				CashFund data = cashItems.Fund[i];
				ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);

				StringBuilder fundLog = new StringBuilder();
				fundError = false;
				// Fills the item fields; AddCashRow then adds the storage-location comment and
				// inserts the row.
				ImportCashFund(item, data, ref lastNumber, ref fundError);
				// fundError is reset for each fund row, so only the fund with bad data is marked
				// as erroneous.
				AddCashRow(
					itemDS, fundLog, data, item, cashItems.Fund.Cast<CashBase>().ToList(), i, fundError);
				// fundLog is new for every fund row, so the heading is written once per flagged
				// fund row instead of once per section.
				if(fundLog.Length != 0)
				{
					log.AppendLine("Наличные денежные средства");
					log.AppendLine(RemoveDupesInLog(fundLog));
				}
			}

			#region Formatting

			// All four valuables categories share this group name, so they end up in a single
			// custom group.
			string groupOtherCashName = "Ценное имущество";

			#region Драгоценности, в том числе ювелирные и другие предметы роскоши

			StringBuilder luxuryLog = new StringBuilder();
			AddOtherMoney(
				cashItems.Jewelry.Cast<CashBase>().ToList(), itemDS, groupDS, ref lastNumber, luxuryLog,
				groupOtherCashName, fundError);
			if(luxuryLog.Length != 0)
			{
				log.AppendLine("Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши");
				log.AppendLine(RemoveDupesInLog(luxuryLog));
			}

			#endregion

			#region Предметы искусства

			StringBuilder artLog = new StringBuilder();
			AddOtherMoney(
				cashItems.Art.Cast<CashBase>().ToList(), itemDS, groupDS, ref lastNumber, artLog,
				groupOtherCashName, fundError);
			if(artLog.Length != 0)
			{
				log.AppendLine("Предметы искусства");
				log.AppendLine(RemoveDupesInLog(artLog));
			}

			#endregion

			#region Имущество, необходимое для профессиональных занятий

			StringBuilder professionalLog = new StringBuilder();
			AddOtherMoney(
				cashItems.Professional.Cast<CashBase>().ToList(), itemDS, groupDS, ref lastNumber, professionalLog,
				groupOtherCashName, fundError);
			if(professionalLog.Length != 0)
			{
				log.AppendLine("Имущество, необходимое для профессиональных занятий");
				log.AppendLine(RemoveDupesInLog(professionalLog));
			}

			#endregion

			#region Иное ценное имущество

			StringBuilder otherLog = new StringBuilder();
			AddOtherMoney(
				cashItems.Other.Cast<CashBase>().ToList(), itemDS, groupDS, ref lastNumber, otherLog, groupOtherCashName, fundError);
			if(otherLog.Length != 0)
			{
				log.AppendLine("Иное ценное имущество");
				log.AppendLine(RemoveDupesInLog(otherLog));
			}

			#endregion

			#endregion
		}

		/// <summary>
		/// Запись строк конкурсной массы
		/// </summary>
		private void AddOtherMoney(IList<CashBase> cashItems,
									ItemListDS itemDS, ItemGroupDS groupDS,
									ref short lastNumber, StringBuilder log,
									string groupOtherCashName, bool error)
		{
			// Adds one item per valuable in a category. Item numbers continue through the shared
			// lastNumber. Record numbers in the log are the 1-based index within the category.
			for(int i = 0; i < cashItems.Count; i++)
			{
				CashBase data = cashItems[i];
				ItemListDS.ItemListRow item = ItemListBO.NewItemListRow(itemDS);

				// Runs for every row, but after the first call the lookup finds the group, so only
				// one group with this name is created.
				Guid groupId = GetGroupByName(groupDS, groupOtherCashName, AssetsType.CommonOwnershipAssets, SystemItemGroups.CommonOwnershipAssetsOwning);

				// Starts each row with no error, whatever value was passed in.
				error = false;
				ImportCashRow(item, data, groupId, ref lastNumber, ref error);

				AddCashRow(itemDS, log, data, item, cashItems, i, error);
			}
		}

		/// <summary>
		/// Общее добавление данных денег в конкурсную массу
		/// </summary>
		private void AddCashRow(ItemListDS itemDS, StringBuilder log, CashBase cash,
								ItemListDS.ItemListRow item,
								IList<CashBase> cashItems, int numberInSection, bool error)
		{

			// location_type "0" means the address text is used as the location; any other number
			// switches to the credit institution fields. Non-numeric text throws and fails the
			// import.
			bool isCreditOrganization = int.Parse(cash.location_type) != 0;
			string cashAddress = isCreditOrganization
									? String.Format("{0} {1} {2} {3}",
													cash.location_credit_institution != string.Empty ? " наименование кредитной организации - " + cash.location_credit_institution : string.Empty,
													cash.location_agreement != string.Empty ? ", договор - " + cash.location_agreement : string.Empty,
													cash.location_number != string.Empty ? ", номер - " + cash.location_number : string.Empty,
													cash.location_date != string.Empty ? ", дата - " + cash.location_date : string.Empty)
									: cash.address.text;

			// The location and the note are each added only when non-empty, so a row with neither
			// gets just the "Импортированные данные:" prefix.
			item.comment = item.comment +
						"Импортированные данные:" +
						(cashAddress != string.Empty ? " место нахождения/место хранения - " + cashAddress : string.Empty) +
						(cash.description != string.Empty ? ", примечание - " + cash.description : string.Empty);

			// Inserted only here: every cash and valuables item passes through this method after
			// its fields are set.
			itemDS.ItemList.AddItemListRow(item);

			// Callers pass the zero-based index, so this gives index + 1 (index 0 becomes record
			// 1). -1 never arrives from the shown callers.
			numberInSection = numberInSection == -1 ? cashItems.IndexOf(cash) + 1 : numberInSection + 1;
			if(error)
				log.AppendLine(GetNumberOfRecord(numberInSection));
		}

		/// <summary>
		/// Добавление наличных денег в конкурсную массу
		/// </summary>
		private void ImportCashFund(ItemListDS.ItemListRow item, CashFund cash, ref short lastNumber, ref bool error)
		{
			// Cash fund items always take this fixed name and the quick-receipt group; only the
			// amount comes from the file.
			item.manproc_id = TargetManProc.manproc_id;
			item.group_id = DBCommon.GetGuid(SystemItemGroups.QuickReceipt);
			item.type6 = 2;
			item.item_number = lastNumber++;
			item.name = "Наличные денежные средства";

			int summ;
			// Whole numbers only. An empty sum gives 0 without an error, while "1000.50" is
			// flagged and stored as 0.
			if(int.TryParse(cash.cost_sum, out summ))
			{
				item.item_sum = summ;
			}
			else
			{
				error = error || cash.cost_sum != string.Empty;
				item.item_sum = 0;
			}
			item.price_balance = 0;
			item.price_permanent = 0;
			item.price_estimation = 0;
			item.price_sold = 0;
			item.tag = 0;
		}

		/// <summary>
		/// Добавление ценных активов в конкурсную массу
		/// </summary>
		private void ImportCashRow(ItemListDS.ItemListRow item, CashBase cash, Guid groupId, ref short lastNumber, ref bool error)
		{
			// Unlike fund rows, valuables keep their amount in price_balance and leave item_sum at
			// zero.
			item.manproc_id = TargetManProc.manproc_id;
			item.group_id = groupId;
			item.type6 = 2;
			item.item_number = lastNumber++;
			// A nameless valuable is flagged, but the row is still built with an empty name.
			if(cash.name == string.Empty)
			{
				error = true;
			}
			item.name = cash.name;

			int summ;
			if(int.TryParse(cash.cost_sum, out summ))
			{
				item.price_balance = summ;
			}
			else
			{
				error = error || cash.cost_sum != string.Empty;
				item.price_balance = 0;
			}
			item.item_sum = 0;
			item.price_permanent = 0;
			item.price_estimation = 0;
			item.price_sold = 0;
			item.tag = 0;
		}
		#endregion

		#region MainHelper

		/// <summary>
		/// Returns the deptor_account_id to store in item.bank. It reuses a stored account of this
		/// debtor when both the account number and the bank full name match exactly. Otherwise it
		/// creates a new account row and, if the bank is unknown, a new bank contact.
		/// </summary>
		private Guid GetBankIdterAccountsNode(Accounts accounts, ref bool error, ContactDS contactDS, DeptorAccountDS deptorAccountDS)
		{
			var deptorAccount = DeptorAccountBO.GetByDeptorId(TargetManProc.deptor_id);
			// A stored match returns early, so no format checks run and nothing new is created.
			var existedRow = deptorAccount.DeptorAccount.Where(r => r.account == accounts.account_number
																	&& r.bank_fullname == accounts.name).FirstOrDefault();
			if(existedRow != null)
			{
				return existedRow.deptor_account_id;
			}

			DeptorAccountDS.DeptorAccountRow newRow = DeptorAccountBO.NewDeptorAccountRow(deptorAccountDS);
			// The row is added before its fields are filled; it is saved with deptorAccountDS only
			// if the import succeeds.
			deptorAccountDS.DeptorAccount.AddDeptorAccountRow(newRow);
			newRow.deptor_id = TargetManProc.deptor_id;
			newRow.account = accounts.account_number;

			// Only accounts already stored for the debtor are checked. If none of them is active,
			// the new account becomes active.
			if(deptorAccount.DeptorAccount.Where(r => !r.Isis_activeNull() && r.is_active).Any())
				newRow.is_active = false;
			else
				newRow.is_active = true;

			newRow.account_form = "Расчетный счет";

			// Looks up an existing bank contact by exact name and bank type.
			ContactDS bankContact = ContactBO.GetContactByNameByType(accounts.name, DBCommon.GetGuid(ContactType.Bank));
			if(bankContact == null)
			{
				ContactDS.ContactRow newBankContact = ContactBO.NewContactRow(contactDS);
				newBankContact.ContactFullName = accounts.name;
				newBankContact.lastname = accounts.name;
				newBankContact.type_id = DBCommon.GetGuid(ContactType.Bank);

				// The BIK must be exactly nine digits, the account number exactly twenty. Either
				// failure flags the account, and the bad value is not stored on the contact.
				if(new System.Text.RegularExpressions.Regex("^\\d{9}$").IsMatch(accounts.account_bik))
					newBankContact.firstname = accounts.account_bik;
				else
					error = true;

				if(new System.Text.RegularExpressions.Regex("^\\d{20}$").IsMatch(accounts.account_number))
					newBankContact.middlename = accounts.account_number;
				else
					error = true;

				newBankContact.contact_id = Guid.NewGuid();
				// Missing address parts become empty strings. The same value fills both address
				// slots.
				string street = accounts.address.Street != null ? accounts.address.Street.text : string.Empty;
				newBankContact.a_address = newBankContact.a_address2 = street;
				string region = accounts.address.Region != null ? accounts.address.Region.text : string.Empty;
				newBankContact.region1 = newBankContact.region2 = region;
				string city = accounts.address.City != null ? accounts.address.City.text : string.Empty;
				newBankContact.city = newBankContact.city2 = city;
				contactDS.Contact.AddContactRow(newBankContact);
				newRow.account_contact_id = newBankContact.contact_id;
			}
			else
			{
				// An existing bank is reused by the id of its first matching row.
				newRow.account_contact_id = bankContact.Contact[0].contact_id;
			}
			newRow.bank_fullname = accounts.name;
			newRow.is_close = false;
			return newRow.deptor_account_id;
		}

		/// <summary>
		/// Finds a group by exact name: first among the procedure's stored groups, then among
		/// groups created earlier in this run. Only when neither has it is a new custom group
		/// created. Repeated calls with the same name therefore return the same id.
		/// </summary>
		private Guid GetGroupByName(ItemGroupDS groupDS, string name, AssetsType kind, SystemItemGroups parent_group_id)
		{
			ItemGroupDS.ItemGroupRow group;

			// Queries storage on every call. The section loops call this once per item.
			group = ItemGroupBO.GetList(TargetManProc.manproc_id).ItemGroup
								.Where(g => g.name == name).FirstOrDefault();
			if(group == null)
			{
				// Prevents a duplicate group when the name was created earlier in the same import.
				group = groupDS.ItemGroup.Where(g => g.name == name).FirstOrDefault();
			}
			if(group == null)
			{
				// New groups are custom, belong to this procedure, and sit under the given system
				// parent. Their kind is the numeric value of the AssetsType.
				ItemGroupDS.ItemGroupRow newGroup = ItemGroupBO.NewItemGroupRow(groupDS);
				newGroup.name = name;
				newGroup.group_type = 0;
				newGroup.showall = false;
				newGroup.iscustom = true;
				newGroup.manproc_id = TargetManProc.manproc_id;
				newGroup.kind = (int)kind;
				newGroup.parent_group_id = DBCommon.GetGuid(parent_group_id);
				groupDS.ItemGroup.AddItemGroupRow(newGroup);
				return newGroup.group_id;
			}
			else
				return group.group_id;
		}

		/// <summary>
		/// An empty id returns null, which the callers treat as a missing contact. A non-empty id
		/// with no matching contact makes First throw.
		/// </summary>
		private static Contact GetContactById(IList<Contact> contacts, string creditorId)
		{
			return !string.IsNullOrEmpty(creditorId) ? contacts.Where(c => c.id == creditorId).First() : null;
		}

		private string GetNumberOfRecord(int number)
		{
			return "Запись №" + number;
		}

		/// <summary>
		/// Splits the log into non-empty lines and keeps every line, repeats included. The lines
		/// are sorted stably by the character code of the first digit in each line. Lines without
		/// digits sort first.
		/// </summary>
		private string RemoveDupesInLog(StringBuilder log)
		{
			string[] unOrderingArray = log.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
			List<string> orderingArray = new List<string>(unOrderingArray);

			// Example: lines "Запись №7", "Запись №10", "Запись №3" have keys '7', '1' and '3'.
			// The result is №10, №3, №7.
			return string.Join(Environment.NewLine, orderingArray
				.OrderBy(line => line.IndexOfAny("0123456789".ToCharArray()) < 0 ?
					0 : (int)line[line.IndexOfAny("0123456789".ToCharArray())]).ToArray());
		}

		/// <summary>
		/// Returns the contact row whose id goes into a creditor's registry row. It checks storage
		/// first, then rows added in this run. When neither has it, a new contact is built from the
		/// file, with the file's id as contact_id.
		/// </summary>
		private ContactDS.ContactRow FindContact(Contact contact, ContactDS contactDS, ref bool error)
		{
			// A missing contact flags the record. A blank contact row is still returned, so the
			// claim can be built; nothing is saved because the run fails validation.
			if(contact == null)
			{
				error = true;
				ContactDS.ContactRow newRow = ContactBO.NewContactRow(contactDS);
				contactDS.Contact.AddContactRow(newRow);
				return newRow;
			}

			// The file's contact id must be a GUID string; anything else throws and fails the
			// whole import.
			var targetContactId = new Guid(contact.id);
			var bd = ContactBO.GetById(targetContactId);
			// A contact found in storage or earlier in this run is returned as is, without
			// checking its name or INN.
			ContactDS.ContactRow dbContact = bd.Contact.Count == 0
				? contactDS.Contact.Where(c => c.contact_id == targetContactId).FirstOrDefault()
				: bd.Contact[0];

			if(dbContact == null)
			{
				//новый контакт
				ContactDS.ContactRow newRow = ContactBO.NewContactRow(contactDS);
				newRow.ContactFullName = contact.name;
				// Splits a person's full name on spaces into last, first and middle name parts.
				var lastName = contact.name.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

				// Organizations keep their full name as lastname. Every other type is treated as a
				// person.
				if(contact.type == "organization")
				{
					newRow.lastname = contact.name;
					newRow.type_id = DBCommon.GetGuid(ContactType.Organization);
				}
				else
				{
					newRow.type_id = DBCommon.GetGuid(ContactType.Person);
					// A one-word person name is flagged. With three words the third becomes
					// middlename; with four or more only the first two are used.
					if(lastName.Length < 2)
					{
						error = true;
					}
					else
					{
						newRow.lastname = lastName[0];
						newRow.firstname = lastName[1];
						if(lastName.Length == 3)
							newRow.middlename = lastName[2];
					}
				}
				// An invalid INN is stored only when it is empty (no error then); any other
				// invalid value flags the record.
				if(ValidationContext.ValidateINN(contact.inn))
					newRow.inn = contact.inn;
				else
					error = error || contact.inn != string.Empty;
				if(contact.address.Street != null)
				{
					var str = contact.address.Street.text;
					newRow.a_address = newRow.a_address2 = str;
				}
				if(contact.address.Region != null)
				{
					var str = contact.address.Region.text;
					newRow.region1 = newRow.region2 = str;
				}
				if(contact.address.City != null)
				{
					var str = contact.address.City.text;
					newRow.city = newRow.city2 = str;
				}
				// Reusing the file's id lets later claims of the same creditor find this row in
				// contactDS instead of creating another one.
				newRow.contact_id = targetContactId;

				contactDS.Contact.AddContactRow(newRow);
				return newRow;
			}

			return dbContact;
		}
		#endregion

		#region Creditors

		/// <summary>
		/// Загрузка записи о денежных обязательствах
		/// </summary>
		private void ImportCreditorsMonetaryNode(
			IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
			CreditorsMonetary monetary, Contact contact, IList<CreditorRegistryDS> notСollateralizedDS, IList<CreditorRegistryDS> penaltiesDS, ContactDS contactDS, ref long claimNo, ref long creditorNo, StringBuilder log, int number)
		{
			// Builds the principal claim (queue 3, part 2) and, when fines are given, a second
			// claim (queue 3, part 4). Each claim gets its own CreditorRegistryDS and its own
			// claim number. Both claims get the same claim text.
			_log.Info("Импорт записи денежных обязательств " + monetary.content_obligation);
			var error = false;

			//формирование содержания требований
			DateTime dt;
			string content;
			// Example: agreement "Договор", number "15", date "01.02.2020" gives "Договор 15 от "
			// plus the date in the short current-culture format. With an unparsable date only the
			// agreement text is used.
			if(DateTime.TryParse(monetary.occurrence_date, out dt))
				content = monetary.occurrence_agreement + " " + monetary.occurrence_number + " от " + dt.ToShortDateString();
			else
			{
				content = monetary.occurrence_agreement;
				// Plain assignment is fine here because error is still false. An empty date is not
				// flagged.
				error = monetary.occurrence_date != string.Empty;
			}


			_log.Info("3 очередь не обеспеченные залогом");
			// The dataset is registered in the caller's list before it is filled, so DoProcess
			// saves it as long as validation passes.
			var creditorReg = new CreditorRegistryDS();
			notСollateralizedDS.Add(creditorReg);

			CreditorRegistryDS.CreditorClaimRow creditorClaimRow;
			// Sets the commitment, resolves the contact, and links the claim to a registry row, so
			// creditorClaimRow is ready when this returns.
			ImportCreditorsRow(creditorsList, creditorReg, monetary.content_obligation, contact, 3, 2, out creditorClaimRow, contactDS, ref creditorNo, ref error);
			decimal d;

			// Parsed with invariant culture, so "1500.50" gives 1500.50. An empty debt leaves
			// claim_sum unset without an error.
			if(decimal.TryParse(monetary.liabilities_debt, NumberStyles.Any, CultureInfo.InvariantCulture, out d))
				creditorClaimRow.claim_sum = d;
			else
				error = error || monetary.liabilities_debt != string.Empty;

			creditorClaimRow.claim = content;
			creditorClaimRow.claim_no = claimNo++;

			// Fines are optional. A non-empty value that fails to parse flags the record.
			if(!string.IsNullOrEmpty(monetary.fines))
			{
				_log.Info("3 очередь штрафные санкции");
				var cr1 = new CreditorRegistryDS();
				penaltiesDS.Add(cr1);

				// creditorClaimRow is reused for the fines claim. It shares the contact, and it
				// shares the registry row only when one exists for part 4.
				ImportCreditorsRow(creditorsList, cr1, monetary.content_obligation, contact, 3, 4, out creditorClaimRow, contactDS, ref creditorNo, ref error);
				decimal notC1;
				if(decimal.TryParse(monetary.fines, NumberStyles.Any, CultureInfo.InvariantCulture, out notC1))
					creditorClaimRow.claim_sum = notC1;
				else
					error = true;
				creditorClaimRow.claim = content;
				creditorClaimRow.claim_no = claimNo++;
			}

			if(error)
				log.AppendLine(GetNumberOfRecord(number));
		}
		/// <summary>
		///  Загрузка записи о обязательных платежах
		/// </summary>
		private void ImportCreditorsPaymentsNode(
			IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
			CreditorsPayments payments,
			Contact contact,
			IList<CreditorRegistryDS> notСollateralizedDS,
			IList<CreditorRegistryDS> penaltiesDS,
			ContactDS contactDS,
			ref long claimNo, ref long creditorNo,
			StringBuilder log,
			int number)
		{
			// Same principal/fines split as monetary claims. Amounts must be whole numbers, and no
			// claim text is set.
			_log.Info("Импорт записи обязательных платежей: " + payments.name_tax);

			_log.Info("3 очередь не обеспеченные залогом");
			var error = false;
			var cr = new CreditorRegistryDS();
			notСollateralizedDS.Add(cr);
			CreditorRegistryDS.CreditorClaimRow creditorClaimRow;

			ImportCreditorsRow(creditorsList, cr, payments.name_tax, contact, 3, 2, out creditorClaimRow, contactDS, ref creditorNo, ref error);
			int number1;
			// Whole numbers only: "1500" is stored, while "1500.50" is flagged and leaves
			// claim_sum unset.
			if(int.TryParse(payments.arrears, out number1))
				creditorClaimRow.claim_sum = number1;
			else
				error = error || payments.arrears != string.Empty;

			// The claim number is taken whether or not the amount parsed.
			creditorClaimRow.claim_no = claimNo++;

			if(!string.IsNullOrEmpty(payments.fines))
			{
				_log.Info("3 очередь штрафные санкции");
				var cr1 = new CreditorRegistryDS();
				penaltiesDS.Add(cr1);

				ImportCreditorsRow(
					creditorsList, cr1, payments.name_tax, contact, 3, 4, out creditorClaimRow, contactDS,
					ref creditorNo, ref error);

				int i;
				if(int.TryParse(payments.fines, out i))
					creditorClaimRow.claim_sum = i;
				else
					error = true;

				creditorClaimRow.claim_no = claimNo++;
			}


			if(error)
				log.AppendLine(GetNumberOfRecord(number));
		}

		/// <summary>
		/// Записываем основные поля
		/// </summary>
		private void ImportCreditorsRow(
			IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
			CreditorRegistryDS ds,
			string commitment,
			Contact contact,
			byte queueNo,
			byte part,
			out CreditorRegistryDS.CreditorClaimRow creditorRow,
			ContactDS contactDS,
			ref long creditorNo,
			ref bool error)
		{
			// Creates the claim row in its dataset and resolves the creditor's contact.
			// FindContact may set error. The registry link is then handled by the overload below.
			creditorRow = CreditorClaimBO.NewCreditorClaimRow(ds);
			ds.CreditorClaim.AddCreditorClaimRow(creditorRow);

			creditorRow.commitment = commitment;

			var cont = FindContact(contact, contactDS, ref error);

			ImportCreditorsRow(creditorsList, ds, queueNo, part, cont.contact_id, creditorRow, ref creditorNo);
		}

		/// <summary>
		/// Записываем основные поля
		/// </summary>
		private void ImportCreditorsRow(
			IList<CreditorRegistryDS.CreditorRegistryRow> creditorsList,
			CreditorRegistryDS ds,
			byte queueNo,
			byte part,
			Guid contactId,
			CreditorRegistryDS.CreditorClaimRow creditorRow,
			ref long creditorNo)
		{
			// Links the claim to a registry row for this contact, queue and part. Rows already
			// stored and rows created earlier in this run are reused before a new row is created.
			CreditorRegistryDS alreadyUploaded = new CreditorRegistryDS();
			CreditorRegistryBO.GetByCreditor(TargetManProc.manproc_id, queueNo, part, contactId, alreadyUploaded, false);

			// creditorsList holds every registry row created in this run across all claim
			// datasets, so a second claim of the same creditor finds it here.
			var cr = creditorsList.Where(c => c.contact_id == contactId && c.queue == queueNo && c.part == part).FirstOrDefault();
			// A new registry row is created only when neither storage nor this run has one for
			// this contact, queue and part.
			if(alreadyUploaded.CreditorRegistry.Count == 0 && cr == null)
			{
				var crNew = CreditorRegistryBO.NewCreditorRegistryRow(ds);
				crNew.contact_id = contactId;
				crNew.queue = queueNo;
				crNew.part = part;
				crNew.manproc_id = TargetManProc.manproc_id;

				//получаем создавшийся номер реестра для конкретного контакта и записываем в условных импортируемых данных
				var existCc = creditorsList.Where(c => c.contact_id == contactId).FirstOrDefault();
				// A creditor that already has a row in another part keeps its creditor number. For
				// example, a fines row for creditor 5 reuses 5 instead of taking the next number.
				if(existCc != null)
				{
					crNew.creditor_no = existCc.creditor_no;
				}
				else
				{
					crNew.creditor_no = creditorNo++;
				}

				ds.CreditorRegistry.AddCreditorRegistryRow(crNew);

				// Recorded so that later claims in this run reuse the row instead of creating
				// another one.
				creditorsList.Add(crNew);
				creditorRow.registry_id = crNew.registry_id;
			}
			else
			{
				// The in-memory row is preferred; otherwise the first stored row is used.
				creditorRow.registry_id = cr != null ? cr.registry_id : alreadyUploaded.CreditorRegistry[0].registry_id;
			}
		}

		#endregion

		#region Debts

		/// <summary>
		/// Загрузка записи о денежных обязательствах
		/// </summary>
		private void ImportDebtsMonetaryNode(
			DebtorsMonetary monetary,
			Contact contact,
			DeptorsDebtDS ds,
			StringBuilder log,
			int numberInSection,
			ref long debtNumber)
		{
			// Creates one debt row from a monetary receivable. Its sum is the principal plus the
			// fines. The debtor's name, address and INN are copied from the contact, and the file
			// details go into the comment.
			_log.Info("Импорт записи денежных обязательств " + monetary.content_obligation);

			DeptorsDebtDS.DeptorsDebtRow row = DeptorDebtsBO.NewDeptorsDebtRow(ds);
			// A missing contact starts the record as flagged.
			bool error = contact == null;

			row.manproc_id = TargetManProc.manproc_id;
			// Takes the current counter value; ImportDebtsList advances it after this returns.
			row.DebtNumber = debtNumber;
			row.DebtStatus = 0;
			row.price_sold = 0.0;

			// ImportDebtsRow returns the combined flag, because error is passed in by value.
			error = ImportDebtsRow(contact, error, row);

			//Дата возникновения
			DateTime dt;
			if(DateTime.TryParse(monetary.occurrence_date, out dt))
				row.DebtDate = dt;
			else
				error = error || !string.IsNullOrEmpty(monetary.occurrence_date);

			double d;
			// The principal uses invariant culture and is required, so an empty value is flagged
			// too.
			if(double.TryParse(monetary.liabilities_debt, NumberStyles.Any,
								CultureInfo.InvariantCulture, out d))
				row.Summ = d;
			else
				error = true;

			int notC;
			// The fines must be a whole number in the current culture. Example: debt "1000.5" and
			// fines "200" give Summ 1200.5.
			if(int.TryParse(monetary.fines, out notC))
				row.Summ += notC;
			else
				error = error || !string.IsNullOrEmpty(monetary.fines);

			var dateFormat = "Импортированные данные: {0} {1} {2} {3} {4} {5}";
			row.comment = row.comment +
						String.Format(dateFormat,
										monetary.content_obligation != string.Empty ? "содержание обязательства - " + monetary.content_obligation : string.Empty,
										monetary.occurrence_agreement != string.Empty ? ", основание возникновения - " + monetary.occurrence_agreement : string.Empty,
										monetary.occurrence_number != string.Empty ? " " + monetary.occurrence_number : string.Empty,
										monetary.occurrence_date != string.Empty ? " от " + monetary.occurrence_date : string.Empty,
										monetary.liabilities_total != string.Empty ? ", всего - " + monetary.liabilities_total : string.Empty,
										monetary.description != string.Empty ? ", примечание - " + monetary.description : string.Empty);
			ds.DeptorsDebt.AddDeptorsDebtRow(row);

			if(error)
				log.AppendLine(GetNumberOfRecord(numberInSection));
		}

		/// <summary>
		/// Загрузка записи об обязательных платежах
		/// </summary>
		private void ImportDebtsPaymentsNode(DebtorsPayments payments, Contact contact, DeptorsDebtDS paymentsDS, StringBuilder log, int number, ref long debtNumber)
		{
			// Creates one debt row from a mandatory payment. The sum comes from credited_total,
			// which is required and must be a whole number.
			_log.Info("Импорт записи обязательных платежей: " + payments.name);

			bool error = contact == null;
			DeptorsDebtDS.DeptorsDebtRow row = DeptorDebtsBO.NewDeptorsDebtRow(paymentsDS);
			row.manproc_id = TargetManProc.manproc_id;
			row.DebtNumber = debtNumber;
			row.DebtStatus = 0;
			row.price_sold = 0.0;
			error = ImportDebtsRow(contact, error, row);

			int i;
			// Unlike the optional fields elsewhere, an empty credited_total is flagged.
			if(int.TryParse(payments.credited_total, out i))
				row.Summ = i;
			else error = true;

			var dateFormat = "Импортированные данные: {0} {1} {2}";
			row.comment +=
				String.Format(dateFormat,
								payments.name != string.Empty ? "наименование платежа - " + payments.name : string.Empty,
								payments.credited_percents != string.Empty ? ", проценты суммы к зачету или возврату - " + payments.credited_percents : string.Empty,
								payments.description != string.Empty ? ", примечание - " + payments.description : string.Empty);
			paymentsDS.DeptorsDebt.AddDeptorsDebtRow(row);

			if(error)
				log.AppendLine(GetNumberOfRecord(number));
		}

		/// <summary>
		/// Copies the debtor's name, address and INN onto the debt row. It returns the incoming
		/// flag OR-ed with any problem found here.
		/// </summary>
		private static bool ImportDebtsRow(Contact contact, bool error, DeptorsDebtDS.DeptorsDebtRow row)
		{
			// Name and address are copied only when both are present; missing either flags the
			// record and leaves both unset.
			if(contact == null || string.IsNullOrEmpty(contact.name) || (contact.address == null || string.IsNullOrEmpty(contact.address.text)))
			{
				error = true;
			}
			else
			{
				row.DebitorName = contact.name;
				row.DebitorAddress = contact.address.text;
			}

			// A valid INN is stored. An empty INN is accepted without a flag, but a missing
			// contact or an invalid non-empty INN is flagged.
			if(contact != null && ValidationContext.ValidateINN(contact.inn))
				row.inn = contact.inn;
			else
				error = error || contact == null || contact.inn != string.Empty;
			return error;
		}

		#endregion

		#region StatementOfAssets

		/// <summary>
		/// Загрузка записи о недвижимом имуществе
		/// </summary>
		private void ImportStatementOfAssetsImmovableNode(ImmovableProperty immovableItems, ItemListDS itemDS, ItemGroupDS groupDS, ref short lastNumber, StringBuilder log)
		{
			// Handles the five immovable categories the same way. Each gets its own named group
			// and its own log heading, and record numbers restart at 1 per category. Item numbers
			// continue through the shared lastNumber.
			StringBuilder landLog = new StringBuilder();
			int i = 0;
			for(; i < immovableItems.Land.Count; i++)
			{
				// The group lookup runs once per item. After the first item it returns the
				// existing or newly created group.
				ImportStatementOfAssetsImmovableNode(immovableItems.Land[i], itemDS, GetGroupByName(groupDS, "Земельные участки", AssetsType.OwnAssets, SystemItemGroups.ImmovableType), ref lastNumber, landLog, i + 1);
			}

			if(landLog.Length != 0)
			{
				log.AppendLine("Земельные участки");
				log.AppendLine(RemoveDupesInLog(landLog));
			}

			StringBuilder homeLog = new StringBuilder();
			for(i = 0; i < immovableItems.Home.Count; i++)
			{
				ImportStatementOfAssetsImmovableNode(immovableItems.Home[i], itemDS, GetGroupByName(groupDS, "Жилые дома", AssetsType.OwnAssets, SystemItemGroups.ImmovableType), ref lastNumber, homeLog, i + 1);
			}

			if(homeLog.Length != 0)
			{
				log.AppendLine("Жилые дома");
				log.AppendLine(RemoveDupesInLog(homeLog));
			}

			StringBuilder apartmentsLog = new StringBuilder();
			for(i = 0; i < immovableItems.Apartments.Count; i++)
			{
				ImportStatementOfAssetsImmovableNode(immovableItems.Apartments[i], itemDS, GetGroupByName(groupDS, "Квартиры", AssetsType.OwnAssets, SystemItemGroups.ImmovableType), ref lastNumber, apartmentsLog, i + 1);
			}

			if(apartmentsLog.Length != 0)
			{
				log.AppendLine("Квартиры");
				log.AppendLine(RemoveDupesInLog(apartmentsLog));
			}

			StringBuilder garagesLog = new StringBuilder();
			for(i = 0; i < immovableItems.Garages.Count; i++)
			{
				ImportStatementOfAssetsImmovableNode(immovableItems.Garages[i], itemDS, GetGroupByName(groupDS, "Гаражи", AssetsType.OwnAssets, SystemItemGroups.ImmovableType), ref lastNumber, garagesLog, i + 1);
			}

			if(garagesLog.Length != 0)
			{
				log.AppendLine("Гаражи");
				log.AppendLine(RemoveDupesInLog(garagesLog));
			}

			StringBuilder otherLog = new StringBuilder();
			for(i = 0; i < immovableItems.Other.Count; i++)
			{
				ImportStatementOfAssetsImmovableNode(immovableItems.Other[i], itemDS, GetGroupByName(groupDS, "Иное недвижимое имущество", AssetsType.OwnAssets, SystemItemGroups.ImmovableType), ref lastNumber, otherLog, i + 1);
			}

			if(otherLog.Length != 0)
			{
				log.AppendLine("Иное недвижимое имущество");
				log.AppendLine(RemoveDupesInLog(otherLog));
			}
		}

		/// <summary>
		/// Загрузка записи о движимом имуществе
		/// </summary>
		private void ImportStatementOfAssetsMovableNode(MovableProperty movableItems, ItemListDS itemDS, ref short lastNumber, StringBuilder log)
		{
			// Handles the seven vehicle categories in a fixed order. Each category label becomes
			// the item name prefix and the log heading, and record numbers restart at 1 in every
			// category.
			StringBuilder carsLog = new StringBuilder();
			int i = 0;
			for(; i < movableItems.Cars.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, carsLog, movableItems.Cars[i], "Легковой автомобиль", i + 1);
			}

			if(carsLog.Length != 0)
			{
				log.AppendLine("Легковой автомобиль");
				log.AppendLine(RemoveDupesInLog(carsLog));
			}

			StringBuilder lorriesLog = new StringBuilder();
			for(i = 0; i < movableItems.Lorries.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, lorriesLog, movableItems.Lorries[i], "Грузовой автомобиль", i + 1);
			}

			if(lorriesLog.Length != 0)
			{
				log.AppendLine("Грузовой автомобиль");
				log.AppendLine(RemoveDupesInLog(lorriesLog));
			}

			StringBuilder motoLog = new StringBuilder();
			for(i = 0; i < movableItems.Moto.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, motoLog, movableItems.Moto[i], "Мототранспортное средство", i + 1);
			}

			if(motoLog.Length != 0)
			{
				log.AppendLine("Мототранспортное средство");
				log.AppendLine(RemoveDupesInLog(motoLog));
			}

			StringBuilder agriculturalLog = new StringBuilder();
			for(i = 0; i < movableItems.Agricultural.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, agriculturalLog, movableItems.Agricultural[i], "Сельскохозяйственная техника", i + 1);
			}

			if(agriculturalLog.Length != 0)
			{
				log.AppendLine("Сельскохозяйственная техника");
				log.AppendLine(RemoveDupesInLog(agriculturalLog));
			}

			StringBuilder waterLog = new StringBuilder();
			for(i = 0; i < movableItems.Water.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, waterLog, movableItems.Water[i], "Водный транспорт", i + 1);
			}

			if(waterLog.Length != 0)
			{
				log.AppendLine("Водный транспорт");
				log.AppendLine(RemoveDupesInLog(waterLog));
			}

			StringBuilder airLog = new StringBuilder();
			for(i = 0; i < movableItems.Air.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, airLog, movableItems.Air[i], "Воздушный транспорт", i + 1);
			}

			if(airLog.Length != 0)
			{
				log.AppendLine("Воздушный транспорт");
				log.AppendLine(RemoveDupesInLog(airLog));
			}

			StringBuilder otherLog = new StringBuilder();
			for(i = 0; i < movableItems.Other.Count; i++)
			{
				ImportStatementOfAssetsMovableNode(itemDS, ref lastNumber, otherLog, movableItems.Other[i], "Иное транспортное средство", i + 1);
			}
			if(otherLog.Length != 0)
			{
				log.AppendLine("Иное транспортное средство");
				log.AppendLine(RemoveDupesInLog(otherLog));
			}
		}
		#endregion
	}
}
