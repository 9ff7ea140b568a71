/*
 * Carries the incoming item and the stored item it duplicates; TransactionWriter reuses one
 * instance, so both properties are overwritten on each throw.
 */
using System;

namespace GALRIRIX.Economic.Import
{
    public class DuplicatedEconomicItemException : Exception
    {
        private IEconomicItem m_New_item;
        public IEconomicItem m_NewItem
        {
            get { return m_New_item; }
            set { m_New_item = value; }
        }
        private IEconomicItem m_Old_item;
        public IEconomicItem m_OldItem
        {
            get { return m_Old_item; }
            set { m_Old_item = value; }
        }
    }
}
