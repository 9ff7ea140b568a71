/*
 * Binds an account transaction to a set of text boxes and an account combo box that a derived
 * panel supplies through ControlsInput. DataLoad fills the fields, and DataSave writes them back.
 * Loading refills the combo from GetAccounts, putting the item's own account on top when it is not
 * in that list, and then selects the best match. Until the basis box counts as edited, changes to
 * document number, type or category rebuild the basis from those three values. Validation marks
 * live in _validator, which is recreated on every load and every Enabled change. ControlsInput
 * must be assigned before Load or any Enabled change, because both paths read it.
 */
using System.Windows.Forms;
using System;
using System.Linq;
using GALRIRIX.Common;
using GALRIRIX.Economic.Import;


namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    public class UCAccountTransactionBase:  PanelItem
    {
        /// <summary>
        /// Groups the controls the base reads and writes, so each derived panel can map its own
        /// designer fields onto one shape.
        /// </summary>
        public class AccountTransactionListControls
        {
            public TextBox txtAmount;
            public TextBox txtNotes;
            public TextBox txtDateDocument;
            public TextBox txtSubcategory;
            public TextBox txtDoumentNumber;
            public TextBox txtDocumentType;
            public TextBox txtPayer;
            public TextBox txtDateTransaction;
            public TextBox txtBasePayment;
            public TextBox txtCategory;
            public TextBox txtDeptorAccount;
            public ComboBox cmbAccountTarget;
        }

        /// <summary>
        /// Replaced by a new instance in resetValidation, so marks left from a previous item do not
        /// carry over.
        /// </summary>
        protected ValidationContext _validator;
        /// <summary>
        /// While true, autopaymentbase_changes leaves the basis box alone; set by base_click or by
        /// DataLoad when the item already has a basis.
        /// </summary>
        protected bool _is_edit_base_payment = false;

        protected AccountTransactionListControls ControlsInput;

        protected UCAccountTransactionBase()
        {
            // Subscribed in the base constructor, so this handler runs before any Load handler
            // that a derived constructor adds.
            Load += initControls;
            EnabledChanged += new EventHandler(UCAccountTransactionList_EnabledChanged);
        }

        private void UCAccountTransactionList_EnabledChanged(object sender, EventArgs e)
        {
            resetValidation();
        }

        void initControls(object sender, EventArgs e)
        {
            if (ControlsInput != null)
            {
                // A click or key press in the basis box counts as a manual edit and stops
                // auto-filling until the next DataLoad.
                ControlsInput.txtBasePayment.Click += base_click;
                ControlsInput.txtBasePayment.KeyDown += base_click;
                // These handlers are attached only at Load, so text set before Load never triggers
                // auto-filling.
                ControlsInput.txtDoumentNumber.TextChanged += autopaymentbase_changes;
                ControlsInput.txtDocumentType.TextChanged += autopaymentbase_changes;
                ControlsInput.txtCategory.TextChanged += autopaymentbase_changes;
            }
        }

        #region DataLoad и другие функции

        ///Загрузка данных элемента в контроллы
        /// @param item - объект-данных
        override
        public void DataLoad(IEconomicItem item)
        {
            if (item is IAccountTransaction)
            {
                // Items that are not IAccountTransaction are ignored, leaving the controls as they
                // were; DataSave below does the same.
                DataLoad(item as IAccountTransaction);
            }
        }

        ///Сохранение данных из контроллов в элемент
        /// @param item - объект-данных
        override
        public void DataSave(IEconomicItem item)
        {
            if (item is IAccountTransaction)
            {
                DataSave(item as IAccountTransaction);
            }
        }


        protected void DataLoad(IAccountTransaction item)
        {
            // Cleared first so the basis auto-fills while the fields load; the last line of this
            // method decides the final state.
            _is_edit_base_payment = false;
            resetValidation();

            ControlsInput.txtDateTransaction.Text = GetText(item.DateTransaction);
            ControlsInput.txtDateDocument.Text = GetText(item.DateDocument);
            ControlsInput.txtDoumentNumber.Text = GetText(item.DoumentNumber);
            ControlsInput.txtDocumentType.Text = GetText(item.DocumentType);
            ControlsInput.txtPayer.Text = GetText(item.Contact);
            ControlsInput.txtAmount.Text = GetText(item.Amount);
            ControlsInput.txtNotes.Text = GetText(item.Note);
            ControlsInput.txtCategory.Text = GetText(item.Category);
            ControlsInput.txtSubcategory.Text = GetText(item.SubCategory);
            // This follows number, type and category, so the stored basis replaces whatever their
            // TextChanged events may have auto-filled.
            ControlsInput.txtBasePayment.Text = GetText(item.BasePayment);
            ControlsInput.txtDeptorAccount.Text = GetText(item.DeptorAccount);
            // The Tag keeps the original object; DataSave reads the Tag back rather than the
            // displayed text.
            ControlsInput.txtDeptorAccount.Tag = item.DeptorAccount;

            // The order matters: the combo must be filled before GetAccount searches it and
            // SelectAccount selects from it.
            FillAccounts(item.Account);
            // Writes the matched combo entry back into the item, so loading can change
            // item.Account.
            item.Account = GetAccount(item.Account);
            SelectAccount(item.Account);
            // An item that arrives with a non-empty basis counts as manually edited, so later
            // changes to number, type or category will not overwrite it.
            _is_edit_base_payment = !String.IsNullOrEmpty(item.BasePayment);
        }

        ///Получение account, которая подходит данному item из уже существующих accounts
        protected UIParameter GetAccount(UIParameter account)
        {
            // The first combo entry is the fallback; it is null when the combo is empty.
            UIParameter firstItem = ControlsInput.cmbAccountTarget.Items.OfType<UIParameter>().FirstOrDefault();
            if (account == null) 
                return firstItem;
            // Succeeds when FillAccounts placed this account at the top of the list.
            if (ControlsInput.cmbAccountTarget.Items.Contains(account))
                return account;

            if (!string.IsNullOrEmpty(account.Name))
            {
                // Case-insensitive, so an account named "счет №1" matches the entry "Счет №1".
                UIParameter foundedAccount = ControlsInput.cmbAccountTarget.Items.OfType<UIParameter>().FirstOrDefault(p => p.Name.ToLower() == account.Name.ToLower());
                if (foundedAccount != null)
                    return foundedAccount;
            }
            return firstItem;            
        }

        ///Выбираем нужный Account в CmbBox
        protected void SelectAccount(UIParameter account)
        {
            if (account == null)
            {
                // When called from DataLoad, null arrives only when the combo is empty, so nothing
                // gets selected and ValidateControls flags the combo.
                SelectFirstAccount();
                return;
            }            
            ControlsInput.cmbAccountTarget.SelectedItem = account;
        }

        protected void DataSave(IAccountTransaction item)
        {
            item.DateTransaction = ParseDate(ControlsInput.txtDateTransaction.Text);
            item.DateDocument = ParseDate(ControlsInput.txtDateDocument.Text);
            item.DoumentNumber = ControlsInput.txtDoumentNumber.Text;
            item.DocumentType = ControlsInput.txtDocumentType.Text;
            item.Contact = ControlsInput.txtPayer.Text;
            item.Amount = ParseDouble(ControlsInput.txtAmount.Text);
            item.Category = ControlsInput.txtCategory.Text;
            item.SubCategory = ControlsInput.txtSubcategory.Text;
            item.BasePayment = ControlsInput.txtBasePayment.Text;
            item.Note = ControlsInput.txtNotes.Text;
            // The Tag is set only by DataLoad or by a derived panel's picker, so typing in this
            // box has no effect on the saved value.
            item.DeptorAccount = ControlsInput.txtDeptorAccount.Tag;
            
            // When nothing is selected, the item keeps the Account it already had.
            if (ControlsInput.cmbAccountTarget.SelectedItem is UIParameter)
                item.Account = (UIParameter)ControlsInput.cmbAccountTarget.SelectedItem;
        }

        ///Выбираем первый Account в CmbBox
        void SelectFirstAccount()
        {
            if (ControlsInput.cmbAccountTarget.Items.Count > 0)
            {
                ControlsInput.cmbAccountTarget.SelectedIndex = 0;
            }            
        }

        #endregion

        #region validation
        //Инициализируем контекст валидатора, задаем события
        void resetValidation()
        {
            // A fresh context drops all marks left over from earlier passes.
            _validator = new ValidationContext();
            _validator.Initialize();

            ControlsInput.txtDateDocument.TextChanged += ValidateControls;
            ControlsInput.txtDateTransaction.TextChanged += ValidateControls;
            ControlsInput.txtAmount.TextChanged += ValidateControls;
            // Runs once right away so the marks match the freshly loaded text without waiting for
            // an edit.
            ValidateControls(null, null);
        }
        ///Проверка полей - устанавливаем данные в контекст валидатора
        public void ValidateControls(object sender, EventArgs e)
        {
            // Each control is first marked valid and then rechecked, so a field corrected since
            // the last pass loses its old error.
            _validator.MarkValid(ControlsInput.txtDateDocument);
            _validator.ValidateRequired(ControlsInput.txtDateDocument);
            _validator.ValidateDate(ControlsInput.txtDateDocument);
            
            _validator.MarkValid(ControlsInput.txtDateTransaction);
            _validator.ValidateRequired(ControlsInput.txtDateTransaction);
            _validator.ValidateDate(ControlsInput.txtDateTransaction);
            
            _validator.MarkValid(ControlsInput.cmbAccountTarget);
            // This check runs only when ValidateControls runs, which is after date or amount edits
            // or a reset; changing the selection alone does not rerun it.
            if (ControlsInput.cmbAccountTarget.SelectedItem == null)
                _validator.MarkError(ControlsInput.cmbAccountTarget, "Нужно выбрать счет");
            _validator.MarkValid(ControlsInput.txtAmount);
            _validator.ValidateCurrency(ControlsInput.txtAmount);
        }

        #endregion

        #region проброс в storages

        void base_click(object sender, EventArgs e)
        {
            _is_edit_base_payment = true;
        }


        ///Добавляем Account в combobox
        protected void FillAccounts(UIParameter first_account)
        {
            // Clearing first stops repeated loads from piling up entries.
            ControlsInput.cmbAccountTarget.Items.Clear();

            UIParameter[] availableAccounts = GetAccounts();

            if (first_account != null)
            {
                // The account is added only when no available account shares its non-empty name
                // and none shares its non-null Id. For example, "Счет №3" against the defaults
                // gives the list [Счет №3, Счет №1, Счет №2], while "Счет №1" is not added again.
                if (availableAccounts.FirstOrDefault(a => !String.IsNullOrEmpty(a.Name) && a.Name == first_account.Name) == null &&
                    availableAccounts.FirstOrDefault(a => a.Id != null && a.Id == first_account.Id) == null)
                    ControlsInput.cmbAccountTarget.Items.Add(first_account); 
            }

            foreach (UIParameter account in availableAccounts)
                ControlsInput.cmbAccountTarget.Items.Add(account);
        }

        ///Получение счетов - реализуется дочерними классами
        public virtual UIParameter[] GetAccounts()
        {
            // Placeholder accounts used until a derived class overrides this method.
            return new UIParameter[] { 
                    new UIParameter("Счет №1"),
                    new UIParameter("Счет №2"),
                };
        }


        /// <summary>
        /// Default values returned by the picker handlers in derived panels; GetDeptorAccount
        /// returns an object because it ends up in the box's Tag.
        /// </summary>
        protected virtual String GetPayment()
        {
            return "Контрагент";
        }

        protected virtual String GetCategory()
        {
            return "Категория";
        }

        protected virtual object GetDeptorAccount()
        {
            return "Банковский счет";
        }

        /// При добавлении номера и типа документа, добавлять в поле "Основание" эти данные
        void autopaymentbase_changes(object sender, EventArgs e)
        {
            if (_is_edit_base_payment)
                return;
            // The whole basis is rebuilt from all three boxes on every change, replacing any
            // earlier text.
            ControlsInput.txtBasePayment.Text = GetAutoBasingInfo(ControlsInput.txtDoumentNumber.Text, ControlsInput.txtDocumentType.Text, ControlsInput.txtCategory.Text);
        }

        /// <summary>
        /// Builds the basis text. Number " 15 ", type "Счет" and category "Аренда" give "Счет №15,
        /// Аренда". An empty number drops the type, giving just "Аренда", and empty inputs give "".
        /// </summary>
        protected string GetAutoBasingInfo(string docnum, string doctype, string category)
        {
            
            string doc_info = "";
            if (docnum != null && docnum.Trim().Length > 0)
            {
                // The document type is used only when a number is present.
                if (doctype != null)
                    doc_info = doc_info + doctype.Trim() + " ";
                doc_info = doc_info + "№" + docnum.Trim();
            }

            if (category != null && category.Trim().Length > 0)
            {
                if (doc_info != string.Empty)
                    doc_info = doc_info + ", ";
                // The category is appended untrimmed, unlike the number and type.
                doc_info = doc_info + category;
            }
            return doc_info;
        }

        #endregion
    }
}
