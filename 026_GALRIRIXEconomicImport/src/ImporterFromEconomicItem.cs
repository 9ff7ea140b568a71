/*
 * Imports a given sequence of economic items. The subclass's AddedItem turns each source item into
 * an added item with its own transaction, and Do commits that transaction, counts the successes
 * and reports progress. A duplicate found at commit is rolled back, reported as a warning and
 * registered with ImporterResolve as a conflict; the run goes on unless ProcessWarning_DoStop
 * returns true.
 */
using System.Collections;

using GALRIRIX.Common;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
    public abstract class ImporterFromEconomicItem : AbstractImporterBase
    {
        protected IEnumerable m_ImportSource;
        /// <summary>
        /// The expected number of items, used as the progress total; it is taken as given, not
        /// counted from the source.
        /// </summary>
        protected int m_Count;
        public ImporterFromEconomicItem(IImporterResolve importer_resolve , IEnumerable source, int count)
            : base(importer_resolve)
        {
            m_ImportSource = source;
            m_Count = count;
        }
        public override void Do() 
        {
            ProcessProgress_Start(m_Count, 
                CreateStartMessage(m_Count));

            // i counts the items AddedItem accepted, num the position of every source item, and
            // add_count the successful commits.
            int add_count = 0;
            int i = 0;
            int num = 0;

            foreach (IEconomicItem item in m_ImportSource)
            {
                GALRIRIX.BLL.ITransaction t = null;

                string name_item;
                IEconomicItem added_item = AddedItem(item, out t, out name_item);
                // A null result skips the item with no commit and no message, though num still
                // advances.
                if (added_item != null)
                {
                    ++i;
                    // A stop request returns at once, so no finish message is sent.
                    if (CommitAddItem_DoStop(name_item, t, num, ref add_count)) return;
                }
                num++;
            }
            ProcessProgress_Finish(m_Count, 
                m_Count, CreateFinishMessage(i, add_count));

        }
        protected override IMessageBuilder CreateStartMessage(long length)
        {
            return new StartMessageBuilder(length);
        }
        private IMessageBuilder CreateInfoMessage(string name_item, int i)
        {
            return new InfoMessageBuilder(name_item, i);
        }
        private IMessageBuilder CreateTransactionWarningsMessage(string name_item, int i, IEnumerable warnings)
        {
            return new TransactionWarningsMessageBuilder(name_item , i, warnings );
        }
        private IMessageBuilder CreateAlreadyExistsMessage(string name_item, int i)
        {
            return new AlreadyExistsMessageBuilder(name_item, i);
        }

        protected bool CommitAddItem_DoStop(string name_item , ITransaction t , int i , ref int add_count)
        {
            try
            {
                t.Commit();
                ++add_count;
                IEnumerable warnings = t.Warnings;
                // The message builders show position i 1-based.
                if (warnings == null) return ProcessProgress_DoStop(m_Count, i, CreateInfoMessage(name_item, i));
                else return ProcessWarning_DoStop(m_Count, i, CreateTransactionWarningsMessage(name_item, i, warnings));
            }
            catch (DuplicatedEconomicItemException dup_ex)
            {
                bool do_stop = ProcessWarning_DoStop(m_Count, i, CreateAlreadyExistsMessage(name_item, i));

                // The warning is reported before the rollback, and the stop decision is returned
                // after the conflict is registered.
                t.Rollback();
                ImporterResolve.SafeRegisterConflict(dup_ex);
                return do_stop;
            }
        }

        protected abstract IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction , out string name);
    }
}
