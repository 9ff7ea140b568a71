/*
 * Two wizard-step user controls for an import. Step_ChooseTable lists the tables of a source
 * batch, shows a preview of up to about 50 rows of the chosen table in a grid, and lets the user
 * pick the first line to import by clicking a row or using the counter. DataLoad fills the
 * controls from a settings object and DataSave writes the chosen table, first line and column
 * names back into it. For CSV-type sources a button instead opens a property form whose result is
 * saved and then applied through the step assembly. Step_ConflictsBase shows a list of conflicts
 * and offers to save it through an export hook that subclasses override.
 */
using System;
using System.Threading;
using System.ComponentModel;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;
using log4net;
using System.Reflection;
using DataRow = Xceed.Grid.DataRow;

namespace GALRIRIX.Economic.Import
{
	#region StepChooseTable
	/// <summary>
	/// Summary description for Step_ChooseTable.
	/// </summary>
	public class Step_ChooseTable : System.Windows.Forms.UserControl,
        GALRIRIX.Economic.Import.CsvUserControl.IApply
    {
        private static readonly ILog log =
    LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        #region Methods
		public Step_ChooseTable()
		{
			InitializeComponent();
		}

        /// <summary>
        /// Settings passed to DataLoad; the CSV property form edits its CsvProperty by reference.
        /// </summary>
        private SettingsBase m_Settings;
        private string m_file_name;
        private int m_idCount;
        /// <summary>
        /// One property form is kept for the life of the control and reused on each button click.
        /// </summary>
        private GALRIRIX.Economic.Import.CsvUserControl.CSVPropertyForm m_CsvPropertyForm = new GALRIRIX.Economic.Import.CsvUserControl.CSVPropertyForm();
        /// <summary>
        /// Preview row limit; the worker stops once the table holds more than this, so up to 51
        /// rows can appear.
        /// </summary>
        public const int MaxRowInTable = 50;

		/// <summary>
		/// LoadTexts must run before LoadComboBoxTables, because selecting a table fires
		/// Load_cboxTableNames, which reads ChoosingFirstLineEnabled to decide whether to hook row
		/// clicks. That selection also resets the counter to 1, so the saved first line is restored
		/// only afterwards.
		/// </summary>
		public void DataLoad(ISourceBatch source_batch, SettingsBase settings)
		{
            m_Settings = settings;
            m_SourceBatch = source_batch;
            m_idCount = source_batch.GetSource(0).Count;
			LoadTexts();

			this.LoadComboBoxTables(settings.start_page);

			ctrlFirstLine.Value = settings.first_line + 1;

            // For the three CSV-like source types the table picker and first-line panel are hidden
            // and the CSV settings panel is shown instead.
            bool is_idTable = (settings.type == SourceType.CSV) || (settings.type == SourceType.OpenOfficeScv) || (settings.type == SourceType.CSV_AO);

            pnlFirstLine.Visible = !is_idTable;
            lFirstLine.Visible = !is_idTable;
            cboxTableNames.Visible = !is_idTable;

            CsvPanel.Visible = is_idTable;
            if (is_idTable)
            {
                m_file_name = settings.file_name;
            }
		}

		/// <summary>
		/// The counter is 1-based and settings.first_line is 0-based, so a counter of 3 is stored
		/// as 2.
		/// </summary>
		public void DataSave(SettingsBase settings)
		{
			settings.first_line = (int) ctrlFirstLine.Value - 1;

            // A different table makes the old column formats meaningless, so they are dropped.
            if (settings.start_page != cboxTableNames.SelectedIndex)
			{
				settings.columns.Clear();
			}

            settings.start_page = cboxTableNames.SelectedIndex;

            ISource source = m_SourceBatch.GetSource(cboxTableNames.SelectedIndex);
            ISourceRow first_line_row = null;

            // The enumerator is moved once and then first_line - 1 more times; with first_line 2
            // it makes two moves and stops on the second row. With first_line 0 or 1 it stays on
            // the first row.
            if (m_SourceBatch.WantChooseFirstLine)
            {
                IEnumerator enumerator = source.GetRows().GetEnumerator();
                enumerator.MoveNext();
                for (int i = 0; i < settings.first_line - 1; ++i)
                {
                    enumerator.MoveNext();
                }
                first_line_row = (ISourceRow)enumerator.Current;

            }



            // If the column count differs, the list is replaced; otherwise existing column formats
            // are reused by position and only their Name is overwritten.
            if (settings.columns.Count != ((IList)source.GetColumnNames()).Count)
            {
                settings.columns = new ArrayList();
            }

            int index = 0;
            foreach (string columnName in source.GetColumnNames())
            {
                ColumnFormatBase col;
                if (index < settings.columns.Count)
                {
                    col = (ColumnFormatBase)settings.columns[index];
                }
                else
                {
                    col = settings.CreateColumn();
                    settings.columns.Add(col);
                }

                // A null column name is filled from the cell at the same index in the row picked
                // above.
                col.Name = columnName == null ? first_line_row.GetColumnValue(index) : columnName;
                ++index;
            }
		}


		#region LoadTexts 
		private void LoadTexts()
		{
            lTableName.Text = m_SourceBatch.SourceTitle;

            ChoosingFirstLineEnabled = m_SourceBatch.WantChooseFirstLine;
		}
		#endregion

        private bool m_ChoosingFirstLineEnabled;
        /// <summary>
        /// Setting this also rearranges the layout. When enabled, the table picker starts at x 60
        /// and ends at the first-line panel's left edge (338 - 60 = 278 wide). When disabled, it
        /// starts at x 88 and reaches the panel's right edge (338 + 255 - 88 = 505 wide).
        /// </summary>
        private bool ChoosingFirstLineEnabled
        {
            get
            {
                return m_ChoosingFirstLineEnabled;
            }

            set
            {
                m_ChoosingFirstLineEnabled = value;
                if( m_ChoosingFirstLineEnabled)
                {
                    pnlFirstLine.Visible = true;
                    cboxTableNames.Location = new Point(
                        60,
                        12);
                    cboxTableNames.Size = new Size(
                        pnlFirstLine.Location.X - cboxTableNames.Location.X,
                        21);
                            lGrid.Text = "Предварительный просмотр данных; нажмите мышкой на строке, с которой следует начать импорт";
                }
                else
                {
                    pnlFirstLine.Visible = false;
                    cboxTableNames.Location = new Point(
                        88,
                        12);
                    cboxTableNames.Size = new Size(
                        pnlFirstLine.Location.X + pnlFirstLine.Width - cboxTableNames.Location.X ,
                        21);
                    lGrid.Text = "Предварительный просмотр данных";
                }

            }
            
        }

        /// <summary>
        /// Releases the source batch; Dispose does the same.
        /// </summary>
        public void Close()
        {
            if (m_SourceBatch != null)
                m_SourceBatch.Dispose();
        }
        #region OtherMethods
        #endregion

        #region FillSourcePropertyValuesFromForm
        #endregion
        #endregion

        #region Events
        #region Controls and events settings

        #region Dispose and ds
		/// <summary>
		/// Disposes the designer components and the source batch before the base class, then drops
		/// the property form reference.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components!= null)
			{
				components.Dispose();
			}
            if (m_SourceBatch != null)
            {
                m_SourceBatch.Dispose();
            }			
			base.Dispose(disposing);
            m_CsvPropertyForm = null;   
		}
        #endregion

        #region InitializeComponent
		/// <summary>
		/// Builds the control tree; the CSV panel and its button and link are set up after layout
		/// resumes, with the link hidden.
		/// </summary>
		private void InitializeComponent()
		{
			this.linkSetCsvParam = new System.Windows.Forms.LinkLabel();
            this.CsvPanel = new System.Windows.Forms.Panel();
            this.btnCssvSetParam = new System.Windows.Forms.Button();
			this.cboxTableNames = new System.Windows.Forms.ComboBox();
			this.lGrid = new System.Windows.Forms.Label();
			this.lFirstLine = new System.Windows.Forms.Label();
			this.ctrlFirstLine = new System.Windows.Forms.NumericUpDown();
			this.pnl = new System.Windows.Forms.Panel();
			this.pnlFirstLine = new System.Windows.Forms.Panel();
			this.lTableName = new System.Windows.Forms.Label();
			this.gridData = new Xceed.Grid.GridControl();
			this.dataRowTemplate = new Xceed.Grid.DataRow();
			this.groupByRowTemplate = new Xceed.Grid.GroupByRow();
			this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
			((System.ComponentModel.ISupportInitialize)(this.ctrlFirstLine)).BeginInit();
			this.pnl.SuspendLayout();
			this.pnlFirstLine.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridData)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
			this.SuspendLayout();
			// 
			// cboxTableNames
			// 
			this.cboxTableNames.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxTableNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxTableNames.Location = new System.Drawing.Point(88, 12);
			this.cboxTableNames.MaxDropDownItems = 15;
			this.cboxTableNames.Name = "cboxTableNames";
			this.cboxTableNames.Size = new System.Drawing.Size(62, 21);
			this.cboxTableNames.TabIndex = 1;
			this.cboxTableNames.SelectedIndexChanged += new System.EventHandler(this.Load_cboxTableNames);
			// 
			// lGrid
			// 
			this.lGrid.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lGrid.Location = new System.Drawing.Point(16, 48);
			this.lGrid.Name = "lGrid";
			this.lGrid.Size = new System.Drawing.Size(560, 16);
			this.lGrid.TabIndex = 3;
			this.lGrid.Text = "Предварительный просмотр (первые 50 из 200)";
			// 
			// lFirstLine
			// 
			this.lFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lFirstLine.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lFirstLine.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lFirstLine.Location = new System.Drawing.Point(6, 16);
			this.lFirstLine.Name = "lFirstLine";
			this.lFirstLine.Size = new System.Drawing.Size(172, 13);
			this.lFirstLine.TabIndex = 0;
			this.lFirstLine.Text = "Начинать импорт со строки:";
			// 
			// ctrlFirstLine
			// 
			this.ctrlFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.ctrlFirstLine.Location = new System.Drawing.Point(186, 12);
			this.ctrlFirstLine.Maximum = new System.Decimal(new int[] {
                                                                          1000000000,
                                                                          0,
                                                                          0,
                                                                          0});
			this.ctrlFirstLine.Minimum = new System.Decimal(new int[] {
                                                                         1,
                                                                         0,
                                                                         0,
                                                                         0});
			this.ctrlFirstLine.Name = "ctrlFirstLine";
			this.ctrlFirstLine.Size = new System.Drawing.Size(60, 20);
			this.ctrlFirstLine.TabIndex = 1;
			this.ctrlFirstLine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.ctrlFirstLine.Value = new System.Decimal(new int[] {
                                                                        1,
                                                                        0,
                                                                        0,
                                                                        0});
			this.ctrlFirstLine.ValueChanged += new System.EventHandler(this.ctlFirstLine_ValueChanged);
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnl.Controls.Add(this.cboxTableNames);
			this.pnl.Controls.Add(this.pnlFirstLine);
			this.pnl.Controls.Add(this.lTableName);
			this.pnl.Controls.Add(this.gridData);
			this.pnl.Controls.Add(this.lGrid);
            this.pnl.Controls.Add(this.CsvPanel);
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 420);
			this.pnl.TabIndex = 0;
			// 
			// pnlFirstLine
			// 
			this.pnlFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlFirstLine.Controls.Add(this.ctrlFirstLine);
			this.pnlFirstLine.Controls.Add(this.lFirstLine);
			this.pnlFirstLine.Location = new System.Drawing.Point(338, 0);
			this.pnlFirstLine.Name = "pnlFirstLine";
			this.pnlFirstLine.Size = new System.Drawing.Size(255, 40);
			this.pnlFirstLine.TabIndex = 2;
			// 
			// lTableName
			// 
			this.lTableName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lTableName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lTableName.Location = new System.Drawing.Point(16, 16);
			this.lTableName.Name = "lTableName";
			this.lTableName.Size = new System.Drawing.Size(80, 16);
			this.lTableName.TabIndex = 0;
			this.lTableName.Text = "Справочник";
			// 
			// gridData
			// 
			this.gridData.AllowCellNavigation = true;
			this.gridData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.gridData.DataRowTemplate = this.dataRowTemplate;
			this.gridData.FixedHeaderRows.Add(this.groupByRowTemplate);
			this.gridData.FixedHeaderRows.Add(this.columnManagerRow1);
			this.gridData.Location = new System.Drawing.Point(16, 64);
			this.gridData.Name = "gridData";
			this.gridData.Size = new System.Drawing.Size(568, 344);
			this.gridData.SynchronizeDetailGrids = false;
			this.gridData.TabIndex = 4;
			// 
			// dataRowTemplate
			// 
			this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.UseVisibleCells;
			this.dataRowTemplate.CanBeCurrent = false;
			// 
			// groupByRowTemplate
			// 
			this.groupByRowTemplate.AllowGroupingModification = false;
			this.groupByRowTemplate.AllowSort = false;
			this.groupByRowTemplate.RowSelector.AllowDrop = false;
			this.groupByRowTemplate.Visible = false;
			this.groupByRowTemplate.VisibleWhenCollapsed = false;
			// 
			// columnManagerRow1
			// 
			this.columnManagerRow1.AllowSort = false;
			// 
			// Step_ChooseTable
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_ChooseTable";
			this.Size = new System.Drawing.Size(600, 420);
			((System.ComponentModel.ISupportInitialize)(this.ctrlFirstLine)).EndInit();
			this.pnl.ResumeLayout(false);
			this.pnlFirstLine.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridData)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
			this.ResumeLayout(false);


            this.CsvPanel.Location = new System.Drawing.Point(16, 15);
            this.CsvPanel.Name = "CsvPanel";
            this.CsvPanel.Size = new System.Drawing.Size(500, 100);
            this.CsvPanel.TabIndex = 10;

            this.CsvPanel.Controls.Add(btnCssvSetParam);
            this.CsvPanel.Controls.Add(this.linkSetCsvParam);

            this.btnCssvSetParam.Location = new System.Drawing.Point(0, 0);
            this.btnCssvSetParam.Name = "CsvProperty";
            this.btnCssvSetParam.Size = new System.Drawing.Size(300, 23);
            this.btnCssvSetParam.TabIndex = 10;
            this.btnCssvSetParam.Text = "Настройка параметров кодировки и разметки";
            this.btnCssvSetParam.UseVisualStyleBackColor = true;
            this.btnCssvSetParam.Click += new System.EventHandler(this.ProperyCsvButton_Click);

            this.linkSetCsvParam.Location = new System.Drawing.Point(btnCssvSetParam.Width + 5, 3);
            this.linkSetCsvParam.Name = "CsvLoad";
            this.linkSetCsvParam.TabIndex = 10;
            this.linkSetCsvParam.Size = new System.Drawing.Size(400, 20);
            this.linkSetCsvParam.Text = "Загрузить настройки из файла";
            this.linkSetCsvParam.Visible = false;
            this.linkSetCsvParam.Click += new System.EventHandler(this.WorkSettingsFile_LinkClick);
		}
		#endregion

        private LinkLabel linkSetCsvParam;
        private Panel CsvPanel;
        private Button btnCssvSetParam;
        public Panel pnl;
        private ComboBox cboxTableNames;
		private Panel pnlFirstLine;
        private NumericUpDown ctrlFirstLine;
        private Label lFirstLine;
        private Label lTableName;
        private Label lGrid;
        private GroupByRow groupByRowTemplate;
		private ColumnManagerRow columnManagerRow1;
		private DataRow dataRowTemplate;
		private GridControl gridData;
		private IContainer components = null;
        
		#endregion

        /// <summary>
        /// Source batch passed to DataLoad; every table lookup and preview goes through it by combo
        /// index.
        /// </summary>
        private ISourceBatch m_SourceBatch;

        #region LoadComboBoxTables
        /// <summary>
        /// The combo's indexes match the batch's source indexes, since names are added in the order
        /// GetSourceNames returns them. Setting SelectedIndex raises SelectedIndexChanged and so
        /// loads the preview. Errors are logged and rethrown.
        /// </summary>
        private void LoadComboBoxTables(int start_page)
        {
            try
            {
                cboxTableNames.Items.Clear();
                IEnumerable names = m_SourceBatch.GetSourceNames();
                foreach (string name in names)
                {
                    cboxTableNames.Items.Add(name);
                }
                if (cboxTableNames.Items.Count > 0)
                {
                    cboxTableNames.SelectedIndex = start_page;
                }
            }
            catch (Exception exc)
            {
                log.Warn("Error : Load_cboxTableNames", exc);
                throw exc;
            }
        }
        #endregion

        #region Public MAIN Method's
        /// <summary>
        /// Hand-off between the calling thread and the worker thread; there is a single set of
        /// these, so only one fill can be under way at a time.
        /// </summary>
        private static bool IsFillDataTable = false;
        private static ISource static_source;
        private static DataTable static_table;
        private static int static_MaxRowInTable;

        /// <summary>
        /// The fill runs on a worker thread while this thread polls every 10 ms and pumps messages
        /// with Application.DoEvents, so the window keeps repainting. The call still returns only
        /// after the worker clears IsFillDataTable, after which the shared references are released.
        /// </summary>
        public static void FillDataTableFragment(ISource source, DataTable table, int MaxRowInTable)
        {
            IsFillDataTable = true;
            static_source = source;
            static_table = table;
            static_MaxRowInTable = MaxRowInTable;
            // этот участок кода (thread)
            // решает проблему с подвисанием таблицы
            // иначе на больших файлах может подвисать
            Thread DataPreviewFill = new Thread(FillDataTableFragment_Threaded);
            DataPreviewFill.Start();
            while (IsFillDataTable)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }
            static_source = null;
            static_table = null;
        }
 
        /// <summary>
        /// Adds one DataTable column per source column name, then copies rows cell by cell. A limit
        /// of -1 means no limit. The finally block always clears the flag so the waiting loop ends
        /// even if copying throws.
        /// </summary>
        public static void FillDataTableFragment_Threaded()
        {
            try
            {
                try
                {
                    int columnCount = 0;
                    foreach (string name in static_source.GetColumnNames())
                    {
                        static_table.Columns.Add(name);
                        ++columnCount;
                    }

                    foreach (ISourceRow row in static_source.GetRows())
                    {
                        System.Data.DataRow data = static_table.NewRow();

                        for (int index = 0; index < columnCount; ++index)
                        {
                            data[index] = row.GetColumnValue(index);
                        }
                        static_table.Rows.Add(data);
                        if (static_MaxRowInTable != -1 && static_table.Rows.Count > static_MaxRowInTable) break;
                    }
                }
                catch (System.Data.DuplicateNameException dup_ex)
                {
                    log.Error(dup_ex);
                    MessageBox.Show("Заголовки колонок в таблице дублируются!\n", "Не корректные данные", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
                catch (Exception ex)
                {
                    log.Error(ex);
                }
            }
            finally
            {
                IsFillDataTable = false;
            }
        }


        /// <summary>
        /// Same fill, capped at MaxRowInTable (50).
        /// </summary>
        public static void FillDataTableForPreview(ISource source, DataTable table)
        {
            FillDataTableFragment(source, table, MaxRowInTable);
        }

        #endregion

        #region Event's

        public delegate void FirstLineDoubleClickHandler();
        /// <summary>
        /// Raised when a preview cell is double-clicked, if row picking is enabled.
        /// </summary>
        public event FirstLineDoubleClickHandler FirstLineDoubleClickEvent;


        #region Control Event's
        #region Load_cboxTableNames 
		/// <summary>
		/// Rebuilds the preview whenever the selected table changes. The picker is disabled during
		/// the fill because DoEvents could otherwise let another selection start a second fill.
		/// </summary>
		private void Load_cboxTableNames(object sender, System.EventArgs e)
		{
                ISource source = m_SourceBatch.GetSource(cboxTableNames.SelectedIndex);

                System.Data.DataTable Table = new DataTable(cboxTableNames.SelectedItem.ToString());


                cboxTableNames.Enabled = false;
                try
                {
                    FillDataTableForPreview(source, Table);
                }
                finally
                {
                    cboxTableNames.Enabled = true;
                }


                // With 200 source rows this shows the "first 50 of 200" caption; with fewer than
                // 50 rows it shows only the plain caption.
                lGrid.Text = MaxRowInTable > source.Count ? String.Format("Предварительный просмотр") : String.Format("Предварительный просмотр (первые {0} из {1})", MaxRowInTable, source.Count);

                gridData.BeginInit();
                // Clearing the grid resets it, so the row template and both header rows are put
                // back before rebinding.
                Clear_DataPreviewGrid();
                gridData.DataSource = Utils.CreateDataView(Table);
                DataPreviewGridEvent();
                gridData.EndInit();

				// With no rows there is nothing to pick, so the counter is disabled.
				if (Table.Rows.Count == 0)
				{
					ctrlFirstLine.Enabled = false;
					return;
				}
				
				ctrlFirstLine.Enabled = true;
				ctrlFirstLine.Maximum = Table.Rows.Count;
				ctrlFirstLine.Value = 1;
				// The handler is called directly because the counter may already be 1, and
				// NumericUpDown raises ValueChanged only when the value actually changes.
				ctlFirstLine_ValueChanged(null, null);
		}
		#endregion

        private void Clear_DataPreviewGrid()
        {
            gridData.Clear();
            gridData.DataRowTemplate = dataRowTemplate;
            gridData.FixedHeaderRows.Add(groupByRowTemplate);
            gridData.FixedHeaderRows.Add(columnManagerRow1);
        }

        #region DataPreviewGridEvent
        /// <summary>
        /// Click, Enter and double-click handlers are attached to the row template's cells and row
        /// selector only when first-line picking is enabled.
        /// </summary>
        void DataPreviewGridEvent()
        {
            if (ChoosingFirstLineEnabled)
            {
                gridData.DataRowTemplate.RowSelector.Click += new System.EventHandler(selector_Click);

                foreach (DataCell cell in gridData.DataRowTemplate.Cells)
                {
                    cell.Click += new System.EventHandler(dataRow_Click);
                    cell.KeyDown += new System.Windows.Forms.KeyEventHandler(dataRow_KeyDown);
                    cell.DoubleClick += new System.EventHandler(OnFirstLineDoubleClick);
                }
            }
        }
        #endregion

        #region Selected Control Event
        /// <summary>
        /// Selects the chosen row and grays every row above it. For example, n = 3 selects index 2
        /// and grays indexes 0 and 1. It depends on the counter's Maximum matching the grid's row
        /// count.
        /// </summary>
        private void ctlFirstLine_ValueChanged(object sender, System.EventArgs e)
		{
            int n = (int)ctrlFirstLine.Value;
            DataRow row = gridData.DataRows[n - 1];
            gridData.SelectedRows.Clear();
            gridData.SelectedRows.Add(row);

			foreach (DataRow r in gridData.DataRows)
			{
				if (r.Index < n - 1)
				{
					r.ForeColor = System.Drawing.Color.Gray;
				}
				else
				{
					r.ResetForeColor();
				}
			}
		}

		private void dataRow_Click(object sender, System.EventArgs e)
		{
			DataCell c = (DataCell) sender;
            // Row indexes are 0-based, hence the + 1; setting the value raises ValueChanged, which
            // updates the grid.
            ctrlFirstLine.Value = ((DataRow)c.ParentRow).Index + 1;
		}

		private void dataRow_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
            // Keys.None is zero, so this matches a plain Enter with no modifiers.
            if (e.KeyData == (Keys.Enter | Keys.None))
            {
                dataRow_Click(sender, null);
            }
		}

		private void selector_Click(object sender, System.EventArgs e)
		{
			RowSelector _Selector = (RowSelector)sender;
            ctrlFirstLine.Value = ((DataRow)_Selector.Row).Index + 1;
		}


        #endregion


        #region OnFirstLineDoubleClick 
        private void OnFirstLineDoubleClick(object sender, EventArgs args)
        {
            if (FirstLineDoubleClickEvent != null)
                FirstLineDoubleClickEvent();
        }
        #endregion
        #endregion

        #region CsvPr
        /// <summary>
        /// Save must run before Apply, because Apply reads StartWithLineNumber from the CsvProperty
        /// that Save writes back. Errors are logged and rethrown.
        /// </summary>
        private void ProperyCsvButton_Click(object sender, System.EventArgs e)
        {
            try
            {
                

                m_CsvPropertyForm.Init(this);
                m_CsvPropertyForm.StartWithLineMax = (int)ctrlFirstLine.Maximum;
                
                
                m_CsvPropertyForm.DataLoad(ref m_Settings.CsvProperty, m_file_name);
                if (m_CsvPropertyForm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    
                    Save();
                    Apply();
                }
               
            }
            catch (Exception exc)
            {
                log.Warn("CsvUserControl" + exc);
                throw exc;
            }
            finally
            {

            }
        }
        #endregion

        #region WorkSettingsFileLinkClick
        private void WorkSettingsFile_LinkClick(object sender, System.EventArgs e)
        {
            using (OpenFileDialog oFileDialog = new OpenFileDialog())
            {
                oFileDialog.Title = "Файл настроек";
                oFileDialog.Filter = "Xml|*.xml";
            }
        }
        #endregion

        #endregion
        #endregion
        #region IApply Members
        /// <summary>
        /// Asks the step assembly to proceed with the current source batch and then moves the
        /// counter to the saved start line; StepAssembly must be set beforehand.
        /// </summary>
        public void Apply()
        {
            this.StepAssembly.Next_ForChoosedSourceBatch();

            ctrlFirstLine.Value = m_Settings.CsvProperty.StartWithLineNumber;
        }


        public void Save()
        {
            m_CsvPropertyForm.DataSave(ref m_Settings.CsvProperty);
        }
        #endregion

        #region IStepAssembly Members

        /// <summary>
        /// Wizard host for this step, set from outside; used only by Apply.
        /// </summary>
        private IStepAssembly m_StepAssembly;
        public IStepAssembly StepAssembly
        {
            get
            {
                return m_StepAssembly;
            }
            set
            {
                m_StepAssembly = value;
            }
        }

        #endregion
    }

	#endregion

	#region StepConflictsBase
	/// <summary>
	/// Summary description for Step_ConflictsBase.
	/// </summary>
	public class Step_ConflictsBase : System.Windows.Forms.UserControl
	{
        private System.ComponentModel.Container components = null;
		public System.Windows.Forms.Panel pnl;
		public GALRIRIX.Merger.ConflictsUC ucConflicts;
		private System.Windows.Forms.Button btnSave;


		/// <summary>
		/// ucConflicts exists only after InitializeComponent, so the arrow change must follow it.
		/// </summary>
		public Step_ConflictsBase()
		{
			InitializeComponent();
            ucConflicts.ChangeArrowsToTriangles();
		}


        /// <summary>
        /// File name base for saving; empty leads to the "noname" default.
        /// </summary>
        private string m_DefaultFileNamePrefix = string.Empty;
        /// <summary>
        /// Same list passed to ucConflicts, kept here so it can be handed to the exporter.
        /// </summary>
        private ArrayList	m_Conflicts	= new ArrayList();

        /// <summary>
        /// Shows the conflicts and keeps the list and the file name prefix for the save button.
        /// </summary>
        public void DataLoad(ArrayList conflicts, string DefaultFileNamePrefix)
        {
            ucConflicts.DataLoad(conflicts);
            m_DefaultFileNamePrefix = DefaultFileNamePrefix;
            m_Conflicts = conflicts;
        }
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
            this.pnl = new System.Windows.Forms.Panel();
            this.btnSave = new System.Windows.Forms.Button();
            this.ucConflicts = new GALRIRIX.Merger.ConflictsUC();
            this.pnl.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnl
            // 
            this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pnl.Controls.Add(this.btnSave);
            this.pnl.Controls.Add(this.ucConflicts);
            this.pnl.Location = new System.Drawing.Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(600, 540);
            this.pnl.TabIndex = 0;
            this.pnl.VisibleChanged += new System.EventHandler(this.pnlConflicts_VisibleChanged);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSave.Location = new System.Drawing.Point(16, 504);
            this.btnSave.Name = "btnSaveConflict";
            this.btnSave.Size = new System.Drawing.Size(264, 23);
            this.btnSave.TabIndex = 2;
            this.btnSave.Text = "Сохранить конфликтующих контрагентов";
            this.btnSave.Click += new System.EventHandler(this.Save_Click);
            // 
            // ucConflicts
            // 
            this.ucConflicts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ucConflicts.AutoScroll = true;
            this.ucConflicts.AutoScrollMinSize = new System.Drawing.Size(384, 168);
            this.ucConflicts.Location = new System.Drawing.Point(8, 8);
            this.ucConflicts.Name = "ucConflicts";
            this.ucConflicts.Size = new System.Drawing.Size(584, 490);
            this.ucConflicts.TabIndex = 0;
            // 
            // Step_Conflicts
            // 
            this.Controls.Add(this.pnl);
            this.Name = "Step_Conflicts";
            this.Size = new System.Drawing.Size(600, 540);
            this.pnl.ResumeLayout(false);
            this.ResumeLayout(false);

		}

        /// <summary>
        /// With prefix "clients" the proposed name is "clients.conflicted.subj.xml". The export
        /// runs only if the user confirms the dialog.
        /// </summary>
        private void Save_Click(object sender, System.EventArgs e)
        {
            System.Text.StringBuilder FileName = new System.Text.StringBuilder();
            FileName.Append( (m_DefaultFileNamePrefix.Length == 0) ? "noname" : m_DefaultFileNamePrefix);
            string Suffix = ".conflicted.subj.xml";
            FileName.Append(Suffix);
            string fn = FileName.ToString();
            
            using (SaveFileDialog SaveDialog = new SaveFileDialog())
            {
                    SaveDialog.FileName = fn;
                    SaveDialog.Filter = "Файлы XML (*.xml)|*.xml";
                    SaveDialog.Title = "Сохранение конфликтующих контрагентов";
					
                    if (SaveDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        ExporterToXMLFile(m_Conflicts,SaveDialog.FileName);
                    }
            }
        }

        /// <summary>
        /// Export hook; this base class writes nothing, so subclasses supply the XML output.
        /// </summary>
        protected virtual void ExporterToXMLFile(ArrayList m_Conflicts, string file_name) { }
        /// <summary>
        /// When the control is visible and the panel's current parent implements IStepAssembly, it
        /// asks that parent to refresh its Next button text.
        /// </summary>
        private void pnlConflicts_VisibleChanged(object sender, System.EventArgs e)
        {
            if (this.Visible && typeof(IStepAssembly).IsAssignableFrom(pnl.Parent.GetType()))
            {
                ((IStepAssembly)pnl.Parent).SetNextButtonText();
            }
        }
    }

    #endregion
}
