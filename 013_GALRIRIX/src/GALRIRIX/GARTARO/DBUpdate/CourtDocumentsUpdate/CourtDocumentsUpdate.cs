/*
 * Removes court document rows whose manproc_id has no matching ManagerProcedure row, then adds a
 * foreign key from CourtDocuments.manproc_id to ManagerProcedure with cascading update and delete.
 * Update is the only entry point. The cleanup has to come first, because the ALTER TABLE cannot
 * succeed while orphan rows remain.
 */
using System.Data;
using log4net;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate.CourtDocumentsUpdate
{
    public class CourtDocumentsUpdate
    {
        ILog _logger = LogManager.GetLogger(typeof(CourtDocumentsUpdate));

        public void Update(IDbConnection connection)
        {
            this.AddForeginKey(connection);
        }

        private void AddForeginKey(IDbConnection connection)
        {
            _logger.InfoFormat("Start update CourtDocuments version 3.100.1 -- 3.100.2");
            ManagerProcedureDS manProcTable = ManagerProcedureBO.GetAll();
            CourtDocumentsDS courtDocumentsTable = CourtDocumentsBO.GetAll();

            // Holds every existing procedure id, so each court document needs only a hash lookup.
            // Example: with procedures A and B and documents pointing at A and C, only the
            // document pointing at C is deleted.
            var hashManager = new System.Collections.Generic.HashSet<System.Guid>();

            foreach (ManagerProcedureDS.ManagerProcedureRow row in manProcTable.ManagerProcedure)
            {
                if (!hashManager.Contains(row.manproc_id))
                {
                    hashManager.Add(row.manproc_id);
                }
            }

            foreach ( CourtDocumentsDS.CourtDocumentsRow row in courtDocumentsTable.CourtDocuments )
            {
                if (!hashManager.Contains(row.manproc_id))
                {
                    _logger.InfoFormat("Удаление судебного акта под id={0}", row.id);
                    CourtDocumentsBO.DeleteById(row.id);
                }
            }

            IDbCommand command = connection.CreateCommand();
            try
            {
                command.CommandText = "ALTER TABLE CourtDocuments ADD CONSTRAINT CourtDocuments_FK_ManagerProcedure " +
                                      "FOREIGN KEY (manproc_id) REFERENCES ManagerProcedure(manproc_id) ON UPDATE CASCADE ON DELETE CASCADE";
                // On PostgreSQL the constraint is made deferrable but is checked immediately by
                // default, so a transaction can postpone the check with SET CONSTRAINTS.
                if (DB.GetConnectionType(DB.g_Connection) == DB.DBConnectionType.PostgreSQL)
                {
                    command.CommandText = command.CommandText + " DEFERRABLE INITIALLY IMMEDIATE";
                }
                command.ExecuteNonQuery();
            }
            catch (System.Exception ex)
            {
                // A failure of the ALTER is rethrown as BOException, with the original error kept
                // as the inner exception.
                throw new BOException("Произошла ошибка при добавлении ключа-связки судебных актов и процедур", ex);
            }
            _logger.InfoFormat("End update CourtDocuments version 3.100.1 -- 3.100.2");
        }
    }
}
