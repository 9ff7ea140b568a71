/*
 * Shared base of the imported object kinds; it holds a Note that starts as an empty string, an
 * optional owning home and the abstract Type that importers switch on. Delete removes the item
 * from its home's EconomicItems only when that home is a Mock.Home; otherwise it does nothing.
 */
using System;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Objects.Mock
{
	public abstract class ObjectItem: IObject
	{
        private IHome m_Home;

        public abstract Type Type
        {
            get;
        }

        public ObjectItem()
		{
		}

        public ObjectItem(IHome home)
        {
            m_Home = home;
        }

        private string m_Note = "";

        public string Note
        {
            get { return m_Note; }
            set { m_Note = value; }
        }

        #region IEditable Members

        public virtual void StartEdit(ITransaction t)
        {
        }

        #endregion

        #region IDeleteable Members

        public virtual void Delete(ITransaction t)
        {
            Home home = m_Home as Home;
            if (home != null)
                home.EconomicItems.Remove(this);
        }

        #endregion
    }
}
