/*
 * Adjusts the column-format import step and the wizard form for one import setup. The step builds
 * a reduced context menu of cell parsers for a column from the Predefined lists, making each item
 * with CreateMenuItem against that column's current parsers, and sends column editing to the base
 * menu routine. The wizard form builds StepAssemblyGARTARO, sets the home organisation on it,
 * switches SubjectUtil to three-address mode and then calls Init.
 */
using Xceed.Grid;
using GALRIRIX.Economic.Import;
using GALRIRIX.Common.UI.Dialogs;
using System.Windows.Forms;
using Xceed.Grid.Editors;
using System.Drawing;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects.Import
{
    #region Step_Format
    public class Step_FormatForColumnsGARTARO : Step_FormatForColumns
    {
        public override PredefinedBase PredefinedIns
        {
            get
            {
                // Every call returns the shared Predefined.Instance.
                return Predefined.Instance;
            }
        }

        protected Settings Settings
        {
            get
            {
                // The `as` cast gives null when m_Settings is not of this Settings type.
                return m_Settings as Settings;
            }
        }


        /// <summary>
        /// Reduced menu. Full and short name formats and AddressReal are left out, and it has no
        /// passport, personal, organization or custom field sections.
        /// </summary>
        protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos)
        {
            // An index outside the column list returns without showing a menu.
            if (icol < 0 || icol >= m_Settings.columns.Count)
                return;
            ColumnFormatBase format = (ColumnFormatBase)m_Settings.columns[icol];
            // The format row and the preview column are selected so the user can see which column
            // the menu applies to.
            gridFormatSelectRow(icol);
            gridPreviewSelectColumn(icol);
            ContextMenu menu = new ContextMenu();
            // This header item is disabled; the usual parsers are then added at the top level
            // under it.
            MenuItem item = new MenuItem("Обычные форматы:");
            item.Enabled = false;
            menu.MenuItems.Add(item);
            foreach (ICellParser parser in Predefined.UsualParsers)
            {
                if (!(parser is NameToFormat) && !(parser is ShortNameFormat))
                    menu.MenuItems.Add(CreateMenuItem(parser, format.Parsers));
            }

            item = new MenuItem("Данные об адресе:");
            //для этой секции - особый стиль подрузок
            foreach (ICellParser parser in Predefined.AddressShortParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            MenuItem mi_LocTypeSeparator = new MenuItem("-");
            item.MenuItems.Add(mi_LocTypeSeparator);
            // Set before the address and name items are created, because CreateMenuItem reads
            // these flags.
            contains_address = NotContainsType(format.Parsers, "Address");
            // True when any one of the three name parts is already among the column's parsers.
            contains_names = !NotContainsName(format.Parsers, "Имя")
                             || !NotContainsName(format.Parsers, "Фамилия")
                             || !NotContainsName(format.Parsers, "Отчество");
            //здесь aдреса различного типа только
            foreach (ICellParser parser in Predefined.DataFor)
                if (!(parser is AddressReal))
                    item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            // Names submenu: the name parsers, a separator, then the NamesForParser entries.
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
            foreach (ICellParser parser in Predefined.RussianTaxInfoShortParsers)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            item = new MenuItem("Банковские реквизиты:");
            foreach (ICellParser parser in Predefined.BankAccountParser)
                item.MenuItems.Add(CreateMenuItem(parser, format.Parsers));

            menu.MenuItems.Add(item);

            // BarBreak starts a new column in the menu. The header is disabled, and the smart
            // parsers follow it at the top level.
            item = new MenuItem("Умные правила распознавания:");
            item.Enabled = false;
            item.BarBreak = true;
            menu.MenuItems.Add(item);
            foreach (ICellParser parser in Predefined.SmartParsers)
                menu.MenuItems.Add(CreateMenuItem(parser, format.Parsers));
            // The menu opens 30 pixels above the requested point, in coordinates of ctrl.
            pos.Y = pos.Y - 30;
            menu.Show(ctrl, pos);
        }

        /// <summary>
        /// Editing a column here goes to the base class's context-menu routine instead of the
        /// parsers form.
        /// </summary>
        protected override void EditFormatsForColumnNumber(int icol)
        {
            base.RunContextMenuForColumnNumber(icol);
        }
    }
    #endregion

    #region WizardForm
    public class WizardFormGARTARO : WizardFormBase
    {
        /// <summary>
        /// Built once in the constructor; CreateImportWizard returns this same instance on every
        /// call.
        /// </summary>
        private WizardBase m_ImportWizard;

        public WizardFormGARTARO(ImportSettings import_settings)
            : base(import_settings, false)
        {
            // The home organisation must be set before the wizard is stored and Init runs.
            StepAssemblyGARTARO stepAssemblyGARTARO = new StepAssemblyGARTARO(ImportSettings);
            // Зашиваем координаты домашней организации
            stepAssemblyGARTARO.SetHome(ImportSettings); 
            m_ImportWizard = stepAssemblyGARTARO;
            // Static setting that applies to every later use of SubjectUtil, not only to this
            // wizard.
            SubjectUtil.isFullAddressed = true;
            Init();
        }

        protected override WizardBase CreateImportWizard()
        {
            return m_ImportWizard;
        }
    }
    #endregion
}
