/*
 * Loads every ManagerProcedure row through ManagerProcedureBO and passes each one to
 * UpdateProcedureRow, logging the step for versions 3.97.2 to 3.98.0.
 */
using log4net;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.ManagerProcedureUpdate
{
    public class ManagerProcedureUpdate
    {
        private readonly ILog _log = log4net.LogManager.GetLogger(typeof(ManagerProcedureUpdate));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Добавляем id текущего собрания кредиторов по дате в ManagerProcedureDS  {0}--{1}", "3.97.2", "3.98.0");

            // The cast selects the IDbConnection overload of GetAll for the null argument.
            var manageProcedureDs = ManagerProcedureBO.GetAll((IDbConnection)null);

            foreach (var managerProcedureRow in manageProcedureDs.ManagerProcedure)
            {
                UpdateProcedureRow(managerProcedureRow);
            }
        }

        private static void UpdateProcedureRow(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
        {
        }
    }
}
