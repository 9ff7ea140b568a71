/*
 * Builds one object from a manager procedure that combines debtor, manager and procedure
 * information. The constructor stores only the procedure ID. GetContent looks up the procedure
 * record, copies its debtor and manager IDs into DebtorID and ManagerID, and then calls the three
 * helpers. The helpers read those properties, so the IDs must be set before they run.
 */
using System;
using GALRIRIX.GARTARO.Model.Assembly.Interfaces;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.Model.Assembly.JsonFactory
{
    public class ContentCollector: IContentCollector
    {
        private Guid debtorID;

        public Guid DebtorID
        {
            get
            {
                return debtorID;
            }
            set
            {
                debtorID = value;
            }
        }
        private Guid managerID;

        public Guid ManagerID
        {
            get
            {
                return managerID;
            }
            set
            {
                managerID = value;
            }
        }
        private Guid managerProcedureID;

        public Guid ManagerProcedureID
        {
            get
            {
                return managerProcedureID;
            }
            set
            {
                managerProcedureID = value;
            }
        }

        /// <summary>
        /// DebtorID and ManagerID keep their default values until GetContent assigns them.
        /// </summary>
        public ContentCollector(Guid managerProcedureID)
        {
            ManagerProcedureID = managerProcedureID;
        }
        #region IContentCollector Members

        public object GetContent()
        {
            // Reads the first row of the procedure lookup, and the next line repeats the same
            // lookup to get the manager ID.
            DebtorID = ManagerProcedureBO.GetByManProcId(ManagerProcedureID, null).ManagerProcedure[0].deptor_id;
            ManagerID = ManagerProcedureBO.GetByManProcId(ManagerProcedureID, null).ManagerProcedure[0].manager_id; 
            // Returns an anonymous object with Debtor, Manager and Assembly members, built by the
            // helpers below in that order.
            return new {
                Debtor = getDebtorInfo(),
                Manager = getManagerInfo(),
                Assembly = getAssemblyInfo()
            };
        }

        /// <summary>
        /// Relies on ManagerID having been set by GetContent, so calling it before then queries
        /// with the default ID.
        /// </summary>
        private object getManagerInfo()
        {
            return ManagerBO.GetManagerInfo(ManagerID);

        }
        private object getDebtorInfo()
        {
            return DeptorBO.GetDebtorInfo(DebtorID);
        }

        private object getAssemblyInfo()
        {
            return ManagerProcedureBO.GetManagerProcedureInfo(ManagerProcedureID);
        }
        #endregion
       
    }
}
