/*
 * Edits one IMassaObject through text boxes, check boxes and combo boxes: DataLoad copies the
 * item's fields into the controls and DataSave parses them back into the item. On Load the group
 * list is filled and the handlers are wired up, and choosing a group rebuilds the subgroup list.
 * Init creates a fresh validation context, subscribes field edits to ValidateControls and
 * validates once. It runs after every DataLoad and on every EnabledChanged. The virtual GetGroups,
 * GetSubGroups and GetClaim supply the list data, so a subclass can replace the built-in sample
 * values.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Common;
using System.Collections.Generic;
using GALRIRIX.Common.Controls;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    public class UCMassaObject: PanelItem
    {
        /// <summary>
        /// Created anew by each Init call and used by ValidateControls, so ValidateControls must
        /// not run before Init has run once, because this field is null until then.
        /// </summary>
        protected ValidationContext _validator;

        /// <summary>
        /// Reports MassaObject whatever item was last passed to DataLoad.
        /// </summary>
        public override Type CurrentType
        {
            get { return typeof(MassaObject); }
        }

        public UCMassaObject()
        {
            InitializeComponent();
            // Load does the one-time list setup, while EnabledChanged reruns Init so validation
            // marks are refreshed when the panel is enabled or disabled.
            Load += new EventHandler(UCMassaObject_Load);
            EnabledChanged += new EventHandler(UCMassaObject_EnabledChanged);

        }

        void UCMassaObject_EnabledChanged(object sender, EventArgs e)
        {
            Init();
        }

        //инициализация контролов текущими значениями
        void UCMassaObject_Load(object sender, EventArgs e)
        {
            // The groups are added before the selection handler is attached, and the handler is
            // attached before InitDefaultValues. Selecting index 0 therefore fires
            // cmbGroup_SelectedValueChanged and fills the subgroups; in the reverse order the
            // subgroup list would stay empty until the user changed the group.
            cmbGroup.Items.AddRange(GetGroups());
            cmbGroup.SelectedValueChanged += new EventHandler(cmbGroup_SelectedValueChanged);
            lnkClaim.Click += new EventHandler(lnkClaim_Click);
            InitDefaultValues();
        }

        void lnkClaim_Click(object sender, EventArgs e)
        {
            // A null result clears both the text and the Tag. Otherwise the name is shown and the
            // object is kept in Tag, which DataSave writes to item.Claim.
            UIParameter claim = GetClaim();
            if (claim == null)
            {
                txtClaim.Clear();
                txtClaim.Tag = null;
            }
            else
            {
                txtClaim.Text = claim.Name;
                txtClaim.Tag = claim;
            }

        }

        void cmbGroup_SelectedValueChanged(object sender, EventArgs e)
        {
            // Clearing first keeps the subgroups of the previous group from accumulating; it also
            // drops any subgroup selection, so the subgroup has to be chosen again after every
            // group change.
            cmbSubGroup.Items.Clear();
            cmbSubGroup.Items.AddRange(GetSubGroups(cmbGroup.SelectedItem));
        }

        /// <summary> Загрузить данные в контролы из объекта движемого
        /// имущества должника и залога (если не null) </summary>
        /// <param name="item">объект ДИД</param>
        public override void DataLoad(IEconomicItem item)
        {
            // Items that do not implement IMassaObject are ignored and the controls keep whatever
            // they showed before.
            if (item is IMassaObject)
            {
                DataLoad(item as IMassaObject);
            }
        }

        /// <summary> Сохранить информацию из контролов в
        /// объект движимого имущества должника и залога (если не null) </summary>
        /// <param name="item">объект ДИД</param>
        public override void DataSave(IEconomicItem item)
        {
            if (item is IMassaObject)
            {
                DataSave(item as IMassaObject);
            }
        }

        /// <summary> Загрузить данные в контролы из объекта движемого
        /// имущества должника и залога (если не null) </summary>
        /// <param name="item">объект ДИД</param>
        protected void DataLoad(IMassaObject item)
        {
            txtNumber.Text = GetText(item.Number);
            txtName.Text = GetText(item.Name);
            txtInventoryNumber.Text = GetText(item.InventoryNumber);
            txtMadeYear.Text = GetText(item.MadeYear);
            txtQuantity.Text = GetText(item.Quantity);
            cmbQuantityUnit.Text = GetText(item.QuantityUnit);
            txtPriceBalance.Text = GetText(item.PriceBalance);
            txtPricePermanent.Text = GetText(item.PricePermanent);
            txtPriceEstimation.Text = GetText(item.PriceEstimation);
            txtWriteOffDate.Text = GetText(item.WriteOffDate);
            txtWriteOffReason.Text = GetText(item.WriteOffReason);
            chIsExclude.Checked = item.IsExclude;
            chIsAvailable.Checked = item.IsAvailable;
            chIsAtBalance.Checked = item.IsAtBalance;
            txtPriceSold.Text = GetText(item.PriceSold);
            txtSoldContractNumber.Text = GetText(item.SoldContractNumber);
            txtSoldDate.Text = GetText(item.SoldDate);
            txtNotes.Text = GetText(item.Note);
            //групповая часть
            if (item.Group != null && cmbGroup.Items.Contains(item.Group))
            {
                // Setting SelectedItem fires the group handler, which rebuilds cmbSubGroup, so
                // this has to happen before the subgroup check below.
                cmbGroup.SelectedItem = item.Group;
            }
            else
            {
                // A null or unknown group falls back to the first group instead of keeping the
                // previous selection; for example, "Группа 3" becomes "Группа 1", whose subgroups
                // are 1.1 and 1.2.
                InitDefaultValues();
            }
            // The check runs against the list just rebuilt for the selected group. With Group
            // "Группа 2" and SubGroup "Подгруппа 1.1", the subgroup is not among {"Подгруппа 2.1"}
            // and the selection is cleared to -1.
            if (item.SubGroup != null && cmbSubGroup.Items.Contains(item.SubGroup))
            {
                cmbSubGroup.SelectedItem = item.SubGroup;
            }
            else
            {
                cmbSubGroup.SelectedIndex = -1;
            }
            //залог
            if (item.Claim is UIParameter)
            {
                // Only a UIParameter is shown. Any other value, including null, clears the box and
                // the Tag, so a later DataSave writes null into item.Claim.
                txtClaim.Text = ((UIParameter)item.Claim).Name;
                txtClaim.Tag = item.Claim;
            }
            else
            {
                txtClaim.Clear();
                txtClaim.Tag = null;
            }

            // Runs after all fields are filled so the validation highlights match the loaded
            // values rather than the previous item's.
            Init();
        }

        /// <summary> Сохранить информацию из контролов в
        /// объект движимого имущества должника и залога (если не null) </summary>
        /// <param name="item">объект ДИД</param>
        protected void DataSave(IMassaObject item)
        {
            // Number and the four prices go through ParseInt and ParseDouble, while year, quantity
            // and the two dates use the OrNull variants, so those values may be stored as null.
            item.Number = ParseInt(txtNumber.Text);
            item.Name = txtName.Text;
            item.InventoryNumber = txtInventoryNumber.Text;
            item.MadeYear = ParseIntOrNull(txtMadeYear.Text);
            item.Quantity = ParseDoubleOrNull(txtQuantity.Text);
            item.QuantityUnit = cmbQuantityUnit.Text;
            item.PriceBalance = ParseDouble(txtPriceBalance.Text);
            item.PricePermanent = ParseDouble(txtPricePermanent.Text);
            item.PriceEstimation = ParseDouble(txtPriceEstimation.Text);
            item.WriteOffDate = ParseDateOrNull(txtWriteOffDate.Text);
            item.WriteOffReason = txtWriteOffReason.Text;
            item.IsExclude = chIsExclude.Checked;
            item.IsAvailable = chIsAvailable.Checked;
            item.IsAtBalance = chIsAtBalance.Checked;
            item.PriceSold = ParseDouble(txtPriceSold.Text);
            item.SoldContractNumber = txtSoldContractNumber.Text;
            item.SoldDate = ParseDateOrNull(txtSoldDate.Text);
            //групповая часть
            item.Group = cmbGroup.SelectedItem;
            // SelectedItem is null when nothing is selected, so an unmatched subgroup from
            // DataLoad is saved as null.
            item.SubGroup = cmbSubGroup.SelectedItem;
            //залог
            item.Claim = txtClaim.Tag;

            item.Note = txtNotes.Text;
        }

        /// <summary> Выбрать первое значение в группах и подгруппах </summary>
        private void InitDefaultValues()
        {
            // Guards the empty case, because setting SelectedIndex to 0 on a ComboBox with no
            // items throws ArgumentOutOfRangeException.
            if (cmbGroup.Items.Count > 0)
            {
                cmbGroup.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Returns the default sample groups; GetSubGroups must recognise the same values.
        /// </summary>
        protected virtual object[] GetGroups()
        {
            return new object[]{ "Группа 1", "Группа 2" };
        }

        /// <summary>
        /// Matching is done by ToString, so group objects of any type whose text matches work. Any
        /// other group yields an empty array, and a null argument would throw on ToString.
        /// </summary>
        protected virtual object[] GetSubGroups(object selected_group)
        {
            if (selected_group.ToString() == "Группа 1")
            {
                return new object[] { "Подгруппа 1.1", "Подгруппа 1.2" };
            }
            else if (selected_group.ToString() == "Группа 2")
            {
                return new object[] { "Подгруппа 2.1" };
            }
            else
            {
                return new object[] { };
            }
        }

        /// <summary>
        /// Returns a new parameter on every call, so each click stores a distinct object in
        /// txtClaim.Tag.
        /// </summary>
        protected virtual UIParameter GetClaim()
        {
            return new UIParameter("Залог №1");
        }

        /// <summary> Кеширование ссылок на объекты формы для валидации </summary>
        void Init()
        {
            _validator = new ValidationContext();
            _validator.Initialize();
            // Only the ten fields checked in ValidateControls are subscribed. Inventory number,
            // write-off reason, contract number and notes are never validated.
            txtNumber.TextChanged += new EventHandler(ValidateControls);
            txtName.TextChanged += new EventHandler(ValidateControls);
            txtMadeYear.TextChanged += new EventHandler(ValidateControls);
            txtWriteOffDate.TextChanged += new EventHandler(ValidateControls);
            txtSoldDate.TextChanged += new EventHandler(ValidateControls);
            txtQuantity.TextChanged += new EventHandler(ValidateControls);
            txtPriceBalance.TextChanged += new EventHandler(ValidateControls);
            txtPriceEstimation.TextChanged += new EventHandler(ValidateControls);
            txtPricePermanent.TextChanged += new EventHandler(ValidateControls);
            txtPriceSold.TextChanged += new EventHandler(ValidateControls);
            // The null sender and args run a full pass right away without waiting for a text
            // change.
            ValidateControls(null, null);
        }

        /// <summary> Подсветить значений о не правильном вводе информации </summary>
        public void ValidateControls(object sender, EventArgs e)
        {
            //валидация после изменения текстовой информации
            //валиция номера по ТС (INumbered)
            _validator.MarkValid(txtNumber);
            // Each field is first reset with MarkValid and only then checked, so a mark from an
            // earlier pass disappears once the text is corrected; that reset has to stay ahead of
            // the checks.
            _validator.ValidateInteger(txtNumber);
            _validator.ValidateRequired(txtNumber);
            //валидация наименования по ТС (INamed)
            _validator.MarkValid(txtName);
            _validator.ValidateRequired(txtName);
            //валидация года выпуска
            _validator.MarkValid(txtMadeYear);
            // The pattern accepts exactly four digits: "1999" passes, while "99" or "1999г" does
            // not.
            _validator.ValidateRegEx(txtMadeYear, @"^\d{4}$", "Введенное значение не является годом");
            //валидация даты списания
            _validator.MarkValid(txtWriteOffDate);
            _validator.ValidateDate(txtWriteOffDate);
            //валидация даты продажи
            _validator.MarkValid(txtSoldDate);
            _validator.ValidateDate(txtSoldDate);
            //валидация количество
            _validator.MarkValid(txtQuantity);
            // Quantity and all four prices are checked with the same bounds, 0 to double.MaxValue,
            // so in practice only the lower limit restricts them.
            _validator.ValidateCurrency(txtQuantity, 0, double.MaxValue);
            //валидация цены баланса
            _validator.MarkValid(txtPriceBalance);
            _validator.ValidateCurrency(txtPriceBalance, 0, double.MaxValue);
            //валидация оценочной стоимости
            _validator.MarkValid(txtPriceEstimation);
            _validator.ValidateCurrency(txtPriceEstimation, 0, double.MaxValue);
            //валидация перманентной цены (остаточной стоимости)
            _validator.MarkValid(txtPricePermanent);
            _validator.ValidateCurrency(txtPricePermanent, 0, double.MaxValue);
            //валидация цены продажи
            _validator.MarkValid(txtPriceSold);
            _validator.ValidateCurrency(txtPriceSold, 0, double.MaxValue);

        }

        #region Designer
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.ToolTip toolTip;
        internal Label Label4;
        internal Label Label9;
        internal Label Label8;
        internal TextBox txtPriceEstimation;
        internal TextBox txtWriteOffDate;
        private DatePicker dpWriteOffDate;
        internal Label Label3;
        internal TextBox txtInventoryNumber;
        internal TextBox txtName;
        internal TextBox txtNumber;
        internal Label Label6;
        internal TextBox txtNotes;
        internal Label label10;
        internal Label label5;
        internal TextBox txtPriceBalance;
        internal LinkLabel lnkClaim;
        internal TextBox txtMadeYear;
        internal TextBox txtQuantity;
        private ComboBox cmbQuantityUnit;
        internal Label label7;
        internal TextBox txtPricePermanent;
        internal Label label1;
        internal Label label2;
        internal Label label3;
        internal TextBox txtWriteOffReason;
        private CheckBox chIsExclude;
        private CheckBox chIsAvailable;
        private CheckBox chIsAtBalance;
        internal Label label11;
        internal TextBox txtClaim;
        internal Label label12;
        internal TextBox txtPriceSold;
        internal Label label13;
        internal TextBox txtSoldContractNumber;
        internal Label label14;
        internal TextBox txtSoldDate;
        private DatePicker dpSoldDate;
        private ComboBox cmbGroup;
        internal Label label15;
        internal Label label16;
        private ComboBox cmbSubGroup;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The claim link, its label and the claim text box are created hidden. The group and
        /// subgroup combos are DropDownList, so only list items can be chosen, while the unit combo
        /// accepts free text and DataSave stores that text as typed. Name allows 50 characters and
        /// each price 12.
        /// </summary>
        private void InitializeComponent()
        {
            dpWriteOffDate = new DatePicker();
            Label3 = new Label();
            txtInventoryNumber = new TextBox();
            txtWriteOffDate = new TextBox();
            Label9 = new Label();
            txtName = new TextBox();
            Label8 = new Label();
            txtNumber = new TextBox();
            Label6 = new Label();
            txtNotes = new TextBox();
            label10 = new Label();
            label5 = new Label();
            txtPriceBalance = new TextBox();
            Label4 = new Label();
            lnkClaim = new LinkLabel();
            txtMadeYear = new TextBox();
            txtQuantity = new TextBox();
            cmbQuantityUnit = new ComboBox();
            label1 = new Label();
            txtPriceEstimation = new TextBox();
            txtPricePermanent = new TextBox();
            label2 = new Label();
            label3 = new Label();
            label7 = new Label();
            txtWriteOffReason = new TextBox();
            chIsExclude = new CheckBox();
            chIsAvailable = new CheckBox();
            chIsAtBalance = new CheckBox();
            label11 = new Label();
            txtClaim = new TextBox();
            label12 = new Label();
            txtPriceSold = new TextBox();
            label13 = new Label();
            txtSoldContractNumber = new TextBox();
            label14 = new Label();
            txtSoldDate = new TextBox();
            dpSoldDate = new DatePicker();
            cmbGroup = new ComboBox();
            label15 = new Label();
            label16 = new Label();
            cmbSubGroup = new ComboBox();
            SuspendLayout();
            // 
            // dpWriteOffDate
            // 
            dpWriteOffDate.Location = new System.Drawing.Point(263, 252);
            dpWriteOffDate.Name = "dpWriteOffDate";
            dpWriteOffDate.Size = new System.Drawing.Size(16, 16);
            dpWriteOffDate.TabIndex = 23;
            // 
            // Label3
            // 
            Label3.AutoSize = true;
            Label3.FlatStyle = FlatStyle.System;
            Label3.Font = new System.Drawing.Font("Tahoma", 8.25f);
            Label3.Location = new System.Drawing.Point(14, 93);
            Label3.Name = "lblPayer";
            Label3.Size = new System.Drawing.Size(145, 17);
            Label3.TabIndex = 8;
            Label3.Text = "Инвертарный номер:";
            // 
            // txtInventoryNumber
            // 
            txtInventoryNumber.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtInventoryNumber.Location = new System.Drawing.Point(161, 90);
            txtInventoryNumber.MaxLength = 255;
            txtInventoryNumber.Name = "txtInventoryNumber";
            txtInventoryNumber.Size = new System.Drawing.Size(267, 24);
            txtInventoryNumber.TabIndex = 9;
            txtInventoryNumber.WordWrap = false;
            // 
            // txtWriteOffDate
            // 
            txtWriteOffDate.Location = new System.Drawing.Point(161, 249);
            txtWriteOffDate.MaxLength = 50;
            txtWriteOffDate.Name = "txtWriteOffDate";
            txtWriteOffDate.Size = new System.Drawing.Size(96, 24);
            txtWriteOffDate.TabIndex = 22;
            txtWriteOffDate.WordWrap = false;
            // 
            // Label9
            // 
            Label9.AutoSize = true;
            Label9.FlatStyle = FlatStyle.System;
            Label9.Font = new System.Drawing.Font("Tahoma", 8.25f);
            Label9.Location = new System.Drawing.Point(14, 120);
            Label9.Name = "Label9";
            Label9.Size = new System.Drawing.Size(94, 17);
            Label9.TabIndex = 10;
            Label9.Text = "Год выпуска:";
            // 
            // txtName
            // 
            txtName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtName.Location = new System.Drawing.Point(161, 34);
            txtName.MaxLength = 50;
            txtName.Name = "txtName";
            txtName.Size = new System.Drawing.Size(606, 24);
            txtName.TabIndex = 3;
            txtName.WordWrap = false;
            // 
            // Label8
            // 
            Label8.AutoSize = true;
            Label8.FlatStyle = FlatStyle.System;
            Label8.Font = new System.Drawing.Font("Tahoma", 8.25f);
            Label8.Location = new System.Drawing.Point(13, 37);
            Label8.Name = "Label8";
            Label8.Size = new System.Drawing.Size(106, 17);
            Label8.TabIndex = 2;
            Label8.Text = "Наименование:";
            // 
            // txtNumber
            // 
            txtNumber.Location = new System.Drawing.Point(161, 8);
            txtNumber.MaxLength = 50;
            txtNumber.Name = "txtNumber";
            txtNumber.Size = new System.Drawing.Size(96, 24);
            txtNumber.TabIndex = 1;
            txtNumber.WordWrap = false;
            // 
            // Label6
            // 
            Label6.AutoSize = true;
            Label6.FlatStyle = FlatStyle.System;
            Label6.Font = new System.Drawing.Font("Tahoma", 8.25f);
            Label6.Location = new System.Drawing.Point(13, 11);
            Label6.Name = "Label6";
            Label6.Size = new System.Drawing.Size(54, 17);
            Label6.TabIndex = 0;
            Label6.Text = "Номер:";
            // 
            // txtNotes
            // 
            txtNotes.AcceptsReturn = true;
            txtNotes.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtNotes.Location = new System.Drawing.Point(161, 313);
            txtNotes.Multiline = true;
            txtNotes.Name = "txtNotes";
            txtNotes.ScrollBars = ScrollBars.Vertical;
            txtNotes.Size = new System.Drawing.Size(606, 39);
            txtNotes.TabIndex = 40;
            // 
            // label10
            // 
            label10.AutoSize = true;
            label10.FlatStyle = FlatStyle.System;
            label10.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label10.Location = new System.Drawing.Point(14, 316);
            label10.Name = "label10";
            label10.Size = new System.Drawing.Size(92, 17);
            label10.TabIndex = 39;
            label10.Text = "Примечание:";
            // 
            // label5
            // 
            label5.AutoSize = true;
            label5.FlatStyle = FlatStyle.System;
            label5.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label5.Location = new System.Drawing.Point(13, 172);
            label5.Name = "Label5";
            label5.Size = new System.Drawing.Size(127, 17);
            label5.TabIndex = 15;
            label5.Text = "Первонач. стоим.:";
            // 
            // txtPriceBalance
            // 
            txtPriceBalance.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtPriceBalance.Location = new System.Drawing.Point(161, 169);
            txtPriceBalance.MaxLength = 12;
            txtPriceBalance.Name = "txtPriceBalance";
            txtPriceBalance.Size = new System.Drawing.Size(267, 24);
            txtPriceBalance.TabIndex = 16;
            txtPriceBalance.TextAlign = HorizontalAlignment.Right;
            txtPriceBalance.WordWrap = false;
            // 
            // Label4
            // 
            Label4.AutoSize = true;
            Label4.FlatStyle = FlatStyle.System;
            Label4.Font = new System.Drawing.Font("Tahoma", 8.25f);
            Label4.Location = new System.Drawing.Point(13, 145);
            Label4.Name = "Label4";
            Label4.Size = new System.Drawing.Size(90, 17);
            Label4.TabIndex = 12;
            Label4.Text = "Количество:";
            // 
            // lnkClaim
            // 
            lnkClaim.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            lnkClaim.AutoSize = true;
            lnkClaim.Location = new System.Drawing.Point(691, 192);
            lnkClaim.Name = "lnkClaim";
            lnkClaim.Size = new System.Drawing.Size(76, 17);
            lnkClaim.TabIndex = 31;
            lnkClaim.TabStop = true;
            lnkClaim.Text = "Выбрать...";
            lnkClaim.Visible = false;
            // 
            // txtMadeYear
            // 
            txtMadeYear.Location = new System.Drawing.Point(161, 116);
            txtMadeYear.MaxLength = 255;
            txtMadeYear.Name = "txtMadeYear";
            txtMadeYear.Size = new System.Drawing.Size(96, 24);
            txtMadeYear.TabIndex = 11;
            txtMadeYear.WordWrap = false;
            // 
            // txtQuantity
            // 
            txtQuantity.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtQuantity.Location = new System.Drawing.Point(161, 142);
            txtQuantity.MaxLength = 255;
            txtQuantity.Name = "txtQuantity";
            txtQuantity.Size = new System.Drawing.Size(176, 24);
            txtQuantity.TabIndex = 13;
            txtQuantity.WordWrap = false;
            // 
            // cmbQuantityUnit
            // 
            cmbQuantityUnit.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            cmbQuantityUnit.FormattingEnabled = true;
            cmbQuantityUnit.Items.AddRange(new object[] { "шт.", "м.", "кв.м.", "куб.м.", "л.", "кг.", "т.", "руб." });
            cmbQuantityUnit.Location = new System.Drawing.Point(343, 142);
            cmbQuantityUnit.Name = "cmbQuantityUnit";
            cmbQuantityUnit.Size = new System.Drawing.Size(85, 25);
            cmbQuantityUnit.TabIndex = 14;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.FlatStyle = FlatStyle.System;
            label1.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label1.Location = new System.Drawing.Point(14, 197);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(105, 17);
            label1.TabIndex = 17;
            label1.Text = "Остат. стоим.:";
            // 
            // txtPricePermanent
            // 
            txtPricePermanent.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtPricePermanent.Location = new System.Drawing.Point(161, 194);
            txtPricePermanent.MaxLength = 12;
            txtPricePermanent.Name = "txtPricePermanent";
            txtPricePermanent.Size = new System.Drawing.Size(267, 24);
            txtPricePermanent.TabIndex = 18;
            txtPricePermanent.TextAlign = HorizontalAlignment.Right;
            txtPricePermanent.WordWrap = false;
            // 
            // txtPriceEstimation
            // 
            txtPriceEstimation.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtPriceEstimation.Location = new System.Drawing.Point(161, 221);
            txtPriceEstimation.MaxLength = 12;
            txtPriceEstimation.Name = "txtPriceEstimation";
            txtPriceEstimation.Size = new System.Drawing.Size(267, 24);
            txtPriceEstimation.TabIndex = 20;
            txtPriceEstimation.TextAlign = HorizontalAlignment.Right;
            txtPriceEstimation.WordWrap = false;
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.FlatStyle = FlatStyle.System;
            label2.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label2.Location = new System.Drawing.Point(14, 226);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(114, 17);
            label2.TabIndex = 19;
            label2.Text = "Оценоч. стоим.:";
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.FlatStyle = FlatStyle.System;
            label3.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label3.Location = new System.Drawing.Point(14, 252);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(109, 17);
            label3.TabIndex = 21;
            label3.Text = "Дата списания:";
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.FlatStyle = FlatStyle.System;
            label7.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label7.Location = new System.Drawing.Point(14, 282);
            label7.Name = "label7";
            label7.Size = new System.Drawing.Size(147, 17);
            label7.TabIndex = 24;
            label7.Text = "Основание списания:";
            // 
            // txtWriteOffReason
            // 
            txtWriteOffReason.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtWriteOffReason.Location = new System.Drawing.Point(161, 279);
            txtWriteOffReason.MaxLength = 12;
            txtWriteOffReason.Name = "txtWriteOffReason";
            txtWriteOffReason.Size = new System.Drawing.Size(267, 24);
            txtWriteOffReason.TabIndex = 25;
            txtWriteOffReason.WordWrap = false;
            // 
            // chIsExclude
            // 
            chIsExclude.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            chIsExclude.AutoSize = true;
            chIsExclude.Location = new System.Drawing.Point(452, 95);
            chIsExclude.Name = "chIsExclude";
            chIsExclude.Size = new System.Drawing.Size(315, 21);
            chIsExclude.TabIndex = 26;
            chIsExclude.Text = "Объект не включается в конкурсную массу";
            chIsExclude.UseVisualStyleBackColor = true;
            // 
            // chIsAvailable
            // 
            chIsAvailable.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            chIsAvailable.AutoSize = true;
            chIsAvailable.Location = new System.Drawing.Point(452, 119);
            chIsAvailable.Name = "chIsAvailable";
            chIsAvailable.Size = new System.Drawing.Size(154, 21);
            chIsAvailable.TabIndex = 27;
            chIsAvailable.Text = "Имеется в наличии";
            chIsAvailable.UseVisualStyleBackColor = true;
            // 
            // chIsAtBalance
            // 
            chIsAtBalance.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            chIsAtBalance.AutoSize = true;
            chIsAtBalance.Location = new System.Drawing.Point(452, 142);
            chIsAtBalance.Name = "chIsAtBalance";
            chIsAtBalance.Size = new System.Drawing.Size(161, 21);
            chIsAtBalance.TabIndex = 28;
            chIsAtBalance.Text = "Состоит на балансе";
            chIsAtBalance.UseVisualStyleBackColor = true;
            // 
            // label11
            // 
            label11.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label11.AutoSize = true;
            label11.FlatStyle = FlatStyle.System;
            label11.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label11.Location = new System.Drawing.Point(453, 169);
            label11.Name = "label11";
            label11.Size = new System.Drawing.Size(122, 17);
            label11.TabIndex = 29;
            label11.Text = "Залог кредитора:";
            label11.Visible = false;
            // 
            // txtClaim
            // 
            txtClaim.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            txtClaim.Location = new System.Drawing.Point(452, 188);
            txtClaim.MaxLength = 12;
            txtClaim.Name = "txtClaim";
            txtClaim.Size = new System.Drawing.Size(233, 24);
            txtClaim.TabIndex = 30;
            txtClaim.Visible = false;
            txtClaim.WordWrap = false;
            // 
            // label12
            // 
            label12.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label12.AutoSize = true;
            label12.FlatStyle = FlatStyle.System;
            label12.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label12.Location = new System.Drawing.Point(454, 226);
            label12.Name = "label12";
            label12.Size = new System.Drawing.Size(106, 17);
            label12.TabIndex = 32;
            label12.Text = "Цена продажи:";
            // 
            // txtPriceSold
            // 
            txtPriceSold.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            txtPriceSold.Location = new System.Drawing.Point(578, 223);
            txtPriceSold.MaxLength = 12;
            txtPriceSold.Name = "txtPriceSold";
            txtPriceSold.Size = new System.Drawing.Size(189, 24);
            txtPriceSold.TabIndex = 33;
            txtPriceSold.TextAlign = HorizontalAlignment.Right;
            txtPriceSold.WordWrap = false;
            // 
            // label13
            // 
            label13.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label13.AutoSize = true;
            label13.FlatStyle = FlatStyle.System;
            label13.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label13.Location = new System.Drawing.Point(454, 256);
            label13.Name = "label13";
            label13.Size = new System.Drawing.Size(118, 17);
            label13.TabIndex = 34;
            label13.Text = "Номер договора:";
            // 
            // txtSoldContractNumber
            // 
            txtSoldContractNumber.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            txtSoldContractNumber.Location = new System.Drawing.Point(578, 253);
            txtSoldContractNumber.MaxLength = 12;
            txtSoldContractNumber.Name = "txtSoldContractNumber";
            txtSoldContractNumber.Size = new System.Drawing.Size(189, 24);
            txtSoldContractNumber.TabIndex = 35;
            txtSoldContractNumber.WordWrap = false;
            // 
            // label14
            // 
            label14.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label14.AutoSize = true;
            label14.FlatStyle = FlatStyle.System;
            label14.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label14.Location = new System.Drawing.Point(454, 282);
            label14.Name = "label14";
            label14.Size = new System.Drawing.Size(109, 17);
            label14.TabIndex = 36;
            label14.Text = "Дата договора:";
            // 
            // txtSoldDate
            // 
            txtSoldDate.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            txtSoldDate.Location = new System.Drawing.Point(578, 279);
            txtSoldDate.MaxLength = 50;
            txtSoldDate.Name = "txtSoldDate";
            txtSoldDate.Size = new System.Drawing.Size(96, 24);
            txtSoldDate.TabIndex = 37;
            txtSoldDate.WordWrap = false;
            // 
            // dpSoldDate
            // 
            dpSoldDate.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            dpSoldDate.Location = new System.Drawing.Point(680, 282);
            dpSoldDate.Name = "dpSoldDate";
            dpSoldDate.Size = new System.Drawing.Size(16, 16);
            dpSoldDate.TabIndex = 38;
            // 
            // cmbGroup
            // 
            cmbGroup.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cmbGroup.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbGroup.FormattingEnabled = true;
            cmbGroup.Location = new System.Drawing.Point(161, 62);
            cmbGroup.Name = "cmbGroup";
            cmbGroup.Size = new System.Drawing.Size(267, 25);
            cmbGroup.TabIndex = 5;
            // 
            // label15
            // 
            label15.AutoSize = true;
            label15.FlatStyle = FlatStyle.System;
            label15.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label15.Location = new System.Drawing.Point(14, 65);
            label15.Name = "label15";
            label15.Size = new System.Drawing.Size(59, 17);
            label15.TabIndex = 4;
            label15.Text = "Группа:";
            // 
            // label16
            // 
            label16.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label16.AutoSize = true;
            label16.FlatStyle = FlatStyle.System;
            label16.Font = new System.Drawing.Font("Tahoma", 8.25f);
            label16.Location = new System.Drawing.Point(453, 65);
            label16.Name = "label16";
            label16.Size = new System.Drawing.Size(83, 17);
            label16.TabIndex = 6;
            label16.Text = "Подгруппа:";
            // 
            // cmbSubGroup
            // 
            cmbSubGroup.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            cmbSubGroup.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbSubGroup.FormattingEnabled = true;
            cmbSubGroup.Location = new System.Drawing.Point(560, 62);
            cmbSubGroup.Name = "cmbSubGroup";
            cmbSubGroup.Size = new System.Drawing.Size(207, 25);
            cmbSubGroup.TabIndex = 7;
            // 
            // UCMassaObject
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(8f, 17f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(label16);
            Controls.Add(cmbSubGroup);
            Controls.Add(label15);
            Controls.Add(cmbGroup);
            Controls.Add(txtSoldDate);
            Controls.Add(dpSoldDate);
            Controls.Add(label14);
            Controls.Add(txtSoldContractNumber);
            Controls.Add(label12);
            Controls.Add(txtPriceSold);
            Controls.Add(txtClaim);
            Controls.Add(chIsAtBalance);
            Controls.Add(chIsAvailable);
            Controls.Add(chIsExclude);
            Controls.Add(txtWriteOffReason);
            Controls.Add(label3);
            Controls.Add(label2);
            Controls.Add(txtPriceEstimation);
            Controls.Add(label1);
            Controls.Add(txtPricePermanent);
            Controls.Add(cmbQuantityUnit);
            Controls.Add(txtQuantity);
            Controls.Add(txtMadeYear);
            Controls.Add(lnkClaim);
            Controls.Add(txtInventoryNumber);
            Controls.Add(txtWriteOffDate);
            Controls.Add(Label9);
            Controls.Add(txtName);
            Controls.Add(Label8);
            Controls.Add(txtNumber);
            Controls.Add(Label6);
            Controls.Add(txtNotes);
            Controls.Add(label10);
            Controls.Add(label5);
            Controls.Add(txtPriceBalance);
            Controls.Add(Label4);
            Controls.Add(dpWriteOffDate);
            Controls.Add(Label3);
            Controls.Add(label7);
            Controls.Add(label13);
            Controls.Add(label11);
            Font = new System.Drawing.Font("Tahoma", 8.25f);
            Name = "UCMassaObject";
            Padding = new System.Windows.Forms.Padding(4);
            Size = new System.Drawing.Size(797, 362);
            ResumeLayout(false);
            PerformLayout();

        }
        #endregion
    }
}
