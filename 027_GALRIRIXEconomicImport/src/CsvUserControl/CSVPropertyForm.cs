using System;
using System.Text;
using System.Windows.Forms;
using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Import.CsvUserControl
{
    /// <summary>
    /// Форма свойств для csv файла
    /// </summary>
    public partial class CSVPropertyForm : Form
    {
        /// <summary>
        /// Set only by Init; ApplyBtn_Click calls through it without a null check, so Init must run
        /// before the Apply button can be pressed.
        /// </summary>
        private IApply Delegate;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        public CSVPropertyForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Инициализация класса
        /// </summary>
        /// <param name="apply">Класс - слушатель события применения изменений</param>
        public void Init(IApply apply)
        {
            Delegate = apply;
        }

        /// <summary>
        /// Настройка параметров кодировки и загрузки
        /// </summary>
        /// <param name="data">Свойства параметров запуска загрузки из CSV файла</param>
        /// <param name="pathToCsv">Путь к файлу</param>
        public void DataLoad(ref CSVProperties data, string pathToCsv)
        {
            // Beginning is set before BegginingMax can change here, so a saved line number above
            // the control's current maximum is passed straight to the NumericUpDown.
            Step_Import.Beginning = data.StartWithLineNumber;
            Step_Import.Encoding = data.Encoding;
            Step_Import.FloodDelimiter = data.FloodDelimiter;
            Step_Import.Delimiter = data.Delimiter;
            Step_Import.LimiterString = data.EndString;
            Step_Import.PathToCsv = pathToCsv;
        }

        /// <summary>
        /// Сохранить данные
        /// </summary>
        /// <param name="data">Свойства параметров запуска загрузки из CSV файла</param>
        public void DataSave(ref CSVProperties data)
        {
            data.StartWithLineNumber = Step_Import.Beginning;
            data.Encoding = Step_Import.Encoding;
            data.Delimiter = Step_Import.Delimiter;
            data.EndString = Step_Import.LimiterString;
            data.FloodDelimiter = Step_Import.FloodDelimiter;
        }

        /// <summary>
        /// Гетер/Сетер StartWithLineMax
        /// </summary>
        public int StartWithLineMax
        {
            get { return Step_Import.BegginingMax; }
            set { Step_Import.BegginingMax = value; }
        }

        /// <summary>
        /// Обработка нажатия "Применить"
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ApplyBtn_Click(object sender, EventArgs e)
        {
            // Save runs before Apply, so the listener can store the dialog's current values before
            // acting on them.
            Delegate.Save();
            Delegate.Apply();
        }
    }
}
