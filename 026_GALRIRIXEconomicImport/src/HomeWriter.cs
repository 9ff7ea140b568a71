/*
 * Stages imported items in a buffer home and later writes them to the original home. HomeWriter
 * exposes the buffer's item list and delegates duplicate search, custom fields and the time
 * provider to the original home. TransactionWriter.Commit checks the buffered items, then drains
 * the buffer. It adds each item through one transaction on the original home, started on the first
 * item, and merges the checker's warnings with the transaction's warnings.
 */
using System;
using System.Collections;

using GALRIRIX.BLL;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Import
{
    public abstract class HomeWriter : IHomeBase, IHome, ICustomFields, ICustomFieldsManipulation
    {
        public IHomeBase buffer_home;
        public IHomeBase original_home;
        public HomeWriter(IHomeBase original_home, IHomeBase buffer_home) : this(original_home, buffer_home, null) { }
        public IChecker checker;

        public HomeWriter(IHomeBase original_home, IHomeBase buffer_home, IChecker checker)
        {
            this.original_home = original_home;
            this.buffer_home = buffer_home;
            this.checker = checker;
        }
        public abstract ITransaction StartTransaction();

        IList _AddedItems = new ArrayList();
        public IList AddedItems { get { return _AddedItems; } }
        public bool CheckForDuplicates = true;
        IList _CustomFields = new ArrayList();
        public IList CustomFields { get { return _CustomFields; } }
        public virtual ICustomField AddCustomField(IEconomicItem em,
            string name, string value)
        {
            return original_home.AddCustomField(em, name, value);
        }
        /// <summary>
        /// Items added during import land in the buffer, not in the original home.
        /// </summary>
        public IList EconomicItems { get { return buffer_home.EconomicItems; } }
        public IEconomicItem FindDuplicate(IEconomicItem em)
        {
            return original_home.FindDuplicate(em);
        }

        public void PreviewRow(PreviewRowBase row) { }
        public void ChangeFields(IEconomicItem item) { }

        public ITimeProvider TimeProvider { get { return original_home.TimeProvider; } }

    }
    
    public abstract class TransactionWriter : ITransaction
    {
        /// <summary>
        /// One exception object is created per writer and refilled before each throw.
        /// </summary>
        protected DuplicatedEconomicItemException already_exist_exception = new DuplicatedEconomicItemException();

        protected HomeWriter home;

        public TransactionWriter(HomeWriter home)
        {
            this.home = home;
        }
        public ITransaction StartTransaction() { return null; }
        public void Commit()
        {
            IList buffer = home.buffer_home.EconomicItems;
            ArrayList all_warnings = null;
            // all_warnings starts null and is passed by ref, so the checker can supply the list;
            // every buffered item is checked before any item is written.
            if (home.checker != null)
            {
                foreach (IEconomicItem em in buffer)
                {
                    home.checker.Check(em, ref all_warnings);
                }
            }

            ITransaction tran = null;

            // Each item is removed before CheckAddItem, so a duplicate exits Commit with only the
            // unprocessed items left: with three items where the second is a duplicate, the first
            // is added and then rolled back, and the third stays buffered.
            while (buffer.Count > 0)
            {
                IEconomicItem item = (IEconomicItem)buffer[0];
                buffer.RemoveAt(0);
                CheckAddItem(item, ref tran);
            }
            Rollback();

            // tran stays null for an empty buffer, which leaves warnings unchanged; otherwise the
            // checker's warnings come first and the transaction's warnings follow.
            if (tran != null)
            {
                tran.Commit();
                IEnumerable warnings = tran.Warnings;
                if (all_warnings != null)
                {
                    if (warnings != null)
                    {
                        foreach (object w in warnings)
                        {
                            all_warnings.Add(w);
                        }
                    }
                    this.warnings = all_warnings;
                }
                else
                {
                    this.warnings = warnings;
                }
            }
        }

        protected IEnumerable warnings;
        public IEnumerable Warnings { get { return warnings; } }
        public abstract void Rollback();

        // анализирует объект и добавляет его в транзакцию t
        protected void CheckAddItem(IEconomicItem em, ref ITransaction t)
        {
            // With CheckForDuplicates off, every item goes straight in.
            IEconomicItem em_dup = (!home.CheckForDuplicates) ? null : home.FindDuplicate(em);

            if (em_dup != null)
            {
                already_exist_exception.m_NewItem = em;
                already_exist_exception.m_OldItem = em_dup;
                if (t != null) t.Rollback();
                throw already_exist_exception;
            }

            // The first item starts the transaction; later items reuse it through the ref
            // parameter.
            if (t == null) t = home.original_home.StartTransaction();

            AddItem(em, ref t);
        }
        protected abstract void AddItem(IEconomicItem em, ref ITransaction t);

        /// <summary>
        /// Re-creates each custom field through home.AddCustomField and replaces the list contents
        /// with the returned objects in the same order; results are collected first so the list is
        /// not changed while it is enumerated. A null argument does nothing.
        /// </summary>
        public static void PrepareCustomFields(ICustomFields emWithCustomFields, IHomeBase home)
        {
            if (emWithCustomFields != null)
            {
                IList old_cfields = new ArrayList();
                foreach (ICustomField cfield in emWithCustomFields.CustomFields)
                    old_cfields.Add(home.AddCustomField(
                        emWithCustomFields as IEconomicItem, cfield.Name, cfield.Value));
                emWithCustomFields.CustomFields.Clear();
                foreach (ICustomField c in old_cfields)
                    emWithCustomFields.CustomFields.Add(c);
            }
        }
    }
}
