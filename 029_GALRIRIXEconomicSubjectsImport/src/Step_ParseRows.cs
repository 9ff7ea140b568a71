/*
 * Supplies the subject-import row-parsing step. Its preview rows are SubjectPreviewRow objects and
 * its panel selector yields one fixed panel. Before parsing, FixParsers offers to reuse existing
 * name columns for the Name and ShortName parsers, with the second offer depending on the static
 * ParsersForColumnForm.IsNaturalPerson flag set when column formats are saved.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    #region Step_ParseRows
    public class Step_ParseRows : Step_ParseRowsBase
    {
        private ISelectPanelItem m_SelectPanelItem;

        protected override ISelectPanelItem DefaultSelectPanelItem
        {
            get
            {
                // Created on first use and reused for every later call.
                if (m_SelectPanelItem == null)
                    m_SelectPanelItem = new SelectPanelItem();
                return m_SelectPanelItem;
            }
        }

        protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note)
        {
            return new SubjectPreviewRow(settings, orow, cvmap, itypecolumn, note);
        }

        protected override void FixParsers()
        {
            // Each suggestion only adds parsers to an existing column, and only after the user
            // answers Yes; declining changes nothing.
            ColumnFormatBase column;
            //нету форматов для наименования
            if (m_Settings.FindColumnForParser(NameFormat.Instance) == null)
            {
                // A ShortName column, when no column has a Name parser, is offered as the Name
                // column too.
                if ((column = m_Settings.FindColumnForParser(ShortNameFormat.Instance)) != null)
                {
                    if (MessageBox.Show("Назначить для распознавания поля \"Наименование\" тот же столбец,\r\nчто и для \"Сокр. наименование\"?", "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        column.Parsers.Add(NameFormat.Instance);
                }
            }

            ColumnFormat one = (ColumnFormat)m_Settings.FindColumnForParser(LastFirstMiddleNameParser.Instance);
            ColumnFormat two = (ColumnFormat)m_Settings.FindColumnForParser(FirstNameFormat.Instance);
            // Only for legal persons and only while no column has ShortNameFormat; the column with
            // the full-name parser is preferred over the first-name column, and it receives both
            // ShortNameFormat and NameFormat.
            if (ParsersForColumnForm.IsNaturalPerson == false)
            {
                if (m_Settings.FindColumnForParser(ShortNameFormat.Instance) == null)
                {
                    if (one != null || two != null)
                    {
                        string text = "Назначить для распознавания поля \"Сокр. наименование:\" тот же столбец,\r\nчто и для";
                        text += (one != null) ? " \"Распознать: ФИО\"?" : " \"Имя\"?";
                        if (MessageBox.Show(text, "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            column = (one != null) ? one : two;
                            column.Parsers.Add(ShortNameFormat.Instance);
                            column.Parsers.Add(NameFormat.Instance);
                        }
                    }
                }
            }
        }
    }
    #endregion

    #region SelectPanelItem
    /// <summary>
    /// Always offers a single MinimumPEProPanel panel, whatever type is requested.
    /// </summary>
    public class SelectPanelItem : ISelectPanelItem
    {
        private PanelItem[] m_Panels;
        public PanelItem[] Panels
        {
            get
            {
                // Built once on first access, so every call shares the same panel instance.
                if (m_Panels == null)
                    m_Panels = new PanelItem[] { new GALRIRIX.Economic.Subjects.UI.MinimumPEProPanel() };
                return m_Panels;
            }
        }

        public PanelItem SelectPanel(System.Type type)
        {
            return Panels.First<PanelItem>();
        }
    }
    #endregion
}
