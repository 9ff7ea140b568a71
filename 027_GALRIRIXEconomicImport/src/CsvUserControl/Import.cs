/*
 * A WinForms user control that edits the CSV import settings and shows a preview of the file. The
 * settings are the delimiter, the quote character (LimiterString), the encoding, the start line
 * and whether consecutive delimiters count as one. Each public property converts between a typed
 * value and the state of its control. The preview reloads on the control's Load event and whenever
 * the encoding selection changes, reading the file at PathToCsv as it is at that moment. The
 * delimiter list behaves as a single choice: checking one item unchecks the others.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Security.Permissions;

namespace GALRIRIX.Economic.Import.CsvUserControl
{
    /// <summary>
    /// Класс - рабочая область для окна CSVPropertyForm
    /// </summary>
    public partial class Import : UserControl
    {
        /// <summary>
        /// Stored as given with no checks; it is read only by LoadFileEncoding when the preview is
        /// rebuilt.
        /// </summary>
        private string pathToCsv;
        /// <summary>
        /// Путь к файлу
        /// </summary>
        public string PathToCsv
        {
            get { return pathToCsv; }
            set { pathToCsv = value; }
        }
        /// <summary>
        /// Конструктор класса
        /// </summary>
        public Import()
        {
            InitializeComponent();
            // The Encoding and LimiterString getters read SelectedItem, so both combo boxes start
            // with their first item selected rather than with no selection.
            EncodingBox.SelectedIndex = 0;
            EndStringBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Обработка изменения выбора в списке символов-разделителей
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DelimiterBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The item just clicked stays as it is and every other item is unchecked, which makes
            // the checked list single-choice.
            ClearOtherItems((sender as CheckedListBox).SelectedIndex);
            // Index 4 is the "другой:" entry, whose character comes from the OtherDelimiter text
            // box. Choosing any other entry clears that box.
            if ((sender as CheckedListBox).SelectedIndex == 4)
            {
                OtherDelimiter.Focus();
            }
            else
            {
                OtherDelimiter.Text = "";
            }
        }

        /// <summary>
        /// Снимает отметку со всех символов-разделителей, кроме текущего
        /// </summary>
        /// <param name="CurrentIndex">Текущий индекс</param>
        private void ClearOtherItems(int CurrentIndex)
        {
            for (int i = 0; i < DelimiterBox.Items.Count; i++)
            {
                if (CurrentIndex != i)
                    DelimiterBox.SetItemChecked(i, false);
            }
        }

        /// <summary>
        /// Обработка события Leave, если не были выбраны символы-разделители, то происходило предупреждение
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void GroupDelimiterBox_Leave(object sender, EventArgs e)
        {
            // Scans for the first checked item; if none is checked, CurrentIndex ends at
            // Items.Count (5), which the index-4 check below does not match.
            int CurrentIndex = 0;
            for (; CurrentIndex < DelimiterBox.Items.Count; CurrentIndex++)
            {
                if (DelimiterBox.GetItemChecked(CurrentIndex))
                    break;
            }

            // Two separate warnings: one when nothing is checked, and one when the custom entry is
            // checked but its text box is empty. Each warning moves focus back to the field that
            // needs input.
            if (DelimiterBox.CheckedItems.Count == 0)
            {
                MessageBox.Show("Вы не выбрали символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                GroupDelimiterBox.Focus();
            }
            if (CurrentIndex == 4 && OtherDelimiter.Text.Length == 0)
            {
                MessageBox.Show("Пожалуйста, введите ваш символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                OtherDelimiter.Focus();
            }
        }

        /// <summary>
        /// Считать файл и применить выбранную кодировку
        /// </summary>
        /// <param name="encoding">Выбранная кодировка</param>
        private string LoadFileEncoding(string encoding)
        {
            string result;
            try
            {
                // Any failure here is caught and the preview becomes an empty string. That covers
                // denied permission, a null or missing path, an unparsable prefix and an unknown
                // code page.
                FileIOPermission f = new FileIOPermission(FileIOPermissionAccess.Read, PathToCsv);
                f.Demand();
                StringBuilder Buffer = new StringBuilder();
                // Reads at most 20 lines. Each line is re-terminated with '\n', so the preview
                // never shows the file's original line endings.
                int count = 20;
                // The code page is the number before the colon, e.g. "65001: UTF-8" splits to
                // "65001", which passed to GetEncoding gives UTF-8.
                int numberEncoding = int.Parse(encoding.Split(':')[0]);
                System.Text.Encoding enc = System.Text.Encoding.GetEncoding(numberEncoding);
                using (StreamReader sR = new StreamReader(PathToCsv, enc))
                {
                    for (int i = 0; i < count; ++i)
                    {
                        if (sR.EndOfStream)
                            break;
                        Buffer.Append(sR.ReadLine() + '\n');
                    }
                }
                result = Buffer.ToString();
            }
            catch
            {
                result = string.Empty;
            }
            return result;
        }

        /// <summary>
        /// Загружает предосмотр файла в выбранной кодировке
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PreviewBox_VisibleChanged(object sender, EventArgs e)
        {
            // Wired in the designer to the control's Load event and called from
            // EncodingBox_SelectedValueChanged, so the preview follows the current Encoding
            // selection.
            Preview = LoadFileEncoding(Encoding);
        }

        /// <summary>
        /// Предосмотр файла
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void EncodingBox_SelectedValueChanged(object sender, EventArgs e)
        {
            PreviewBox_VisibleChanged(null, null);
        }

        /// <summary>
        /// Предосмотр файла
        /// </summary>
        public string Preview
        {
            get { return PreviewBox.Text; }
            set { PreviewBox.Text = value; }
        }

        /// <summary>
        /// Начать с
        /// </summary>
        public int BegginingMax
        {
            // NumericUpDown.Maximum is a decimal, so it is cast to int here.
            get { return (int)BeginningBox.Maximum; }
            set { BeginningBox.Maximum = value; }
        }

        /// <summary>
        /// Начинать со строки номер
        /// </summary>
        public int Beginning
        {
            get
            {
                return (int)BeginningBox.Value;
            }
            set
            {
                // Values below Minimum (1 in the designer) are clamped, e.g. 0 from a default
                // CSVProperties becomes 1. A value above BegginingMax is passed to NumericUpDown
                // unchanged, and NumericUpDown rejects values outside Minimum..Maximum with
                // ArgumentOutOfRangeException.
                if (value < (int)BeginningBox.Minimum)
                {
                    BeginningBox.Value = BeginningBox.Minimum;
                    return;
                }
                BeginningBox.Value = value;
            }
        }

        /// <summary>
        /// Кодировка
        /// </summary>
        public string Encoding
        {
            get
            {
                return EncodingBox.SelectedItem.ToString();
            }
            set
            {
                // Null leaves the selection unchanged. Otherwise the value is matched as a
                // case-insensitive substring of every item, and the loop does not stop, so the
                // last match wins. For example, "866" matches both "20866: ..." (index 3) and
                // "866: ..." (index 4), so index 4 ends up selected.
                if (value != null)
                {
                    for (int i = 0; i < EncodingBox.Items.Count; i++)
                    {
                        if (EncodingBox.Items[i].ToString().ToLower().IndexOf(value.ToLower()) >= 0)
                        {
                            EncodingBox.SelectedIndex = i;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Символом-разделителем является
        /// </summary>
        public char Delimiter
        {
            get
            {
                // Finds the first checked item; with none checked, i becomes 5 and the switch
                // falls to the default ','.
                int i = 0;
                for (; i < DelimiterBox.Items.Count; i++)
                {
                    if (DelimiterBox.GetItemChecked(i))
                        break;
                }
                switch (i)
                {
                    case 0:
                        return '\t';
                    case 1:
                        return ';';
                    case 2:
                        return ',';
                    case 3:
                        return ' ';
                    // The custom entry yields the first character of its text box. If the box is
                    // empty, it breaks out of the switch and also returns ','.
                    case 4:
                        if (OtherDelimiter.Text.Length != 0)
                            return OtherDelimiter.Text[0];
                        else
                            break;
                    default:
                        break;
                }
                return ',';
            }
            set
            {
                switch (value)
                {
                    case '\t':
                        DelimiterBox.SetItemChecked(0, true);
                        ClearOtherItems(0);
                        break;
                    case ';':
                        DelimiterBox.SetItemChecked(1, true);
                        ClearOtherItems(1);
                        break;
                    case ',':
                        DelimiterBox.SetItemChecked(2, true);
                        ClearOtherItems(2);
                        break;
                    case ' ':
                        DelimiterBox.SetItemChecked(3, true);
                        ClearOtherItems(3);
                        break;
                    default:
                        // Any character other than the four predefined ones goes into the custom
                        // text box, and item 4 is checked.
                        OtherDelimiter.Text = value.ToString();
                        DelimiterBox.SetItemChecked(4, true);
                        ClearOtherItems(4);
                        break;
                }
            }
        }

        /// <summary>
        /// Ограничитель строк
        /// </summary>
        public char LimiterString
        {
            get
            {
                // Items are single characters, so this returns '"' or '\''.
                return EndStringBox.SelectedItem.ToString()[0];
            }
            set
            {
                // Because each item is one character, only an exact match selects an item. A
                // character not in the list leaves the current selection unchanged, which starts
                // at '"' from the constructor.
                for (int i = 0; i < EndStringBox.Items.Count; i++)
                {
                    if (EndStringBox.Items[i].ToString().IndexOf(value) >= 0)
                    {
                        EndStringBox.SelectedIndex = i;
                    }
                }
            }
        }

        /// <summary>
        /// Считать последовательные разделители одним
        /// </summary>
        public bool FloodDelimiter
        {
            // Maps directly to the checkbox; this control does not use the value in the preview.
            get { return FloodDelimiterBox.Checked; }
            set { FloodDelimiterBox.Checked = value; }
        }
    }
}
