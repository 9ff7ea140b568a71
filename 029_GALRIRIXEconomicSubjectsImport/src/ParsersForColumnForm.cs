/*
 * Edits which cell parsers an import column uses, through a dialog of grouped check lists, a panel
 * of radio buttons and a free-text field. DataLoad fills the boxes from the predefined parser sets
 * and checks those the column already holds. DataSave clears the column's parser list and rebuilds
 * it from whatever is checked, plus one CustomFieldFormat per comma-separated name typed in the
 * text field. Items are matched back to parsers by display name, so box texts and parser Names
 * must stay in step. Selection handlers enable the address and name "data for" choices and set the
 * OK button's dialog result, while the static typeAddress list drives GetAddress.
 */
namespace GALRIRIX.Economic.Subjects.Import
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Windows.Forms;
	using ICellParser = GALRIRIX.Economic.Import.ICellParser;

	public class ParsersForColumnForm : Form
	{
		#region Дизайнер
		private System.ComponentModel.Container components;                
		private Button btnOk;
		private Button btnCancel;
		private CheckedListBox clboxUsualParsers;
		private CheckedListBox clboxSmartParsers;
		private Label lUsualFormats;
		private Label lSmartParsers;
		private Label lDataFor;
		private Label lPassportData;
		private CheckedListBox clboxPassportDataParser;
		private Label lRussianTaxInfo;
		private CheckedListBox clboxRussianTaxInfoParsers;
		private Label lBankAccount;
		private CheckedListBox clboxBankAccountParser;
        private Label lPersonalData;
        private CheckedListBox clboxPersonalDataParser;
        private Label lOrganizationInfo;
        private CheckedListBox clboxOrganizationInfoParser;
        private CheckedListBox clboxAdressParser;
        private CheckedListBox clboxNamesParser;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private Label label1;
        /// <summary>
        /// Despite its name this is a Panel, filled at load time with radio buttons rather than
        /// check items.
        /// </summary>
        private Panel clboxNamesFor;
        private CheckedListBox clboxDataFor;
        public static bool IsNaturalPerson = true;
        private Label lblCustomField;
        private TextBox txtCustomField;
        private Label lblHelp;
        private Label label2;
        /// <summary>
        /// Shared by every instance: GetAddress reads it, and each non-text-box call of the
        /// four-argument AddCheckBoxItems empties it.
        /// </summary>
        public static IList typeAddress = new ArrayList();
		#endregion

        public ParsersForColumnForm()
		{
			InitializeComponent();
		}

        /// <summary>
        /// Reverts a check: whenever the sending radio button becomes checked, it is set back to
        /// unchecked.
        /// </summary>
        void rb_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rb = sender as RadioButton;
            if (rb.Checked)
            { rb.Checked = false; }
        }

        /// <summary>
        /// Загрузка данных
        /// </summary>
        public void DataLoad(ColumnFormat column)
        {
            // The column name is appended, not assigned, so calling DataLoad twice on one form
            // shows the name twice.
            this.Text += string.Format(" <{0}>",column.Name);
            // clboxDataFor is filled first so that ItemClb can reach its item 0 while the later
            // boxes load.
            AddCheckBoxItems(column, clboxDataFor, Predefined.DataFor, true);
            AddCheckBoxItems(column, clboxUsualParsers, Predefined.UsualParsers, true);
            AddCheckBoxItems(column, clboxSmartParsers, Predefined.SmartParsers, true);
            AddCheckBoxItems(column, clboxPassportDataParser, Predefined.PassportDataParsers, true);
            AddCheckBoxItems(column, clboxRussianTaxInfoParsers, Predefined.RussianTaxInfoParsers, true);
            AddCheckBoxItems(column, clboxBankAccountParser, Predefined.BankAccountParser, true);
            AddCheckBoxItems(column, clboxPersonalDataParser, Predefined.PersonalDataParser, true);
            AddCheckBoxItems(column, clboxOrganizationInfoParser, Predefined.OrganizationInfoParser, true);
            // Here the target is the Panel, so each parser becomes a radio button instead of a
            // check item.
            AddCheckBoxItems(column, clboxNamesFor, Predefined.NamesForParser, true);
            AddCheckBoxItems(column, clboxAdressParser, Predefined.AddressParsers, true);
            AddCheckBoxItems(column, clboxNamesParser, Predefined.NamesParsers, true);
            // The text box branch ignores the predefined sets and lists only the column's own
            // CustomFieldFormat parsers, joined by commas.
            AddCheckBoxItems(column, txtCustomField, column.Parsers.ToArray(typeof(ICellParser)) as ICellParser[], true);

        }

        /// <summary>
        /// Only an exact CheckedListBox or Panel type is handled; subclasses and other controls are
        /// silently skipped.
        /// </summary>
        private void AddCheckBoxItems(object box, string name, bool ched)
        {
            if (box.GetType() == typeof(CheckedListBox))
            {
                ((CheckedListBox)box).Items.Add(name, ched);
            }
            else if (box.GetType() == typeof(Panel))
            {
                // Each radio button is 15 pixels high and stacked under the previous ones, so the
                // third added gets Top = 2 * 15 = 30.
                int res = 15;
                RadioButton rb = new RadioButton();
                rb.Text = name;
                rb.Checked = ched;
                rb.Width = ((Panel)box).Width;
                rb.Top = ((Panel)box).Controls.Count * res;
                rb.Height = res;
                rb.AutoCheck = true;
                ((Panel)box).Controls.Add(rb);
            }
        }

        /// <summary>
        /// Очищения boxa
        /// </summary>
        /// <param name="box"></param>
        private void ClearBox(object box)
        {
            // Matches the exact runtime type, as in the three-argument AddCheckBoxItems; any other
            // control is left untouched.
            if (box.GetType() == typeof(CheckedListBox))
            {
                ((CheckedListBox)box).Items.Clear();
            }
            else if (box.GetType() == typeof(Panel))
            {
                ((Panel)box).Controls.Clear();
            }
        }

        /// <summary>
        /// Проверяем является ли парсер Данными для
        /// </summary>
        /// <param name="parser"> Объект проверки</param>
        /// <returns>Возвращяет True - Если является или False - если нет</returns>
        private bool IsNatural(ICellParser parser)
        {
            // Exact, case-sensitive comparison against two fixed parser names; a finer variant of
            // either name returns false.
            return ((parser.Name == "ФИО руководителя") || (parser.Name == "ФИО физического лица"));
        }

        /// <summary>
        /// Проверяем является ли парсер Данными об адресе
        /// </summary>
        /// <param name="parser"> Объект проверки</param>
        /// <returns>Возвращяет True - Если является или False - если нет</returns>
        private bool IsAddr(ICellParser parser)
        {
            return IsAddress(parser.Name);
        }

        /// <summary>
        /// Добавление объекта
        /// </summary>
        /// <param name="column">Данные из ячеек столбца</param>
        /// <param name="clbox">ListBoxe в который необходимо добавить объект</param>
        /// <param name="parsers">Объект добавления</param>
        /// <param name="clear">Если true - очищянет boxы</param>
        private void AddCheckBoxItems(ColumnFormat column, object clbox, ICellParser[] parsers, bool clear)
        {
            // Unlike the other helpers, this test accepts TextBox subclasses too.
            if (typeof(TextBox).IsAssignableFrom( clbox.GetType()))
            {
                TextBox Ctb = clbox as TextBox;
                List<string> listOfNames = new List<string>();

                foreach (ICellParser parser in parsers)
                {
                    if (typeof(CustomFieldFormat).IsAssignableFrom(parser.GetType()))
                    {
                        listOfNames.Add(parser.Name);
                    }
                }

                Ctb.Text = string.Join(",", listOfNames.ToArray());
            }
            else
            {
                if (clear)
                { ClearBox(clbox); }
                // Runs on every non-text-box call, so after DataLoad the list is empty and
                // GetAddress falls back to the legal address.
                typeAddress.Clear();
                foreach (ICellParser parser in parsers)
                {
                    // Enabling happens only when the column already uses such a parser; otherwise
                    // the designer's disabled state stays.
                    if (IsNatural(parser) && column.Parsers.Contains(parser))
                    {
                        clboxNamesFor.Enabled = true;
                    }
                    else if (IsAddr(parser) && column.Parsers.Contains(parser))
                    {
                        clboxDataFor.Enabled = true;
                    }
                    // The item's initial check state is whether the column's parser list contains
                    // this very parser object.
                    AddCheckBoxItems(clbox, parser.Name, column.Parsers.Contains(parser));
                    // This block runs only when clear is false; every call in DataLoad passes
                    // true.
                    if (CountCheckBox(clboxDataFor) == 0 && !clear)
                    {
                        // The parser must be of type "Subject" and its Id must be neither 'n' nor
                        // 'e'.
                        bool typeId = (parser.Type == "Subject") && parser.Id != 'n' && parser.Id != 'e';
                        bool checkBox = clbox == clboxUsualParsers || clbox == clboxSmartParsers;
                        if (column.Parsers.Contains(parser))
                        {
                            if (typeId)
                            {
                                if (checkBox)
                                {
                                    ItemClb(); 
                                }
                            }

                        }
                    }
                }
            }
            
        }

        private void ItemClb()
        {
            // Requires clboxDataFor to hold at least one item; SetItemChecked throws for an index
            // out of range.
            SetCheckBoxItem(clboxDataFor, 0, true);
        }

        private void SetCheckBoxItem(object box, int index, bool state)
        {
            if (box.GetType() == typeof(CheckedListBox))
            {
                CheckedListBox clboxes = box as CheckedListBox;
                // No bounds check on this branch, unlike the Panel branch below.
                clboxes.SetItemChecked(index, state);
            }
            else if (box.GetType() == typeof(Panel))
            {
                Panel paneles = box as Panel;
                // An index past the last radio button is ignored rather than thrown.
                if ((paneles.Controls.Count - 1) >= index)
                {
                    ((RadioButton)paneles.Controls[index]).Checked = state;
                }
            }
        }

        /// <summary>
        /// Returns the display text at index, or an empty string when the index is out of range or
        /// the control type is not handled.
        /// </summary>
        private string GetCheckBoxItem(object box, int index)
        {
            if (box.GetType() == typeof(CheckedListBox))
            {
                if ((((CheckedListBox)box).Items.Count - 1) >= index)
                {
                    return ((CheckedListBox)box).Items[index].ToString();
                }
            }
            else if (box.GetType() == typeof(Panel))
            {
                if ((((Panel)box).Controls.Count - 1) >= index)
                {
                    return ((RadioButton)((Panel)box).Controls[index]).Text;
                }
            }
            return string.Empty;
        }

        private bool GetCheckedArr(object box, int index)
        {
            if (box.GetType() == typeof(CheckedListBox))
            {
                CheckedListBox Cbox = box as CheckedListBox;
                if ((Cbox.Items.Count - 1) >= index)
                {
                    // CheckedItems.Contains compares by item equality, so two equal texts share
                    // one checked answer.
                    return Cbox.CheckedItems.Contains(Cbox.Items[index]);
                }
            }
            else if (box.GetType() == typeof(Panel))
            {
                Panel paneles = box as Panel;
                if ((paneles.Controls.Count - 1) >= index)
                {
                    // Panel case: finds the first checked radio button and compares its text with
                    // the one at index. With buttons A and B and B checked, index 1 gives true and
                    // index 0 gives false; with none checked the result is false.
                    for (int i = 0; i < paneles.Controls.Count; i++)
                    {
                        if (((RadioButton)paneles.Controls[i]).Checked)
                        {
                            return (((RadioButton)paneles.Controls[i]).Text == ((RadioButton)paneles.Controls[index]).Text);
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Appends to column.Parsers rather than replacing, so DataSave must clear the list before
        /// calling this.
        /// </summary>
        private void SelectedItem(ColumnFormat column, object clbox, int CountClbox, ICellParser[] parsers)
        {
            if (typeof(TextBox).IsAssignableFrom(clbox.GetType()))
            {                
                TextBox Ctb = clbox as TextBox;
                string sk = Ctb.Text;
                // CountClbox and parsers are not used on this branch. Text "a, b," yields parsers
                // for "a" and "b"; the empty last piece is dropped after trimming.
                foreach (string s in sk.Split(','))
                {
                    string s2 = s.Trim();
                    if (!string.IsNullOrEmpty(s2))
                    {
                        column.Parsers.Add(new CustomFieldFormat(s2));
                    }

                }
            }
            else
            {
                // Compares every displayed item with every parser name, so two parsers sharing a
                // name are both added when that item is checked.
                for (int i = 0; i < CountClbox; i++)
                {
                    for (int k = 0; k < parsers.Length; k++)
                    {
                        if ((GetCheckBoxItem(clbox, i) == parsers[k].Name) && (GetCheckedArr(clbox, i)))
                        {
                            column.Parsers.Add(parsers[k]);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Сохранение данных
        /// </summary>
        public void DataSave(ColumnFormat column)
        {
            // Clearing first makes the saved list reflect only the current checks; the result
            // follows box order, then item order within each box.
            column.Parsers.Clear();
            SelectedItem(column, clboxDataFor, clboxDataFor.Items.Count, Predefined.DataFor);
            SelectedItem(column, clboxUsualParsers, clboxUsualParsers.Items.Count, Predefined.UsualParsers);
            SelectedItem(column, clboxSmartParsers, clboxSmartParsers.Items.Count, Predefined.SmartParsers);
            SelectedItem(column, clboxPassportDataParser, clboxPassportDataParser.Items.Count, Predefined.PassportDataParsers);
            SelectedItem(column, clboxRussianTaxInfoParsers, clboxRussianTaxInfoParsers.Items.Count, Predefined.RussianTaxInfoParsers);
            SelectedItem(column, clboxBankAccountParser, clboxBankAccountParser.Items.Count, Predefined.BankAccountParser);
            SelectedItem(column, clboxPersonalDataParser, clboxPersonalDataParser.Items.Count, Predefined.PersonalDataParser);
            SelectedItem(column, clboxOrganizationInfoParser, clboxOrganizationInfoParser.Items.Count, Predefined.OrganizationInfoParser);
            SelectedItem(column, clboxAdressParser, clboxAdressParser.Items.Count, Predefined.AddressParsers);
            SelectedItem(column, clboxNamesParser, clboxNamesParser.Items.Count, Predefined.NamesParsers);
            // The Panel count comes from Controls, since it holds radio buttons, not list items.
            SelectedItem(column, clboxNamesFor, clboxNamesFor.Controls.Count, Predefined.NamesForParser);
            // The count passed here is not read by SelectedItem's text box branch.
            SelectedItem(column, txtCustomField, txtCustomField.Text.Split(',').Length, Predefined.CustomFieldsParser);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Метод объявления добавления адрессов в Items
        /// </summary>
        /// <param name="address">объект переным типа IFullAddressed</param>
        /// <returns>Возвращяет объект типа IList для Items</returns>
        public static IList GetAddress(IFullAddressed address)
        {
            IList ilist = new ArrayList();
            // With no address types recorded, the result is a one-item list holding the legal
            // address.
            if (typeAddress.Count == 0)
            {
                ilist.Add(address.LegalAddress);
                return ilist;
            }
            // Entries must be strings, or the foreach cast throws; duplicate entries add the same
            // address again.
            foreach (string val in typeAddress)
            {
                switch (val)
                {
                    case "Юридический адрес":
                        ilist.Add(address.LegalAddress);
                        break;
                    case "Фактический адрес":
                        ilist.Add(address.RealAddress);
                        break;
                    case "Почтовый адрес":
                        ilist.Add(address.Address);
                        break;
                    // Any unrecognised type name also falls back to the legal address.
                    default:
                        ilist.Add(address.LegalAddress);
                        break;
                }
            }
            return ilist;
        }

        /// <summary>
        /// True when at least one checked item in the smart parsers list is an address name
        /// according to IsAddress.
        /// </summary>
        private bool CheckedItems()
        {
            foreach (var item in clboxSmartParsers.CheckedItems)
            {
                if (IsAddress(item.ToString()))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Wired to SelectedIndexChanged of both clboxSmartParsers and clboxAdressParser. It
        /// enables the address "data for" list only while an address rule is checked anywhere, and
        /// it sets OK as the button's result on the paths below.
        /// </summary>
        private void SmartParsers(object sender, EventArgs e)
        {
            CheckedListBox check = (CheckedListBox)sender;
            if (check.SelectedIndex >= 0)
            {
                bool check2 = (clboxAdressParser.CheckedItems.Count > 0) || CheckedItems();

                this.clboxDataFor.Enabled = check2;
                // With no address type chosen yet but an address rule present, the first type is
                // pre-checked when the selected item is itself an address rule.
                if (CountCheckBox(this.clboxDataFor) == 0)
                {
                    if (check2)
                    {
                        string selected = check.SelectedItem.ToString();
                        if (IsAddress(selected))
                        { ItemClb(); }
                        btnOk.DialogResult = DialogResult.OK;
                        return;
                    }
                }

                // With no address rule left, the address types are all unchecked, unless usual or
                // smart lists still hold an address or name rule.
                if (!check2)
                {
                    bool enableSmart = (HasAddressOrNameRule(clboxUsualParsers) || HasAddressOrNameRule(clboxSmartParsers));
                    if (!enableSmart)
                    {
                        for (int i = 0; i < this.clboxDataFor.Items.Count; i++)
                        {
                            SetCheckBoxItem(this.clboxDataFor, i, false);
                        }
                        btnOk.DialogResult = DialogResult.OK;
                        return;
                    }
                }
                else if (CountCheckBox(this.clboxDataFor) > 0)
                {
                    if (check2)
                    {
                        btnOk.DialogResult = DialogResult.OK;
                    }
                }
            }
        }

        /// <summary>
        /// Membership test over 13 exact names: eight plain address parts and five "Распознать:"
        /// variants. The comparison is ordinal and case-sensitive.
        /// </summary>
        public static bool IsAddress(string name)
        {
            switch (name)
            {
                case "Адрес в населённом пункте":
                case "Регион":
                case "Индекс":
                case "Населенный пункт":
                case "Улица":
                case "Номер дома":
                case "Корпус":
                case "Номер квартиры":
                case "Распознать: Адрес в населённом пункте":
                case "Распознать: Регион":
                case "Распознать: Нас. пункт":
                case "Распознать: Индекс":
                case "Распознать: Адрес полностью":
                    return true;
                default:
                    return false;
            }

        }

        public static bool IsLastName(string name)
        {
            return "Фамилия" == name;
        }

        public static bool IsMiddleName(string name)
        {
            return "Отчество" == name;
        }

        public static bool IsFirstName(string name)
        {
            return "Имя" == name;
        }

        /// <summary>
        /// Stops at the first checked item that is an address name or one of the three
        /// personal-name parts; an empty check set gives false.
        /// </summary>
        private bool HasAddressOrNameRule(CheckedListBox clbox)
        {
            for (int i = 0; i < clbox.CheckedItems.Count; i++)
            {
                if (IsAddress(clbox.CheckedItems[i].ToString()))
                {
                    return true;
                }
                else if (IsFirstName(clbox.CheckedItems[i].ToString()))
                {
                    return true;
                }
                else if (IsLastName(clbox.CheckedItems[i].ToString()))
                {
                    return true;
                }
                else if (IsMiddleName(clbox.CheckedItems[i].ToString()))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Only shows a warning; the form still closes or stays according to btnOk.DialogResult,
        /// which the designer sets to OK and other handlers may change.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Reads clboxAdressParser, whose checked items are matched against address and name
            // rules.
            bool hasAddressRule = HasAddressOrNameRule(clboxAdressParser);
            if ((hasAddressRule) && (CountCheckBox(clboxDataFor) == 0))
            {
                MessageBox.Show("Вы не указали тип адреса", "Не выбран тип адреса", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// For the Panel it counts checked radio buttons; with AutoCheck in one container that is
        /// at most one in normal use. Other control types give 0.
        /// </summary>
        private int CountCheckBox(object box)
        {
            if (box.GetType() == typeof(CheckedListBox))
            {
                CheckedListBox Cbox = box as CheckedListBox;
                return Cbox.CheckedItems.Count;
            }
            else if (box.GetType() == typeof(Panel))
            {
                Panel Pbox = box as Panel;
                int res = 0;
                for (int i = 0; i < Pbox.Controls.Count; i++)
                {
                    if (((RadioButton)Pbox.Controls[i]).Checked)
                    {
                        res++;
                    }
                }
                return res;
            }
            return 0;
        }

        #region visual component
        /// <summary>
        /// Builds and lays out the controls. Both "data for" controls start disabled, SmartParsers
        /// is wired to the smart and address lists, btnOk defaults to DialogResult.OK and is also
        /// the AcceptButton, so Enter triggers it.
        /// </summary>
        private void InitializeComponent()
        {
            this.clboxUsualParsers = new System.Windows.Forms.CheckedListBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.clboxSmartParsers = new System.Windows.Forms.CheckedListBox();
            this.lUsualFormats = new System.Windows.Forms.Label();
            this.lSmartParsers = new System.Windows.Forms.Label();
            this.lDataFor = new System.Windows.Forms.Label();
            this.lPassportData = new System.Windows.Forms.Label();
            this.clboxPassportDataParser = new System.Windows.Forms.CheckedListBox();
            this.lRussianTaxInfo = new System.Windows.Forms.Label();
            this.clboxRussianTaxInfoParsers = new System.Windows.Forms.CheckedListBox();
            this.lBankAccount = new System.Windows.Forms.Label();
            this.clboxBankAccountParser = new System.Windows.Forms.CheckedListBox();
            this.lPersonalData = new System.Windows.Forms.Label();
            this.clboxPersonalDataParser = new System.Windows.Forms.CheckedListBox();
            this.lOrganizationInfo = new System.Windows.Forms.Label();
            this.clboxOrganizationInfoParser = new System.Windows.Forms.CheckedListBox();
            this.clboxAdressParser = new System.Windows.Forms.CheckedListBox();
            this.clboxNamesParser = new System.Windows.Forms.CheckedListBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.clboxNamesFor = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.clboxDataFor = new System.Windows.Forms.CheckedListBox();
            this.lblCustomField = new System.Windows.Forms.Label();
            this.txtCustomField = new System.Windows.Forms.TextBox();
            this.lblHelp = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // clboxUsualParsers
            // 
            this.clboxUsualParsers.CheckOnClick = true;
            this.clboxUsualParsers.ColumnWidth = 200;
            this.clboxUsualParsers.Location = new System.Drawing.Point(8, 21);
            this.clboxUsualParsers.Margin = new System.Windows.Forms.Padding(3, 3, 3, 7);
            this.clboxUsualParsers.Name = "clboxUsualParsers";
            this.clboxUsualParsers.Size = new System.Drawing.Size(253, 94);
            this.clboxUsualParsers.TabIndex = 1;
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOk.Location = new System.Drawing.Point(598, 400);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(88, 23);
            this.btnOk.TabIndex = 4;
            this.btnOk.Text = "ОК";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(692, 400);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Отмена";
            // 
            // clboxSmartParsers
            // 
            this.clboxSmartParsers.CheckOnClick = true;
            this.clboxSmartParsers.ColumnWidth = 200;
            this.clboxSmartParsers.Location = new System.Drawing.Point(535, 256);
            this.clboxSmartParsers.Name = "clboxSmartParsers";
            this.clboxSmartParsers.Size = new System.Drawing.Size(253, 109);
            this.clboxSmartParsers.TabIndex = 3;
            this.clboxSmartParsers.SelectedIndexChanged += new System.EventHandler(this.SmartParsers);
            // 
            // lUsualFormats
            // 
            this.lUsualFormats.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lUsualFormats.Location = new System.Drawing.Point(8, 4);
            this.lUsualFormats.Name = "lUsualFormats";
            this.lUsualFormats.Size = new System.Drawing.Size(192, 23);
            this.lUsualFormats.TabIndex = 0;
            this.lUsualFormats.Text = "Обычные форматы:";
            // 
            // lSmartParsers
            // 
            this.lSmartParsers.Location = new System.Drawing.Point(536, 241);
            this.lSmartParsers.Name = "lSmartParsers";
            this.lSmartParsers.Size = new System.Drawing.Size(192, 23);
            this.lSmartParsers.TabIndex = 2;
            this.lSmartParsers.Text = "Умные правила распознавания:";
            // 
            // lDataFor
            // 
            this.lDataFor.Location = new System.Drawing.Point(6, 154);
            this.lDataFor.Name = "lDataFor";
            this.lDataFor.Size = new System.Drawing.Size(176, 16);
            this.lDataFor.TabIndex = 6;
            this.lDataFor.Text = "Столбец содержит данные для:";
            // 
            // lPassportData
            // 
            this.lPassportData.AutoSize = true;
            this.lPassportData.Location = new System.Drawing.Point(8, 284);
            this.lPassportData.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.lPassportData.Name = "lPassportData";
            this.lPassportData.Size = new System.Drawing.Size(114, 13);
            this.lPassportData.TabIndex = 8;
            this.lPassportData.Text = "Паспортные данные:";
            // 
            // clboxPassportDataParser
            // 
            this.clboxPassportDataParser.CheckOnClick = true;
            this.clboxPassportDataParser.FormattingEnabled = true;
            this.clboxPassportDataParser.Location = new System.Drawing.Point(8, 300);
            this.clboxPassportDataParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxPassportDataParser.Name = "clboxPassportDataParser";
            this.clboxPassportDataParser.Size = new System.Drawing.Size(253, 64);
            this.clboxPassportDataParser.TabIndex = 9;
            // 
            // lRussianTaxInfo
            // 
            this.lRussianTaxInfo.AutoSize = true;
            this.lRussianTaxInfo.Location = new System.Drawing.Point(535, 5);
            this.lRussianTaxInfo.Name = "lRussianTaxInfo";
            this.lRussianTaxInfo.Size = new System.Drawing.Size(134, 13);
            this.lRussianTaxInfo.TabIndex = 10;
            this.lRussianTaxInfo.Text = "Реквизиты организации:";
            // 
            // clboxRussianTaxInfoParsers
            // 
            this.clboxRussianTaxInfoParsers.CheckOnClick = true;
            this.clboxRussianTaxInfoParsers.FormattingEnabled = true;
            this.clboxRussianTaxInfoParsers.Location = new System.Drawing.Point(535, 21);
            this.clboxRussianTaxInfoParsers.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxRussianTaxInfoParsers.Name = "clboxRussianTaxInfoParsers";
            this.clboxRussianTaxInfoParsers.Size = new System.Drawing.Size(253, 109);
            this.clboxRussianTaxInfoParsers.TabIndex = 11;
            // 
            // lBankAccount
            // 
            this.lBankAccount.AutoSize = true;
            this.lBankAccount.Location = new System.Drawing.Point(535, 137);
            this.lBankAccount.Name = "lBankAccount";
            this.lBankAccount.Size = new System.Drawing.Size(129, 13);
            this.lBankAccount.TabIndex = 12;
            this.lBankAccount.Text = "Банковские реквизиты:";
            // 
            // clboxBankAccountParser
            // 
            this.clboxBankAccountParser.CheckOnClick = true;
            this.clboxBankAccountParser.FormattingEnabled = true;
            this.clboxBankAccountParser.Location = new System.Drawing.Point(535, 153);
            this.clboxBankAccountParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxBankAccountParser.Name = "clboxBankAccountParser";
            this.clboxBankAccountParser.Size = new System.Drawing.Size(253, 79);
            this.clboxBankAccountParser.TabIndex = 13;
            // 
            // lPersonalData
            // 
            this.lPersonalData.AutoSize = true;
            this.lPersonalData.Location = new System.Drawing.Point(270, 314);
            this.lPersonalData.Name = "lPersonalData";
            this.lPersonalData.Size = new System.Drawing.Size(90, 13);
            this.lPersonalData.TabIndex = 14;
            this.lPersonalData.Text = "Личные данные:";
            // 
            // clboxPersonalDataParser
            // 
            this.clboxPersonalDataParser.CheckOnClick = true;
            this.clboxPersonalDataParser.FormattingEnabled = true;
            this.clboxPersonalDataParser.Location = new System.Drawing.Point(272, 330);
            this.clboxPersonalDataParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxPersonalDataParser.Name = "clboxPersonalDataParser";
            this.clboxPersonalDataParser.Size = new System.Drawing.Size(253, 34);
            this.clboxPersonalDataParser.TabIndex = 15;
            // 
            // lOrganizationInfo
            // 
            this.lOrganizationInfo.AutoSize = true;
            this.lOrganizationInfo.Location = new System.Drawing.Point(273, 4);
            this.lOrganizationInfo.Name = "lOrganizationInfo";
            this.lOrganizationInfo.Size = new System.Drawing.Size(134, 13);
            this.lOrganizationInfo.TabIndex = 16;
            this.lOrganizationInfo.Text = "Данные об организации:";
            // 
            // clboxOrganizationInfoParser
            // 
            this.clboxOrganizationInfoParser.CheckOnClick = true;
            this.clboxOrganizationInfoParser.FormattingEnabled = true;
            this.clboxOrganizationInfoParser.Location = new System.Drawing.Point(273, 20);
            this.clboxOrganizationInfoParser.Name = "clboxOrganizationInfoParser";
            this.clboxOrganizationInfoParser.Size = new System.Drawing.Size(253, 49);
            this.clboxOrganizationInfoParser.TabIndex = 17;
            // 
            // clboxAdressParser
            // 
            this.clboxAdressParser.CheckOnClick = true;
            this.clboxAdressParser.FormattingEnabled = true;
            this.clboxAdressParser.Location = new System.Drawing.Point(6, 20);
            this.clboxAdressParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxAdressParser.Name = "clboxAdressParser";
            this.clboxAdressParser.Size = new System.Drawing.Size(240, 124);
            this.clboxAdressParser.TabIndex = 18;
            this.clboxAdressParser.SelectedIndexChanged += new System.EventHandler(this.SmartParsers);
            // 
            // clboxNamesParser
            // 
            this.clboxNamesParser.CheckOnClick = true;
            this.clboxNamesParser.FormattingEnabled = true;
            this.clboxNamesParser.Location = new System.Drawing.Point(6, 20);
            this.clboxNamesParser.Name = "clboxNamesParser";
            this.clboxNamesParser.Size = new System.Drawing.Size(240, 49);
            this.clboxNamesParser.TabIndex = 20;
            this.clboxNamesParser.SelectedIndexChanged += new System.EventHandler(this.clboxNames_SelectedIndexChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.clboxNamesFor);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.clboxNamesParser);
            this.groupBox1.Location = new System.Drawing.Point(8, 125);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(253, 153);
            this.groupBox1.TabIndex = 23;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "ФИО";
            // 
            // clboxNamesFor
            // 
            this.clboxNamesFor.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.clboxNamesFor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.clboxNamesFor.Enabled = false;
            this.clboxNamesFor.Location = new System.Drawing.Point(9, 99);
            this.clboxNamesFor.Name = "clboxNamesFor";
            this.clboxNamesFor.Size = new System.Drawing.Size(237, 44);
            this.clboxNamesFor.TabIndex = 25;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 83);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(166, 13);
            this.label1.TabIndex = 21;
            this.label1.Text = "Столбец содержит данные для:";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.clboxDataFor);
            this.groupBox2.Controls.Add(this.clboxAdressParser);
            this.groupBox2.Controls.Add(this.lDataFor);
            this.groupBox2.Location = new System.Drawing.Point(273, 75);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(253, 229);
            this.groupBox2.TabIndex = 24;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Данные об адресе";
            // 
            // clboxDataFor
            // 
            this.clboxDataFor.CheckOnClick = true;
            this.clboxDataFor.Enabled = false;
            this.clboxDataFor.FormattingEnabled = true;
            this.clboxDataFor.Location = new System.Drawing.Point(9, 173);
            this.clboxDataFor.Name = "clboxDataFor";
            this.clboxDataFor.Size = new System.Drawing.Size(237, 49);
            this.clboxDataFor.TabIndex = 19;
            // 
            // lblCustomField
            // 
            this.lblCustomField.AutoSize = true;
            this.lblCustomField.Location = new System.Drawing.Point(5, 377);
            this.lblCustomField.Name = "lblCustomField";
            this.lblCustomField.Size = new System.Drawing.Size(55, 13);
            this.lblCustomField.TabIndex = 25;
            this.lblCustomField.Text = "Свой тип:";
            // 
            // txtCustomField
            // 
            this.txtCustomField.Location = new System.Drawing.Point(66, 374);
            this.txtCustomField.Name = "txtCustomField";
            this.txtCustomField.Size = new System.Drawing.Size(722, 20);
            this.txtCustomField.TabIndex = 26;
            this.txtCustomField.TextChanged += new System.EventHandler(this.txtCustomField_TextChanged);
            // 
            // lblHelp
            // 
            this.lblHelp.AutoSize = true;
            this.lblHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblHelp.Location = new System.Drawing.Point(63, 400);
            this.lblHelp.Name = "lblHelp";
            this.lblHelp.Size = new System.Drawing.Size(434, 13);
            this.lblHelp.TabIndex = 27;
            this.lblHelp.Text = "Для того чтобы ввести несколько названий Вы должны их записать через запятую";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.label2.Location = new System.Drawing.Point(63, 413);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(343, 13);
            this.label2.TabIndex = 28;
            this.label2.Text = "Разрешенными для ввода символами являются буквы и пробелы";
            // 
            // ParsersForColumnForm
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(792, 430);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblHelp);
            this.Controls.Add(this.txtCustomField);
            this.Controls.Add(this.lblCustomField);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.lOrganizationInfo);
            this.Controls.Add(this.clboxOrganizationInfoParser);
            this.Controls.Add(this.clboxPersonalDataParser);
            this.Controls.Add(this.lPersonalData);
            this.Controls.Add(this.clboxBankAccountParser);
            this.Controls.Add(this.lBankAccount);
            this.Controls.Add(this.clboxRussianTaxInfoParsers);
            this.Controls.Add(this.lRussianTaxInfo);
            this.Controls.Add(this.clboxPassportDataParser);
            this.Controls.Add(this.lPassportData);
            this.Controls.Add(this.clboxSmartParsers);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.clboxUsualParsers);
            this.Controls.Add(this.lUsualFormats);
            this.Controls.Add(this.lSmartParsers);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ParsersForColumnForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = " Укажите формат столбца";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Blocks closing when address types and address or name rules disagree. A checked type
        /// with no rule, or a rule with no checked type, sets None. Every remaining case reaches
        /// the second test and sets OK; for example, one type checked and one rule present gives
        /// OK.
        /// </summary>
        private void UpdateOkDialogResult(object sender, EventArgs e)
        {
            bool hasAddressOrNameRule = HasAddressOrNameRule(this.clboxUsualParsers) || HasAddressOrNameRule(this.clboxSmartParsers);
            if (((CountCheckBox(this.clboxDataFor) == 0) && (hasAddressOrNameRule)) || ((CountCheckBox(this.clboxDataFor) > 0) && (!hasAddressOrNameRule)))
            {
                btnOk.DialogResult = DialogResult.None;
                return;
            }
            if ((CountCheckBox(this.clboxDataFor) > 0) || ((CountCheckBox(this.clboxDataFor) == 0) && (!hasAddressOrNameRule)))
            {
                btnOk.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Keeps the name radio panel in step with clboxNamesParser. It enables the panel while any
        /// name part is checked, clears the radios once the last one is unchecked, and picks the
        /// first radio when a single part is checked and none is chosen.
        /// </summary>
        private void clboxNames_SelectedIndexChanged(object sender, EventArgs e)
        {
            CheckedListBox check = (CheckedListBox)sender;
            if (check.SelectedIndex >= 0)
            {
                // Check state of the item just selected; with CheckOnClick this is the state after
                // the click.
                bool checkOneItems = check.GetItemChecked(check.SelectedIndex);
                this.clboxNamesFor.Enabled = check.CheckedItems.Count > 0;
                if ((checkOneItems == false) && (this.clboxNamesParser.CheckedItems.Count == 0))
                {
                    for (int i = 0; i < this.clboxNamesFor.Controls.Count; i++)
                    {
                        SetCheckBoxItem(this.clboxNamesFor, i, false);
                    }
                    return;
                }
                else if (this.clboxNamesParser.CheckedItems.Count == 1)
                {
                    // Used as a found flag: the loop stops at the first checked radio button.
                    int debug = 0;
                    for (int i = 0; i < this.clboxNamesFor.Controls.Count; i++)
                    {
                        if (((RadioButton)this.clboxNamesFor.Controls[i]).Checked)
                        {
                            debug++;
                            break;
                        }
                    }
                    if (debug == 0)
                    {
                        SetCheckBoxItem(this.clboxNamesFor, 0, true);
                    }

                }
            }

        }

        /// <summary>
        /// Marks the custom names red-tinted and disables OK when the text fails the shared name
        /// pattern or repeats a name. Empty text is always accepted.
        /// </summary>
        private void txtCustomField_TextChanged(object sender, EventArgs e)
        {
            string txt = txtCustomField.Text;

            if ((!string.IsNullOrEmpty(txt)) )
            {
                bool isMatch = System.Text.RegularExpressions.Regex.IsMatch(txt, GALRIRIX.Economic.Subjects.UI.UCCustomFields.CustomFieldNamePattern);
                if ( isMatch)
                {
                    txtCustomField.BackColor = System.Drawing.Color.White;
                    btnOk.Enabled = true;
                }
                else
                {
                    txtCustomField.BackColor = System.Drawing.Color.Wheat;
                    btnOk.Enabled = false;
                }
                // Empty pieces are removed but not trimmed, so "a,a" is flagged as a duplicate
                // while "a, a" is not.
                string[] NameForPareser = txt.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < NameForPareser.Length; i++)
                {
                    for (int j = 0; j < NameForPareser.Length; j++)
                    {
                        // This check can only disable OK. A failed pattern match from above is
                        // never re-enabled here, and the pairwise scan is quadratic in the number
                        // of names.
                        if ((NameForPareser[i] == NameForPareser[j]) && (i != j))
                        {
                            txtCustomField.BackColor = System.Drawing.Color.Wheat;
                            btnOk.Enabled = false;
                        }
                    }
                }

            }
            else
            {
                txtCustomField.BackColor = System.Drawing.Color.White;
                btnOk.Enabled = true;
            }

        }
    }
}
