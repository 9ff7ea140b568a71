/*
 * Writes items buffered in Smart.Home onto its original home as the base TransactionWriter adds
 * each item. AddItem picks a branch by the item's reported Type and creates a matching record on
 * the original home within the given transaction. It copies the buffered values onto that record,
 * lets the original home adjust fields, prepares custom fields and lists the record in the Smart
 * home's AddedItems. Rollback discards the buffer's contents.
 */
using System;
using System.Collections.Generic;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;
using GALRIRIX.BLL;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Smart
{
	class Transaction: TransactionWriter
    {
        protected GALRIRIX.Economic.Objects.Smart.Home Home
        {
            get { return home as GALRIRIX.Economic.Objects.Smart.Home; }
        }
        
		public Transaction (GALRIRIX.Economic.Objects.Smart.Home home) : base(home)
        {
		}

		/// <summary>
		/// Within each branch CopyTo runs first, so ChangeFields and PrepareCustomFields see the
		/// copied values rather than defaults. An item whose Type matches no branch is skipped
		/// without error.
		/// </summary>
		protected override void AddItem(IEconomicItem em, ref GALRIRIX.BLL.ITransaction t)
		{
			if (em.Type == typeof(Income))
			{
				GALRIRIX.Economic.Objects.IAccountTransaction tr = Home.OriginalHome.AddIncome(t);
				(em as Income).CopyTo(tr);
				Home.OriginalHome.ChangeFields(tr);
                // The record is passed as ICustomFields, which is null when the record does not
                // implement that interface.
                PrepareCustomFields(tr as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                // home is the base's field holding the Smart home, not the original home, so the
                // record is listed on the Smart wrapper's AddedItems.
                home.AddedItems.Add(tr);
			}
			else if (em.Type == typeof (Outcome))
			{
				GALRIRIX.Economic.Objects.IAccountTransaction tr = Home.OriginalHome.AddOutcome(t);
				(em as Outcome).CopyTo(tr);
				Home.OriginalHome.ChangeFields(tr);
                PrepareCustomFields(tr as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                home.AddedItems.Add(tr);
			}
			else if (em.Type == typeof (MassaObject)) 
			{
				GALRIRIX.Economic.Objects.IMassaObject obj = Home.OriginalHome.AddMassaObject(t);
				(em as MassaObject).CopyTo(obj);
				Home.OriginalHome.ChangeFields(obj);
                PrepareCustomFields(obj as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                home.AddedItems.Add(obj);
			}
			else if (em.Type == typeof (MassaCash))
			{
				GALRIRIX.Economic.Objects.IMassaCash obj = Home.OriginalHome.AddMassaCash(t);
				(em as MassaCash).CopyTo(obj);
				Home.OriginalHome.ChangeFields(obj);
                PrepareCustomFields(obj as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                home.AddedItems.Add(obj);
			}
			else if (em.Type == typeof (MassaNDS))
			{
				GALRIRIX.Economic.Objects.IMassaNDS obj = Home.OriginalHome.AddMassaNDS(t);
				(em as MassaNDS).CopyTo(obj);
				Home.OriginalHome.ChangeFields(obj);
                PrepareCustomFields(obj as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                home.AddedItems.Add(obj);
            }
			else if (em.Type == typeof (MassaDeptorsDebt))
			{
				GALRIRIX.Economic.Objects.IMassaDeptorsDebt obj = Home.OriginalHome.AddMassaDeptorsDebt(t);
				(em as MassaDeptorsDebt).CopyTo(obj);
				Home.OriginalHome.ChangeFields(obj);
                PrepareCustomFields(obj as GALRIRIX.Economic.Import.ICustomFields, Home.OriginalHome);
                home.AddedItems.Add(obj);
			}

		}

        /// <summary>
        /// Empties the buffer home's Objects list so nothing buffered remains to be written.
        /// </summary>
        public override void Rollback()
        {
            Home.BufferHome.Clear();
        }

    }
}
