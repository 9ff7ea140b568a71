/*
 * Imports already-built economic objects from a list or from another home's EconomicItems into a
 * target IHome. The base importer walks the source and calls AddedItem for each item. AddedItem
 * matches the item's reported Type, starts a transaction on the target home and asks the home for
 * a blank record of that kind. It then copies the item onto the record and hands back the record,
 * the transaction and a Russian label for the kind. ObjectsImporterResolve supplies the target
 * home to the base class.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Objects
{
    public class ImporterFromObjects : ImporterFromEconomicItem
    {
        /// <summary>
        /// The count passed on is the list's Count at the moment of construction.
        /// </summary>
        public ImporterFromObjects(IHome home, System.Collections.IList list)
            : this(home, list, list.Count)
    	{
    	}
        
        /// <summary>
        /// Reads the source home's EconomicItems twice, once for the sequence and once for its
        /// count; for Mock.Home both reads return the same Objects list.
        /// </summary>
        public ImporterFromObjects(IHome home, IHome home_src)
            : this(home, home_src.EconomicItems, home_src.EconomicItems.Count)
        {
        }
        
        
        public ImporterFromObjects(IHome home, System.Collections.IEnumerable source, int count)
            : base(new ObjectsImporterResolve(home), source, count)
        {
        }

        /// <summary>
        /// The checks compare the value of the item's Type property, not its runtime class, so each
        /// cast relies on the class reporting its own type. An item matching none of the six kinds
        /// returns null, with a null transaction and a null name.
        /// </summary>
        protected override IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
        {
            IEconomicItem res = null;
            transaction = null;
            name = null;
            if (item.Type == typeof(Income))
            {
                Income income = (Income)item;
                // A new transaction is started for each item and is returned without being
                // committed here.
                transaction = ImporterResolve.Home.StartTransaction();
                // The resolver stores Home as IHomeBase, so it is cast to IHome to reach
                // AddIncome. A resolver whose Home was set to a non-IHome object throws
                // InvalidCastException here.
                IAccountTransaction em = ((IHome)ImporterResolve.Home).AddIncome(transaction);
                income.CopyTo(em);
                res = em;
                name = "доход";
            } 
            else if (item.Type == typeof(Outcome))
            {
                Outcome outcome = (Outcome)item;
                transaction = ImporterResolve.Home.StartTransaction();
                IAccountTransaction em = ((IHome)ImporterResolve.Home).AddOutcome(transaction);
                outcome.CopyTo(em);
                res = em;
                name = "расход";
            }
            else if (item.Type == typeof(MassaObject))
            {
                MassaObject mobj = (MassaObject)item;
                transaction = ImporterResolve.Home.StartTransaction();
                IMassaObject em = ((IHome)ImporterResolve.Home).AddMassaObject(transaction);
                mobj.CopyTo(em);
                res = em;
                name = "объект км";
            }
            else if (item.Type == typeof(MassaCash))
            {
                MassaCash cash = (MassaCash)item;
                transaction = ImporterResolve.Home.StartTransaction();
                IMassaCash em = ((IHome)ImporterResolve.Home).AddMassaCash(transaction);
                cash.CopyTo(em);
                res = em;
                name = "денежные средства";
            }
            else if (item.Type == typeof(MassaNDS))
            {
                MassaNDS mndx = (MassaNDS)item;
                transaction = ImporterResolve.Home.StartTransaction();
                IMassaNDS em = ((IHome)ImporterResolve.Home).AddMassaNDS(transaction);
                mndx.CopyTo(em);
                res = em;
                name = "ндс";
            }
            else if (item.Type == typeof(MassaDeptorsDebt))
            {
                MassaDeptorsDebt deb = (MassaDeptorsDebt)item;
                transaction = ImporterResolve.Home.StartTransaction();
                IMassaDeptorsDebt em = ((IHome)ImporterResolve.Home).AddMassaDeptorsDebt(transaction);
                deb.CopyTo(em);
                res = em;
                name = "дебиторская задолженность";
            }
            return res;
        }
    }

    /// <summary>
    /// Holds the target home for the importer. Replacing it through the Home setter changes where
    /// AddedItem creates records.
    /// </summary>
    public class ObjectsImporterResolve : IImporterResolve
    {
        private IHomeBase m_Home;

        #region IImporterResolve Members

        public ArrayList m_Conflicts;

        public IHomeBase Home
        {
            get { return m_Home; }
            set { m_Home = value; }
        }

        public ObjectsImporterResolve(IHomeBase home)
        {
            m_Home = home;
        }

        public void SafeRegisterConflict(DuplicatedEconomicItemException de)
        {
        }

        #endregion

        #region IImporterResolve Members


        public void SafeUpdateMergeBasedOnNewConflict(GALRIRIX.BLL.ITransaction t, DuplicatedEconomicItemException de, IResolver resolver)
        {
            
        }

        #endregion
    }
}
