/*
 * Keeps imported objects in an in-memory list as an IHome implementation. Each Add method creates
 * a blank object of its kind, appends it to Objects and returns it for the caller to fill.
 * Transactions are MockTransaction instances whose Commit calls back OnCommit. Clear empties the
 * list. Smart.Home uses one of these as its buffer, and ObjectItem.Delete removes items from it
 * through EconomicItems.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Common;

/* Данные классы нужны, чтобы временно хранить объекты при импорте
 */

namespace GALRIRIX.Economic.Objects.Mock
{
    public class Home : IHome
    {
        private ArrayList m_ArrayList = new ArrayList();
        private ArrayList m_Objects = new ArrayList();
        private IList m_AddedItems = new ArrayList();

        public virtual ITimeProvider TimeProvider
        {
            // A new SimpleTimeProvider is created on every read, so two reads never return the
            // same instance.
            get { return new SimpleTimeProvider(); }
        } 

        #region IHome Members

        /// <summary>
        /// Called from MockTransaction.Commit; it is virtual so a subclass can react when any
        /// transaction on this home is committed.
        /// </summary>
        public virtual void OnCommit()
        {
        }

        public IList AddedItems
        {
            get { return m_AddedItems; }
        }

        public void PreviewRow(PreviewRowBase row)
        {
        }

        public virtual void ChangeFields(IEconomicItem item)
        {
        }

        #endregion

        #region ICustomFields Members

        public IList CustomFields
        {
            get { return null; }
        }

        #region ICustomFieldsManipulation Members

        public ICustomField AddCustomField(IEconomicItem em, string name, string value)
        {
            return null;
        }

        #endregion

        #endregion
        
        /// <summary>
        /// Keeps a back-reference to the home that created it so Commit can reach OnCommit. Nested
        /// transactions from StartTransaction share the same home, so committing each of them calls
        /// OnCommit again.
        /// </summary>
        private class MockTransaction : ITransaction
        {

            private Home m_home;

            public MockTransaction(Home home)
            {
                m_home = home;
            }

            #region ITransaction Members

            public void Commit()
            {
                m_home.OnCommit();
            }

            public void Rollback()
            {
            }

            public System.Collections.IEnumerable Warnings
            {
                get { return null;}
            }
            
            public ITransaction StartTransaction()
            {
                return new MockTransaction(m_home);
            }

            #endregion
        }

        public Home()
        {
        }

        public IList Objects
        {
            get { return m_Objects; }
        }

        #region IHome Members

        /// <summary>
        /// EconomicItems and Objects return the same list instance, so a removal through one, as
        /// ObjectItem.Delete does, shows in the other.
        /// </summary>
        public IList EconomicItems
        {
            get { return Objects; }
        }

        public ITransaction StartTransaction()
        {
            return new MockTransaction(this);
        }

        #endregion
		
		
		#region Add...Item - creating transactions issues


		/// <summary>
		/// Each Add method appends the new object before the caller fills it, so the list holds an
		/// object with default field values until CopyTo runs on it.
		/// </summary>
		public IAccountTransaction AddIncome(ITransaction t)
		{
            Income income = new Income();
            Objects.Add(income);
            return income;
		}

		public IAccountTransaction AddOutcome(ITransaction t)
		{
            Outcome outcome = new Outcome();
            Objects.Add(outcome);            
            
            return outcome;
		}

		public IMassaObject AddMassaObject(ITransaction t)
		{   
            MassaObject obj = new MassaObject();
            Objects.Add(obj);
            return obj;
		}

		public IMassaCash AddMassaCash(ITransaction t)
		{   
            MassaCash obj = new MassaCash();
            Objects.Add(obj);
            return obj;
		}

		public IMassaNDS AddMassaNDS(ITransaction t)
		{   
            MassaNDS obj = new MassaNDS();
            Objects.Add(obj);
            return obj;
		}

		public IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t)
		{
            MassaDeptorsDebt obj = new MassaDeptorsDebt();
            Objects.Add(obj);
            return obj;
		}

		#endregion

        public static IObject FindDuplicate(IHome home, IObject em)
        {
            return null;
        }

        #region IHome Members

        public IEconomicItem FindDuplicate(IEconomicItem em)
        {
            return FindDuplicate(this, em as IObject);
        }

        #endregion

        /// <summary>
        /// Empties Objects only, leaving AddedItems as it is; Smart.Transaction.Rollback calls this
        /// on the buffer home to drop everything buffered.
        /// </summary>
        public void Clear()
        {
            m_Objects.Clear();
        }
    }
}
