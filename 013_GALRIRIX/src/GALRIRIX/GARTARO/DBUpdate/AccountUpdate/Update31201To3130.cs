/*
 * Reassigns the group of each procedure's existing accounts and adds two new accounts to each
 * procedure, as one database upgrade step. UpdateAccount checks the version and, if it matches,
 * runs Update. Update loads every procedure record and then, for each one, loads its accounts. It
 * sets a group number on the accounts whose name matches one of three fixed names and writes those
 * changes back. It then inserts two new accounts, each with one zero-amount opening transaction.
 * Every command is enlisted in the transaction the caller passes in, so the caller decides whether
 * the whole step is committed.
 */
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using System;
using System.Data;
using System.Text;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.AccountUpdate
{
    /// <summary>
    /// Holds no state apart from its logger, so a new instance per run is enough.
    /// </summary>
    public class Update31201To3130
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update31201To3130));

        /// <summary>
        /// Runs the step only for version 3.130 given without a build part: System.Version reports
        /// Build as -1 when only two parts are given, so new Version(3, 130) passes, while 3.130.0
        /// (Build 0) and 3.131 are skipped.
        /// </summary>
        public static void UpdateAccount(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build < 0)
            {
                Update31201To3130 Updater = new Update31201To3130();
                Updater.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            // The logged range is a fixed text and does not come from versionDB.
            log.InfoFormat("Start update json verson {0}", "3.120.1 -- 3.130");
            UpdateProcedureAccounts(connection, updateTrans);
        }
            
        /// <summary>
        /// Обновляет учетные группы счетов для реализации
        /// </summary>
        private void UpdateProcedureAccounts(IDbConnection connection, IDbTransaction transUpdate)
        {
            // Each procedure is handled on its own: its accounts are loaded, regrouped, saved, and
            // then the two new accounts are added, before the next procedure is read.
            ManagerProcedureDS manProcDS = GetAllManProc(connection, transUpdate);
            for (int mpIndex = 0; mpIndex < manProcDS.ManagerProcedure.Count; mpIndex++)
            {
                ManagerProcedureDS.ManagerProcedureRow mpRow = manProcDS.ManagerProcedure[mpIndex];
                AccountDS accountDS = GetAccountsByManProcId(connection, transUpdate, mpRow.manproc_id);
                for (int accIndex = 0; accIndex < accountDS.Account.Count; accIndex++)
                {
                    AccountDS.AccountRow accountRow = accountDS.Account[accIndex];
                    // Names must match exactly, including case and spaces, and any account with
                    // another name keeps its current group.
                    if (accountRow.account_name == "Собственные средства АУ")
                    {
                        accountRow.account_group = 0;
                    }
                    else if (accountRow.account_name == "Основной")
                    {
                        accountRow.account_group = 1;
                    }
                    else if (accountRow.account_name == "Касса")
                    {
                        accountRow.account_group = 2;
                    }
                }
                // The regrouped rows are saved before the new accounts are added, because this
                // adapter has only an UPDATE command and the later inserts use adapters with only
                // an INSERT command.
                UpdateAccount(connection, transUpdate, accountDS);
                // Nothing checks whether these two accounts already exist, so each run of this
                // step adds a new pair for every procedure.
                CreateBail(connection, transUpdate, mpRow.manproc_id, accountDS);
                CreateGuarantee(connection, transUpdate, mpRow.manproc_id, accountDS);
            }
        }

        private ManagerProcedureDS GetAllManProc(IDbConnection connection, IDbTransaction transUpdate)
        {
            // The joins are written as WHERE conditions, so a procedure is returned only if its
            // manager, debtor, procedure type and contact rows all exist. procedure_stop is
            // procedure_continue, or procedure_finish when procedure_continue is null.
            string queryText =
            "SELECT MP.*, iif(procedure_continue is null, procedure_finish, procedure_continue) as procedure_stop,"
            + " M.firstname as m_firstname, M.lastname as m_lastname, M.middlename as m_middlename,"
            + " P.name as p_name, P.readablename as p_readablename, P.shortname as p_shortname, P.parent_id as p_parent_id,"
            + " D.name as d_name,"
            + " C.firstname as c_firstname, C.lastname as c_lastname, C.middlename as c_middlename"
            + " FROM ManagerProcedure as MP, Manager as M, Deptor as D, ProcedureList as P, Contact as C "
            + " WHERE M.manager_id = MP.manager_id AND P.procedure_id = MP.procedure_id AND "
            + " D.deptor_id = MP.deptor_id AND C.contact_id = MP.contact_id";

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = queryText;
                    cmd.Transaction = transUpdate;
                    ManagerProcedureDS manProcDS = new ManagerProcedureDS();
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(connection);
                    adapter.SelectCommand = cmd;
                    // Maps the provider's default result name "Table" onto the typed table, so
                    // Fill loads the ManagerProcedure table instead of creating a new one.
                    adapter.TableMappings.Add("Table", "ManagerProcedure");
                    adapter.Fill(manProcDS);
                    return manProcDS;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении процедур", ex);
            }
        }

        private AccountDS GetAccountsByManProcId(IDbConnection connection, IDbTransaction transUpdate, Guid manProcId)
        {
            // Returns an empty AccountDS when the procedure has no accounts, and the loop in
            // UpdateProcedureAccounts then saves nothing for it.
            string queryText = "SELECT A.* FROM Account A  WHERE A.manproc_id=@manproc_id ORDER BY A.account_name";

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = queryText;
                    cmd.Transaction = transUpdate;
                    cmd.AddWithValue("@manproc_id", manProcId);
                    AccountDS accountDS = new AccountDS();
                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(connection);
                    adapter.SelectCommand = cmd;
                    adapter.TableMappings.Add("Table", "Account");
                    adapter.Fill(accountDS);
                    return accountDS;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении всех учётных групп по процедуре", ex);
            }
        }

        /// <summary>
        /// Создаёт дополнительную учётную группу "Задатки" для профиля
        /// </summary>
        /// <param name="manProcId">Идентификатор профиля</param>
        private void CreateBail(IDbConnection connection, IDbTransaction transUpdate, Guid manProcId, AccountDS accountDS)
        {
            // The new row is added to the same dataset that holds the procedure's loaded accounts,
            // so CreateAccount can find it as the last row.
            AccountDS.AccountRow newAccount = AccountBO.NewAccountRow(accountDS);
            newAccount.manproc_id = manProcId;
            newAccount.inreport = true;
            newAccount.account_name = "Задатки";
            // The bail account gets group 4, and CreateGuarantee uses group 3, next to the 0–2 set
            // on the existing accounts.
            newAccount.account_group = 4;
            accountDS.Account.AddAccountRow(newAccount);
            // Inserts the row and its opening transaction at once, inside the caller's
            // transaction.
            CreateAccount(connection, transUpdate, accountDS);
        }

        /// <summary>
        /// Создаёт дополнительную учётную группу "Залоговый" для профиля
        /// </summary>
        /// <param name="manProcId">Идентификатор профиля</param>
        private void CreateGuarantee(IDbConnection connection, IDbTransaction transUpdate, Guid manProcId, AccountDS accountDS)
        {
            AccountDS.AccountRow newAccount = AccountBO.NewAccountRow(accountDS);
            newAccount.manproc_id = manProcId;
            newAccount.inreport = true;
            newAccount.account_name = "Залоговый";
            newAccount.account_group = 3;
            accountDS.Account.AddAccountRow(newAccount);
            CreateAccount(connection, transUpdate, accountDS);
        }

        /// <summary>
        /// Создаёт учётную группу
        /// </summary>
        /// <param name="accountDS">Датасет с данными счета</param>
        private void CreateAccount(IDbConnection connection, IDbTransaction transUpdate, AccountDS accountDS)
        {
            try
            {
                // Sends every row of the dataset that is in the Added state to the INSERT command,
                // and that includes the row just appended.
                AddPropertiesForUpdateAccount(connection, transUpdate, accountDS);
                // The last row is the account just added.
                AccountDS accountDSWithNewAcc = GetAccountByAccID(accountDS.Account[accountDS.Account.Count - 1].account_id);
                // The dataset built by GetAccountByAccID holds only one transaction row, so
                // exactly one AccountTransaction record is inserted for each new account.
                AddAccountTransaction(connection, transUpdate, accountDSWithNewAcc);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании учётной группы", ex);
            }
        }

        private void AddPropertiesForUpdateAccount(IDbConnection connection, IDbTransaction transUpdate, AccountDS accountTable)
        {
            StringBuilder queryText = new StringBuilder();
            // Each @parameter is bound to the row column of the same name through its source
            // column, so the adapter takes the values from each added row.
            queryText.Append("INSERT INTO Account (account_id, manproc_id, account_name, notes, inreport, author, is_main, account_group) ");
            queryText.Append("VALUES (@account_id, @manproc_id, @account_name, ");
            queryText.Append("@notes, @inreport, @author, ");
            queryText.Append("@is_main, @account_group)");
            try
            {
                using (IDbCommand cmdINSERT1 = connection.CreateCommand())
                {
                    cmdINSERT1.CommandText = queryText.ToString();
                    cmdINSERT1.AddParameterWithoutValue("@account_id", DbType.Guid, 0, "account_id");
                    cmdINSERT1.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
                    cmdINSERT1.AddParameterWithoutValue("@account_name", DbType.String, 100, "account_name");
                    cmdINSERT1.AddParameterWithoutValue("@notes", DbType.String, 255, "notes");
                    cmdINSERT1.AddParameterWithoutValue("@inreport", DbType.Boolean, 0, "inreport");
                    cmdINSERT1.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
                    cmdINSERT1.AddParameterWithoutValue("@is_main", DbType.Boolean, 0, "is_main");
                    cmdINSERT1.AddParameterWithoutValue("@account_group", DbType.Int32, 0, "account_group");
                    cmdINSERT1.Transaction = transUpdate;
                    IDbDataAdapter AdapterINSERT1 = connection.GetAdapter();
                    AdapterINSERT1.TableMappings.Add("Table", "Account");
                    AdapterINSERT1.InsertCommand = cmdINSERT1;
                    // Rows that are not in the Added state are not inserted, because this adapter
                    // has no UPDATE or DELETE command.
                    AdapterINSERT1.Update(accountTable);
                }

            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании учётной группы", ex);
            }
        }

        private void UpdateAccount(IDbConnection connection, IDbTransaction transUpdate, AccountDS accountTable)
        {
            StringBuilder queryText = new StringBuilder();
            // The ? placeholders are bound by position, so the parameters below are added in the
            // order of the SET list, with the key last to fill the WHERE clause.
            queryText.Append("UPDATE Account SET manproc_id=?, account_name=?, notes=? , inreport=?, ");
            queryText.Append("author=?, is_main=?, account_group=? ");
            queryText.Append("WHERE account_id=?");
            try
            {
                using (IDbCommand cmdUPDATE1 = connection.CreateCommand())
                {
                    cmdUPDATE1.CommandText = queryText.ToString();
                    cmdUPDATE1.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
                    cmdUPDATE1.AddParameterWithoutValue("@account_name", DbType.String, 100, "account_name");
                    cmdUPDATE1.AddParameterWithoutValue("@notes", DbType.String, 255, "notes");
                    cmdUPDATE1.AddParameterWithoutValue("@inreport", DbType.Boolean, 0, "inreport");
                    cmdUPDATE1.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
                    cmdUPDATE1.AddParameterWithoutValue("@is_main", DbType.Boolean, 0, "is_main");
                    cmdUPDATE1.AddParameterWithoutValue("@account_group", DbType.Int32, 0, "account_group");
                    // Bound to account_id so that each modified row updates the record with its
                    // own key.
                    cmdUPDATE1.AddParameterWithoutValue("Original_account_id", DbType.Guid, 0, "account_id");
                    IDbDataAdapter AdapterUPDATE1 = connection.GetAdapter();
                    AdapterUPDATE1.TableMappings.Add("Table", "Account");
                    AdapterUPDATE1.UpdateCommand = cmdUPDATE1;
                    // Enlists the command in the upgrade transaction before Update runs it.
                    cmdUPDATE1.Transaction = transUpdate;
                    AdapterUPDATE1.Update(accountTable);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении данных учётной группы", ex);
            }
        }

        /// <summary>
        /// Добавляет системную операцию для остатка учётной группы
        /// </summary>
        /// <param name="account_id">Идентификатор учётной группы</param>
        private AccountDS GetAccountByAccID(Guid account_id)
        {
            // Despite its name, this method reads nothing: it builds a new dataset that holds one
            // transaction row for the given account and does not touch the database.
            AccountDS newAccDS = new AccountDS();
            AccountDS.AccountTransactionRow newAccountTransaction = newAccDS.AccountTransaction.NewAccountTransactionRow();
            newAccountTransaction.account_id = account_id;
            // A zero amount dated now, with type 5, acts as the opening record for the new
            // account.
            newAccountTransaction.amount = 0m;
            newAccountTransaction.transaction_date = DateTime.Now;
            newAccountTransaction.payment_date = DateTime.Now;
            newAccountTransaction.transaction_type = 5;
            // Gets a fresh Guid each time, so every call yields a distinct transaction id.
            newAccountTransaction.transaction_id = Guid.NewGuid();
            newAccountTransaction.date_created = DateTime.Now;
            newAccDS.AccountTransaction.AddAccountTransactionRow(newAccountTransaction);
            return newAccDS;
        }

        private void AddAccountTransaction(IDbConnection connection, IDbTransaction transUpdate, AccountDS accountDS)
        {
            StringBuilder queryText = new StringBuilder();
            queryText.Append("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, ");
            queryText.Append("transaction_date, date_created, amount, ");
            queryText.Append("category, subcategory, notes, ");
            queryText.Append("deptor_account_id, merge_id, docnum, ");
            queryText.Append("docdate, doctype, payer, ");
            queryText.Append("payment_date, payment_basing, author, ");
            queryText.Append("cur_claim_id, is_outcome_on_procedure, outcome_is_confirmed) ");
            queryText.Append("VALUES (@transaction_id, @account_id, @transaction_type, ");
            queryText.Append("@transaction_date, @date_created, @amount, @category, ");
            queryText.Append("@subcategory, @notes, @deptor_account_id, ");
            queryText.Append("@merge_id, @docnum, @docdate, ");
            queryText.Append("@doctype, @payer, @payment_date, ");
            queryText.Append("@payment_basing, @author, ");
            queryText.Append("@cur_claim_id, @is_outcome_on_procedure, @outcome_is_confirmed)");
            try
            {
                using (IDbCommand cmdINSERT1 = connection.CreateCommand())
                {
                    cmdINSERT1.CommandText = queryText.ToString();
                    cmdINSERT1.AddParameterWithoutValue("@transaction_id", DbType.Guid, 0, "transaction_id");
                    cmdINSERT1.AddParameterWithoutValue("@account_id", DbType.Guid, 0, "account_id");
                    cmdINSERT1.AddParameterWithoutValue("@transaction_type", DbType.Int32, 0, "transaction_type");
                    cmdINSERT1.AddParameterWithoutValue("@transaction_date", DbType.Date, 0, "transaction_date");
                    cmdINSERT1.AddParameterWithoutValue("@date_created", DbType.Date, 0, "date_created");
                    cmdINSERT1.AddParameterWithoutValue("@amount", DbType.Currency, 0, "amount");
                    cmdINSERT1.AddParameterWithoutValue("@category", DbType.String, 255, "category");
                    cmdINSERT1.AddParameterWithoutValue("@subcategory", DbType.String, 255, "subcategory");
                    cmdINSERT1.AddParameterWithoutValue("@notes", DbType.String, 0, "notes");
                    cmdINSERT1.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
                    cmdINSERT1.AddParameterWithoutValue("@merge_id", DbType.Guid, 0, "merge_id");
                    cmdINSERT1.AddParameterWithoutValue("@docnum", DbType.String, 255, "docnum");
                    cmdINSERT1.AddParameterWithoutValue("@docdate", DbType.Date, 0, "docdate");
                    cmdINSERT1.AddParameterWithoutValue("@doctype", DbType.String, 255, "doctype");
                    cmdINSERT1.AddParameterWithoutValue("@payer", DbType.String, 255, "payer");
                    cmdINSERT1.AddParameterWithoutValue("@payment_date", DbType.Date, 0, "payment_date");
                    cmdINSERT1.AddParameterWithoutValue("@payment_basing", DbType.String, 255, "payment_basing");
                    cmdINSERT1.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
                    cmdINSERT1.AddParameterWithoutValue("@cur_claim_id", DbType.Guid, 0, "cur_claim_id");
                    cmdINSERT1.AddParameterWithoutValue("@is_outcome_on_procedure", DbType.Boolean, 0, "is_outcome_on_procedure");
                    cmdINSERT1.AddParameterWithoutValue("@outcome_is_confirmed", DbType.Boolean, 0, "outcome_is_confirmed");
                    cmdINSERT1.Transaction = transUpdate;
                    IDbDataAdapter AdapterINSERT1 = connection.GetAdapter();
                    // Maps "Table" onto AccountTransaction, so Update inserts the rows from that
                    // table and ignores the dataset's Account table.
                    AdapterINSERT1.TableMappings.Add("Table", "AccountTransaction");
                    AdapterINSERT1.InsertCommand = cmdINSERT1;
                    AdapterINSERT1.Update(accountDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании денежной операции", ex);
            }
        }
    }
}
