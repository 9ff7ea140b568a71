/*
 * Removes control characters from the text columns of CreditorRegistry and CreditorClaim. Update
 * stores the connection and transaction in fields. UpdateCreditorClaim then loads both tables in
 * full into one CreditorRegistryDS through data adapters. UpdateCreditorRegistryDS cleans the
 * values in memory and, if any row changed, writes the modified rows back with hand-built UPDATE
 * commands. Every read and write runs in the caller's transaction, and failures surface as
 * BOException. The static entry point acts only when the database version is exactly 3.240 with no
 * build part.
 */
using System;
using System.Data;
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate.CreditorClaimUpdate
{
    public class CreditorClaimUpdate32301to3240
    {
        readonly ILog _logger = LogManager.GetLogger(typeof(CreditorClaimUpdate32301to3240));

        /// <summary>
        /// Set by Update and used by every later method; calling UpdateCreditorClaim or
        /// UpdateCreditorRegistryDS on a fresh instance without Update leaves these null.
        /// </summary>
        private IDbConnection _conn;
        private IDbTransaction _dbTransaction;

        public static void UpdateCreditorClaimTo3240(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // Build is -1 when only major and minor were given, so this matches 3.240 but not
            // 3.240.0.
            if (versionDB.Major == 3 && versionDB.Minor == 240 && versionDB.Build < 0)
            {
                var update = new CreditorClaimUpdate32301to3240();
                update.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _logger.InfoFormat("Начало обновления требований кредиторов версии 3.230.1 -- 3.240");

            _conn = connection;
            _dbTransaction = updateTrans;

            UpdateCreditorClaim();

            _logger.InfoFormat("Закончили обновление требований кредиторов версии 3.230.1 -- 3.240");
        }

        public void UpdateCreditorClaim()
        {
            try
            {
                // Both tables go into the same typed dataset, so a single HasChanges check covers
                // them.
                CreditorRegistryDS registryTable = new CreditorRegistryDS();
                
                FillCreditorRegistryTable(registryTable);
                FillCreditorClaimTable(registryTable);

                this.UpdateCreditorRegistryDS(registryTable);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при обновлении требований кредиторов до версии 3.24",ex);
            }
        }

        public void UpdateCreditorRegistryDS(CreditorRegistryDS ds)
        {
            foreach (CreditorRegistryDS.CreditorRegistryRow row in ds.CreditorRegistry.Rows)
            {
                // Null and empty values are skipped: the typed accessor throws on a null column,
                // and an empty string has nothing to clean.
                if (!row.IsnoteNull() && !string.IsNullOrEmpty(row.note))
                    row.note = StringUtils.GetStringWithoutControlChar(row.note);
                if (!row.Ismove_noteNull() && !string.IsNullOrEmpty(row.move_note))
                    row.move_note = StringUtils.GetStringWithoutControlChar(row.move_note);
            }

            foreach (CreditorRegistryDS.CreditorClaimRow row in ds.CreditorClaim.Rows)
            {
                if (!row.IscommitmentNull() && !string.IsNullOrEmpty(row.commitment))
                    row.commitment = StringUtils.GetStringWithoutControlChar(row.commitment);
                if (!row.IsclaimNull() && !string.IsNullOrEmpty(row.claim))
                    row.claim = StringUtils.GetStringWithoutControlChar(row.claim);
                if (!row.IsreasonNull() && !string.IsNullOrEmpty(row.reason))
                    row.reason = StringUtils.GetStringWithoutControlChar(row.reason);
                if (!row.IsnoteNull() && !string.IsNullOrEmpty(row.note))
                    row.note = StringUtils.GetStringWithoutControlChar(row.note);
                if (!row.Isexclude_reasonNull() && !string.IsNullOrEmpty(row.exclude_reason))
                    row.exclude_reason = StringUtils.GetStringWithoutControlChar(row.exclude_reason);

                row.is_archive = row.is_archive;
            }

            // Nothing is written when both tables are empty or when no row is in the Modified
            // state.
            if ((ds.CreditorRegistry.Count > 0 || ds.CreditorClaim.Count > 0) &&
                ds.HasChanges(DataRowState.Modified))
            {
                UpdateCreditorRegisty(ds);
                UpdateCreditorClaim(ds);
            }
        }

        private void FillCreditorRegistryTable(CreditorRegistryDS registryDs)
        {
            try
            {
                string sql = "SELECT * FROM CreditorRegistry";
                using (IDbCommand selectCommand = _conn.CreateCommand())
                {
                    selectCommand.Transaction = _dbTransaction;

                    selectCommand.CommandText = sql;

                    IDbDataAdapter adapter = _conn.GetAdapter();
                    // Maps the adapter's default source name "Table" to the typed table, so Fill
                    // loads into CreditorRegistry instead of creating a new table named Table.
                    adapter.TableMappings.Add("Table", "CreditorRegistry");
                    adapter.SelectCommand = selectCommand;
                    adapter.Fill(registryDs);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении данных о кредиторах", ex);
            }
        }
        
        private void FillCreditorClaimTable(CreditorRegistryDS registryDs)
        {
            try
            {
                string sql = "SELECT * FROM CreditorClaim";
                using (IDbCommand selectCommand = _conn.CreateCommand())
                {
                    selectCommand.Transaction = _dbTransaction;

                    selectCommand.CommandText = sql;

                    IDbDataAdapter adapter = _conn.GetAdapter();
                    // Same mapping as for the registry, pointing Fill at the CreditorClaim table.
                    adapter.TableMappings.Add("Table", "CreditorClaim");
                    adapter.SelectCommand = selectCommand;
                    adapter.Fill(registryDs);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении данных о требованиях кредиторов", ex);
            }
        }

        private void UpdateCreditorRegisty(CreditorRegistryDS registryDs)
        {
            try
            {
                IDbDataAdapter adapter = _conn.GetAdapter();
                // The mapping makes Update(DataSet) pick the CreditorRegistry table. Only rows in
                // the Modified state go through UpdateCommand, since no insert or delete command
                // is set.
                adapter.TableMappings.Add("Table", "CreditorRegistry");
                adapter.UpdateCommand = GetCommandUpdateCreditorRegisty();
                // The update command must join the caller's transaction, as the select commands
                // did.
                adapter.UpdateCommand.Transaction = _dbTransaction;
                adapter.Update(registryDs);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении списка кредиторов", ex);
            }
        }

        private void UpdateCreditorClaim(CreditorRegistryDS registryDs)
        {
            try
            {
                IDbDataAdapter adapter = _conn.GetAdapter();
                adapter.TableMappings.Add("Table", "CreditorClaim");
                adapter.UpdateCommand = GetCommandUpdateCreditorClaim();
                adapter.UpdateCommand.Transaction = _dbTransaction;
                adapter.Update(registryDs);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении списка требований", ex);
            }
        }

        /// <summary>
        /// The note column is quoted as an identifier: square brackets for FireBird connections and
        /// double quotes for all others.
        /// </summary>
        private string NoteFieldName => DB.GetConnectionType(_conn) == DB.DBConnectionType.FireBird ? "[note]" : "\"note\"";

        private IDbCommand GetCommandUpdateCreditorRegisty()
        {
            IDbCommand command = _conn.CreateCommand();
            command.CommandText = $"UPDATE CreditorRegistry SET {NoteFieldName} = @note, move_note = @move_note WHERE registry_id = @registry_id";

            // The last argument of each call names the dataset column the parameter corresponds
            // to; registry_id in the WHERE clause picks the row.
            command.AddParameterWithoutValue("@note", DbType.String, 255, "note");
            command.AddParameterWithoutValue("@move_note", DbType.String, 255, "move_note");
            command.AddParameterWithoutValue("@registry_id", DbType.Guid, 0, "registry_id");

            return command;
        }

        private IDbCommand GetCommandUpdateCreditorClaim()
        {
            IDbCommand command = _conn.CreateCommand();
            command.CommandText = 
                $"UPDATE CreditorClaim SET commitment = @commitment, claim = @claim, reason = @reason, {NoteFieldName} = @note, exclude_reason = @exclude_reason " +
                $"WHERE claim_id = @claim_id";

            // Parameters are added in the same order as the placeholders in CommandText, which
            // matters for providers that bind parameters by position.
            command.AddParameterWithoutValue("@commitment", DbType.String, 255, "commitment");
            command.AddParameterWithoutValue("@claim", DbType.String, 0, "claim");
            command.AddParameterWithoutValue("@reason", DbType.String, 0, "reason");
            command.AddParameterWithoutValue("@note", DbType.String, 0, "note");
            command.AddParameterWithoutValue("@exclude_reason", DbType.String, 255, "exclude_reason");
            command.AddParameterWithoutValue("@claim_id", DbType.Guid, 0, "claim_id");

            return command;
        }
    }
}
