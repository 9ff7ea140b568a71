/*
 * Holds the fields of one account transaction as plain get/set properties over private fields, and
 * copies them onto another IAccountTransaction. The class is abstract. Income and Outcome subclass
 * it only to report their own Type. Importers compare that Type to pick the matching Add method on
 * a home, and CopyTo then moves the buffered values onto the created record.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Common;

// Транзакции

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    public abstract class AccountTransaction : Mock.ObjectItem, IAccountTransaction
    {
        /// <summary>
        /// Reports the abstract base type. Each shown subclass overrides this, because importers
        /// test item.Type == typeof(Income) by exact equality, not by inheritance.
        /// </summary>
        public override Type Type
        {
            get { return typeof(AccountTransaction); }
        }

        public AccountTransaction()
        {
        }

        /// <summary>
        /// Copies every field, Note included, so a note read into the buffered record (the import
        /// wizard's notes column) is carried to the target. Field references such as Account and DeptorAccount
        /// are assigned, not cloned, so both records share those objects.
        /// </summary>
        public void CopyTo(IAccountTransaction at)
        {
            // Each line sets one independent property, so order does not matter. Every property
            // this class declares is copied, so a new property needs its own line here or the
            // target keeps its default value.
            at.DoumentNumber = this.DoumentNumber;
            at.Contact = this.Contact;
            at.DocumentType = this.DocumentType;
            // Amount is a double and is copied as-is; no rounding to currency units happens here.
            at.Amount = this.Amount;
            at.DateDocument = this.DateDocument;
            at.DateTransaction = this.DateTransaction;
            at.BasePayment = this.BasePayment;
            at.Category = this.Category;
            at.SubCategory = this.SubCategory;
            at.Note = this.Note;
            at.DeptorAccount = this.DeptorAccount;
            at.Account = this.Account;
        }

        #region IAccountTransaction Members

        #region m_DoumentNumber issues

        public string DoumentNumber
        {
            get { return m_DoumentNumber; }
            set { m_DoumentNumber = value; }
        }

        /// <summary>
        /// Backing fields start at their defaults: strings are null, Amount is 0 and the dates are
        /// DateTime.MinValue. A record that no one fills passes those values on through CopyTo.
        /// </summary>
        private string m_DoumentNumber;

        #endregion

        #region m_Contact issues

        public string Contact
        {
            get { return m_Contact; }
            set { m_Contact = value; }
        }

        private string m_Contact;

        #endregion

        #region m_DocumentType issues

        public string DocumentType
        {
            get { return m_DocumentType; }
            set { m_DocumentType = value; }
        }

        private string m_DocumentType;

        #endregion

        #region m_Amount issues

        public double Amount
        {
            get { return m_Amount; }
            set { m_Amount = value; }
        }

        private double m_Amount;

        #endregion

        #region m_DateDocument issues

        public DateTime DateDocument
        {
            get { return m_DateDocument; }
            set { m_DateDocument = value; }
        }

        private DateTime m_DateDocument;

        #endregion

        #region m_DateTransaction issues

        public DateTime DateTransaction
        {
            get { return m_DateTransaction; }
            set { m_DateTransaction = value; }
        }

        private DateTime m_DateTransaction;

        #endregion

        #region m_BasePayment issues

        public string BasePayment
        {
            get { return m_BasePayment; }
            set { m_BasePayment = value; }
        }

        private string m_BasePayment;

        #endregion

        #region m_Category issues

        public string Category
        {
            get { return m_Category; }
            set { m_Category = value; }
        }

        private string m_Category;

        #endregion

        #region m_SubCategory issues

        public string SubCategory
        {
            get { return m_SubCategory; }
            set { m_SubCategory = value; }
        }

        private string m_SubCategory;

        #endregion

        #region m_Account issues

        /// <summary>
        /// Account is typed UIParameter, while DeptorAccount is a plain object, so any kind of
        /// value set into DeptorAccount passes through CopyTo unchecked.
        /// </summary>
        public UIParameter Account
        {
            get { return m_Account; }
            set { m_Account = value; }
        }
        private UIParameter m_Account;

        #endregion

        #region m_DeptorAccount issues

        public object DeptorAccount
        {
            get { return m_DeptorAccount; }
            set { m_DeptorAccount = value; }
        }
        private object m_DeptorAccount;

        #endregion

        #endregion
    }
}
