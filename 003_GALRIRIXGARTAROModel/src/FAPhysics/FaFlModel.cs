/*
 * Plain data holder that groups a manager, contacts, a procedure, a debtor, accounts, creditor
 * claims and item lists. It has no logic, so whoever fills it decides what each property holds.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.Model.FAPhysics
{
    public class FaFlModel
    {
        #region [ Свойства ]

        public bool highlightReplacement { get; set; }

        public GALRIRIX.GARTARO.Model.Base.ManagerModel Manager { get; set; }

        public GALRIRIX.GARTARO.Model.Base.ContactModel Contacts { get; set; }

        public GALRIRIX.GARTARO.Model.Base.ManProcModel ManProc { get; set; }

        public GALRIRIX.GARTARO.Model.Base.DebtorModel Debtor { get; set; }

        public List<GALRIRIX.GARTARO.Model.Base.AccountsModel> Accounts { get; set; }

        /// <summary>
        /// PersonalItems and Assembly are typed as object, so any value can be stored here and
        /// readers must cast it themselves.
        /// </summary>
        public object PersonalItems { get; set; }

        public object Assembly { get; set; }

        public List<CreditorClaimFafLmodel> Creditors { get; set; }

        public List<GALRIRIX.GARTARO.Model.Base.ItemsListModel> ItemsListModel { get; set; }

        #endregion
    }
}
