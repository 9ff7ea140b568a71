/*
 * Panel for viewing and editing outcome transactions, built on the account transaction base. The
 * constructor creates the designer controls and maps them into ControlsInput, so the base's
 * loading, saving and validation work on them. On Load, the link labels are wired to handlers that
 * fill payer, category, subcategory and debtor account from virtual getters, which return
 * placeholders unless they are overridden. CurrentType reports Outcome.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Common.Controls;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    /// <summary>
    /// Вкладка просмотра/редактирования операций списания
    /// </summary>
    public partial class UCOutcome : UCAccountTransactionBase
    {
        public override Type CurrentType
        {
            get
            {
                return typeof(Outcome);
            }
        }

        public UCOutcome()
        {
            this.InitializeComponent();
            // Must be assigned before Load, since the base Load handler and resetValidation read
            // ControlsInput; note that txtTransactionDate fills the txtDateTransaction slot and
            // txtDocumentDate fills txtDateDocument.
            this.ControlsInput = new AccountTransactionListControls() { cmbAccountTarget = this.cmbAccountTarget, txtAmount = this.txtAmount, txtBasePayment = this.txtBasePayment, txtCategory = this.txtCategory, txtDeptorAccount = this.txtDeptorAccount, txtDocumentType = this.txtDocumentType, txtDoumentNumber = this.txtDoumentNumber, txtNotes = this.txtNotes, txtPayer = this.txtPayer, txtDateTransaction = this.txtTransactionDate, txtSubcategory = this.txtSubcategory, txtDateDocument = this.txtDocumentDate };
            // Runs after the base class's own Load handler, since the base subscribed first in its
            // constructor.
            this.Load += new System.EventHandler(this.initControls);
        }


        // вызывается при загрузке формы
        void initControls(object sender, EventArgs e)
        {
            lnkPayer.Click += contact_paste;
            lnkCategory.Click += category_paste;
            lnkDeptorAccount.Click += account_paste;
            lnkSubcategory.Click += subcategory_past;
        }

        #region Редакторы значений - вставка из справочников

        void category_paste(object sender, EventArgs e)
        {
            txtCategory.Text = GetCategory();
        }

        void account_paste(object sender, EventArgs e)
        {
            object acc = GetDeptorAccount() ;
            // The object goes into Tag, because the base DataSave saves the Tag and not the text.
            txtDeptorAccount.Tag = acc;
            // A null account clears the displayed text.
            txtDeptorAccount.Text = acc == null ? string.Empty: acc.ToString(); 

        }
        void contact_paste(object sender, EventArgs e)
        {
            txtPayer.Text = GetPayment();
        }

        void subcategory_past(object sender, EventArgs e)
        {
            txtSubcategory.Text = GetSubcategory();
        }

        /// <summary>
        /// Placeholder subcategory returned unless a subclass overrides it.
        /// </summary>
        protected virtual String GetSubcategory()
        {
            return "Подкатегория";
        }

        #endregion

        #region Conclusion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null)) this.components.Dispose();
            base.Dispose(disposing);
        }
        #endregion
    }
}
