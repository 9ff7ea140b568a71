/*
 * Configures how each source column is parsed during a subjects import. A context menu on a column
 * lists the predefined parsers by group. mitem_Select toggles the chosen parser in the column's
 * Parsers list and adds or strips the companion address-kind or full-name parsers, while
 * ShowCustomFieldForm replaces the column's custom-field parsers. On save, CreatePersonTypeCheck
 * inspects the parsers on the first, last and middle name columns to decide between legal and
 * natural persons. DataSave then copies that choice into the natural-person checker and into the
 * static ParsersForColumnForm.IsNaturalPerson flag, which the row-parsing step reads later.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;
using Xceed.Grid;
using GALRIRIX.Economic.Import;
using System.Windows.Forms;
using Xceed.Grid.Editors;
using System.Text.RegularExpressions;
using System.Drawing;
using GALRIRIX.Economic.Subjects.Merger;
using System.Resources;
using System.Reflection;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class Step_FormatForColumns : Step_FormatForColumnsBase
    {
        /// <summary>
        /// Both flags are refreshed in RunContextMenuForColumnNumber for the clicked column and
        /// read by CreateMenuItem to enable Address-type and Names-type items; contains_address
        /// holds the raw result of NotContainsType for "Address".
        /// </summary>
        protected bool contains_address;
        protected bool contains_names;

        public override PredefinedBase PredefinedIns
        {
            get
            {
                return Predefined.Instance;
            }
        }

        protected override bool IsInitBottomPanel
        {
            get
            {
                return true;
            }
        }

        protected Settings Settings
        {
            get
            {
                // Null when m_Settings is not this module's Settings type.
                return m_Settings as Settings;
            }
        }

        #region Column format data load
        public override void DataSave(ref bool result)
        {
            // Find which person type the name columns are tagged with
            IPersonTypeCheck personTypeCheck = CreatePersonTypeCheck(m_Settings.columns);
            // When the name columns mix legal and natural tags, result is false and the checker is
            // left untouched; otherwise one of the two branches below runs, since the check yields
            // only LegalPerson or NaturalPerson.
            if (personTypeCheck.Error)
            {
                MessageBox.Show("Поля \"Фамилия\", \"Имя\", \"Отчество\" заполнены не корректно, проверьте правильно ли выбрано их назначение.",
                    "Некорректные данные", MessageBoxButtons.OK, MessageBoxIcon.Error);
                result = false;
                return;
            }
            result = true;
            NaturalPerson_Checker natural = Settings.natural_person_checker;
            if (personTypeCheck.Type == "LegalPerson")
            {
                // Legal persons get fixed rules: no person-type parsing and all three name parts
                // required; the natural-person checkboxes are ignored.
                natural.ParseTypePerson = false;
                natural.MustHaveLastName = true;
                natural.MustHaveFirstName = true;
                natural.MustHaveMiddleName = true;
                // flag
                ParsersForColumnForm.IsNaturalPerson = false;
            }
            else if (personTypeCheck.Type == "NaturalPerson")
            {
                natural.ParseTypePerson = check_NP_ParseByTypeColumn.Checked;
                natural.MustHaveLastName = check_NP_must_have_LastName.Checked;
                natural.MustHaveFirstName = check_NP_must_have_FirstName.Checked;
                natural.MustHaveMiddleName = check_NP_must_have_MiddleName.Checked;
                // flag
                ParsersForColumnForm.IsNaturalPerson = true;
            }
        }
        /// <summary>
        /// Создание PersonTypeCheck, которое включает только два типа ошибок.
        /// </summary>
        /// <param name="columns"></param>
        /// <returns></returns>
        protected IPersonTypeCheck CreatePersonTypeCheck(ArrayList columns)
        {
            // Each name role adds a LegalPerson and/or NaturalPerson tag depending on whether its
            // column carries NamesLegalFormat or NamesNaturalFormat, so the list holds at most six
            // tags.
            PersonTypeCheck personTypeCheck = new PersonTypeCheck();

            IEnumerable first = ColumnParsers(columns, "FirstName");
            IEnumerable last = ColumnParsers(columns, "LastName");
            IEnumerable middle = ColumnParsers(columns, "MiddleName");

            List<string> type = new List<string>();

            #region check parsers
            // A role with no matching column, or with an empty parser list, adds nothing.
            if (first != null && (first as ICollection).Count > 0)
            {
                if (ExistParser(first, typeof(NamesLegalFormat)))
                {
                    type.Add("LegalPerson");
                }
                if (ExistParser(first, typeof(NamesNaturalFormat)))
                {
                    type.Add("NaturalPerson");
                }
            }
            if (last != null && (last as ICollection).Count > 0)
            {
                if (ExistParser(last, typeof(NamesLegalFormat)))
                {
                    type.Add("LegalPerson");
                }
                if (ExistParser(last, typeof(NamesNaturalFormat)))
                {
                    type.Add("NaturalPerson");
                }
            }
            if (middle != null && (middle as ICollection).Count > 0)
            {
                if (ExistParser(middle, typeof(NamesLegalFormat)))
                {
                    type.Add("LegalPerson");
                }
                if (ExistParser(middle, typeof(NamesNaturalFormat)))
                {
                    type.Add("NaturalPerson");
                }
            }
            #endregion

            // More than three tags means at least one column carries both formats, which counts as
            // an error.
            if (type.Count > 3)
            {
                personTypeCheck.Error = true;
                return personTypeCheck;
            }
            // Every tag must equal the first one; for example, first name tagged LegalPerson and
            // last name NaturalPerson is an error, while two LegalPerson tags give Type
            // LegalPerson.
            string data_type = null;
            for (int i = 0; i < type.Count; i++)
            {
                if (type[i] != null)
                {
                    if (data_type == null)
                    {
                        data_type = type[i];
                    }
                    else
                    {
                        if (type[i] != data_type)
                        {
                            personTypeCheck.Error = true;
                            return personTypeCheck;
                        }
                    }
                }
                else
                {
                    personTypeCheck.Error = true;
                    return personTypeCheck;
                }
            }
            // When no name column is tagged, the result defaults to NaturalPerson without error.
            if (data_type == null)
            {
                personTypeCheck.Error = false;
                personTypeCheck.Type = "NaturalPerson";
                return personTypeCheck;
            }
            else
            {
                personTypeCheck.Type = data_type;
                return personTypeCheck;
            }

        }
        /// <summary>
        /// / Поиск определенных парсеров, в коллекции колонок
        /// </summary>
        /// <param name="columns">Колекция колонок</param>
        /// <param name="type">что ищем name type.Shortname</param>
        /// <returns></returns>
        IEnumerable ColumnParsers(ArrayList columns, string type)
        {
            // Returns the parser array of the first column that ParsersForColumnForm recognises
            // for the requested role, or null when none does; later columns with the same role are
            // ignored.
            foreach (ColumnFormatBase format in columns)
            {
                if ((ParsersForColumnForm.IsLastName(format.Name) && "LastName" == type) ||
                    (ParsersForColumnForm.IsFirstName(format.Name) && "FirstName" == type) ||
                    (ParsersForColumnForm.IsMiddleName(format.Name) && "MiddleName" == type))
                    return format.Parsers.ToArray();
            }
            return null;
        }
        /// <summary>
        /// Поиск типов парсеров в коллекции
        /// </summary>
        /// <param name="cell">коллекция парсеров</param>
        /// <param name="type">парсер ? (Типа NamesLegalFormat)</param>
        /// <returns></returns>
        public bool ExistParser(IEnumerable cell, Type type)
        {
            // Compares exact runtime types, so a subclass of the requested parser type does not
            // count.
            foreach (object o in cell)
                if (o.GetType() == type)
                    return true;
            return false;
        }

        #endregion

        #region EditFormats

        protected override void EditFormatsForColumnNumber(int icol)
        {
            ColumnFormat format = (ColumnFormat)m_Settings.columns[icol];
            ParsersForColumnForm fm = new ParsersForColumnForm();
            fm.DataLoad(format);
            // The column's parsers change, and the column is refreshed, only when the dialog
            // returns OK.
            if (fm.ShowDialog() == DialogResult.OK)
            {
                fm.DataSave(format);
                UpdateColumnAfterChanging(icol);
            }
        }

        protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos)
        {
            // Out-of-range indexes are ignored. The row is selected first because mitem_Select and
            // ShowCustomFieldForm take the column index from gridFormat.CurrentRow, not from icol.
            if (icol < 0 || icol >= m_Settings.columns.Count)
                return;
            ColumnFormatBase format = (ColumnFormatBase)m_Settings.columns[icol];
            gridFormatSelectRow(icol);
            gridPreviewSelectColumn(icol);
            ContextMenu menu = new ContextMenu();
            MenuItem item = new MenuItem("Обычные форматы:");
            item.Enabled = false;
            menu.MenuItems.Add(item);
            foreach (ICellParser parser in Predefined.UsualParsers)
                menu.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            item = new MenuItem("Данные об адресе:");
            //для этой секции - особый стиль подрузок
            foreach (ICellParser parser in Predefined.AddressParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            MenuItem mi_LocTypeSeparator = new MenuItem("-");
            item.MenuItems.Add(mi_LocTypeSeparator);
            // The flags are computed at this point, so only menu items created after it use this
            // column's values; the items built above use whatever the previous call left.
            contains_address = NotContainsType(format.Parsers, "Address");
            // True when NotContainsName reports false for at least one of the three given names;
            // this enables the Names-type items.
            contains_names = !NotContainsName(format.Parsers, "Имя")
                             || !NotContainsName(format.Parsers, "Фамилия")
                             || !NotContainsName(format.Parsers, "Отчество");
            //здесь aдреса различного типа только
            foreach (ICellParser parser in Predefined.DataFor)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("ФИО:");
            foreach (ICellParser parser in Predefined.NamesParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            mi_LocTypeSeparator = new MenuItem("-");
            item.MenuItems.Add(mi_LocTypeSeparator);
            foreach (ICellParser parser in Predefined.NamesForParser)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Паспортные данные:");
            foreach (ICellParser parser in Predefined.PassportDataParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Реквизиты организации:");
            foreach (ICellParser parser in Predefined.RussianTaxInfoParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Банковские реквизиты:");
            foreach (ICellParser parser in Predefined.BankAccountParser)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Личные данные:");
            foreach (ICellParser parser in Predefined.PersonalDataParser)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Данные об организации:");
            foreach (ICellParser parser in Predefined.OrganizationInfoParser)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            // One entry per custom-field parser. Its caption lists the column's current custom
            // fields, and clicking it opens ShowCustomFieldForm instead of toggling a parser.
            foreach (ICellParser customFormat in Predefined.CustomFieldsParser)
            {
                IList<ICellParser> customFields = GetCustomFields(format.Parsers);
                string[] names = new string[customFields.Count];
                for (int i = 0; i < customFields.Count; i++)
                    names[i] = customFields[i].Name;
                string text = string.Empty;
                if (customFields.Count > 0)
                    text = string.Format("Пользовательские поля: {0}", string.Join(", ", names));
                else
                    text = "Ввести пользовательское поле";
                item = new MenuItem(text);
                item.Click += ShowCustomFieldForm;
                menu.MenuItems.Add(item);
            }

            item = new MenuItem("Умные правила распознавания:");
            item.Enabled = false;
            // BarBreak starts a new menu column, so the smart parsers appear beside the groups
            // above.
            item.BarBreak = true;
            menu.MenuItems.Add(item);

            foreach (ICellParser parser in Predefined.SmartParsers)
                menu.MenuItems.Add(CreateMenuItem(parser, format.Parsers));
            // The menu opens 30 pixels above the click point.
            pos.Y = pos.Y - 30;
            menu.Show(ctrl, pos);
        }

        /// <summary>
        /// Показывает форму для ввода пользовательских полей
        /// </summary>
        /// <param name="o"></param>
        /// <param name="e"></param>
        protected override void ShowCustomFieldForm(object o, EventArgs e)
        {
            // Only a null sender is rejected; the column comes from gridFormat's current row, not
            // from the clicked item.
            if (o == null)
                return;
            int i = ((DataRow)gridFormat.CurrentRow).Index;
            ColumnFormatBase format = (ColumnFormatBase)m_Settings.columns[i];
            ArrayList parsers = format.Parsers;
            string columnHeader = string.Empty;
            int index = 0;
            // The header is the source column name at the same position; if no name sits at that
            // index the header stays empty.
            foreach (string columnName in m_Source.GetColumnNames())
            {
                if (index++ == i)
                {
                    columnHeader = columnName;
                    break;
                }
            }
            SetCustomFieldForm form = new SetCustomFieldForm();
            //Проверка столбца на принадлежность к пользовательскому полю implicit
            if (!Regex.IsMatch(columnHeader, UCCustomFields.CustomFieldNamePattern))
            {
                // Each character that fails CustomFieldNamePattern on its own becomes a space, so
                // the header keeps its length.
                StringBuilder columnHeaderBuilder = new StringBuilder(columnHeader);
                for (int s = 0; s < columnHeaderBuilder.Length; s++)
                    if (!Regex.IsMatch(columnHeaderBuilder[s].ToString(), UCCustomFields.CustomFieldNamePattern))
                        columnHeaderBuilder[s] = ' ';
                columnHeader = columnHeaderBuilder.ToString();
            }
            // Existing custom field names take precedence over the header as the suggested value.
            form.CustomFieldName = string.IsNullOrEmpty(format.CustomFieldNames) ? columnHeader : format.CustomFieldNames;
            if (form.ShowDialog() == DialogResult.OK)
            {
                // Keeps every parser that is not a CustomFieldFormatBase, then adds one
                // CustomFieldFormat per trimmed name; blank names are dropped.
                IList<ICellParser> parsers2 = new List<ICellParser>();
                foreach (ICellParser parser in parsers)
                {
                    if (!typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType()))
                    {
                        parsers2.Add(parser);
                    }
                }
                foreach (string columnName in form.CustomFieldCollection)
                {
                    string name = columnName.Trim();
                    if (!string.IsNullOrEmpty(name))
                        parsers2.Add(new CustomFieldFormat(name));
                }                
                // The list is refilled in place because it is the same ArrayList object as
                // format.Parsers held in the settings.
                parsers.Clear();
                foreach (ICellParser parser in parsers2)
                    parsers.Add(parser);
                UpdateColumnAfterChanging(i);
            }
        }

        protected override MenuItem CreateMenuItem(ICellParser parser, ArrayList parsers)
        {
            MenuItem item = new MenuItem(parser.Name);
            // Checked uses ArrayList.Contains on the column's parsers. Address-type items are
            // enabled only while contains_address is false and Names-type items only while
            // contains_names is true; other items stay enabled.
            item.Checked = parsers.Contains(parser);
            if (parser.Type == "Address")
                item.Enabled = !contains_address;
            if (parser.Type == "Names")
                item.Enabled = contains_names;
            item.Click += mitem_Select;
            return item;
        }

        protected override void mitem_Select(object sender, EventArgs e)
        {
            // The parser is looked up by the item's caption, so captions must equal parser names
            // in TableParsers. An existing parser is removed along with its dependents; a missing
            // one is added with its default companion.
            MenuItem m = (MenuItem)sender;
            string m_text = m.Text;
            int icol = ((DataRow)gridFormat.CurrentRow).Index;
            ColumnFormatBase format = (ColumnFormatBase)m_Settings.columns[icol];
            ArrayList parsers = format.Parsers;
            ICellParser cellParser = PredefinedIns.TableParsers.FindParserByName(m_text);
            if (parsers.Contains(cellParser))
            {
                parsers.Remove(cellParser);
                // These checks run after the removal, because parsers is format.Parsers itself. A
                // removed parser accepted by IsAddress, with fewer than two parsers left, triggers
                // DeleteType for Address. A removed Address-type parser that IsAddress rejects
                // triggers DeleteName for Address once NotContainsType finds no Address type left.
                if (ParsersForColumnForm.IsAddress(m_text))
                {
                    if (format.Parsers.Count < 2)
                        DeleteType(parsers, "Address");
                }
                else
                {
                    if (cellParser.Type == "Address")
                    {
                        if (NotContainsType(parsers, "Address"))
                            DeleteName(parsers, "Address");
                    }
                }
                // Name parsers follow the same pattern. With fewer than two parsers left,
                // DeleteType runs for Names. Removing either full-name parser, once neither
                // remains, drops one first, last and middle name parser each through DeleteName.
                if (ParsersForColumnForm.IsFirstName(m_text) || ParsersForColumnForm.IsLastName(m_text) || ParsersForColumnForm.IsMiddleName(m_text))
                {
                    if (format.Parsers.Count < 2)
                        DeleteType(parsers, "Names");
                }
                else
                {
                    if (cellParser.Name == "ФИО руководителя" || cellParser.Name == "ФИО физического лица")
                    {
                        if (NotContainsName(parsers, "ФИО руководителя") && NotContainsName(parsers, "ФИО физического лица"))
                        {
                            DeleteName(parsers, "FirstName");
                            DeleteName(parsers, "LastName");
                            DeleteName(parsers, "MiddleName");
                        }
                    }
                }
            }
            else
            {
                //если ни одного другого адреса нет, то ставим по умолчанию юр.адрес
                if (ParsersForColumnForm.IsAddress(m_text) && NotContainsType(parsers, "Address"))
                {
                    // The default companion is appended before the clicked parser, so the front
                    // insertion below puts the clicked parser ahead of it.
                    parsers.Add(PredefinedIns.TableParsers.FindParserByName("Юридический адрес", Predefined.DataFor));
                }
                else if (ParsersForColumnForm.IsFirstName(m_text) || ParsersForColumnForm.IsLastName(m_text) || ParsersForColumnForm.IsMiddleName(m_text))
                {
                    if (NotContainsType(parsers, "Names"))
                        parsers.Add(PredefinedIns.TableParsers.FindParserByName("ФИО физического лица", Predefined.NamesForParser));
                }
                // Address and single-name parsers go to the front and everything else is appended.
                // Example: the list [p1, p2] and a click on an item accepted by IsAddress whose
                // Type is Address, with no Address type present, become [p1, p2, Юридический
                // адрес] and then [clicked, p1, p2, Юридический адрес].
                if (cellParser.Type != "Address" && cellParser.Type != "FirstName" && cellParser.Type != "MiddleName" && cellParser.Type != "LastName")
                {
                    parsers.Add(cellParser);
                }
                else
                { // вставка первым номером
                    // Copy, clear and re-add keep the same ArrayList object while placing the new
                    // parser first.
                    ArrayList copy = new ArrayList();
                    CopyArrayList(parsers, copy);
                    parsers.Clear();
                    parsers.Add(cellParser);
                    CopyArrayList(copy, parsers);
                }
            }
            UpdateColumnAfterChanging(icol);
        }

        private void DeleteName(ArrayList parsers, string type)
        {
            // Matches are gathered in a separate list and then passed to DeleteParser with the
            // column's list, so the list being enumerated is not changed during the loop. For
            // Address, every parser accepted by IsAddress is collected. For the three name types
            // the loop stops at the first match, and any other type value stops it at the first
            // parser with nothing collected.
            ArrayList arrayADReal = new ArrayList();
            foreach (ICellParser parser in parsers)
            {
                switch (type)
                {
                    case "Address":
                        if (ParsersForColumnForm.IsAddress(parser.Name))
                            arrayADReal.Add(parser);
                        continue;
                    case "FirstName":
                        if (ParsersForColumnForm.IsFirstName(parser.Name))
                        {
                            arrayADReal.Add(parser);
                            break;
                        }
                        else
                            continue;
                    case "MiddleName":
                        if (ParsersForColumnForm.IsMiddleName(parser.Name))
                        {
                            arrayADReal.Add(parser);
                            break;
                        }
                        else
                            continue;
                    case "LastName":
                        if (ParsersForColumnForm.IsLastName(parser.Name))
                        {
                            arrayADReal.Add(parser);
                            break;
                        }
                        else
                            continue;
                }
                break;
            }
            DeleteParser(arrayADReal, parsers);
        }
        #endregion
    }
}
