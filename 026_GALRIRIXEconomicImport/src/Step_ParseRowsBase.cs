/*
 * Shows one block of source rows as preview rows in a grid, where the user approves or rejects
 * them while a side editor follows the selected row. DataLoad stores the source, settings and
 * block size, reads the block into tOriginalData on a worker thread while the UI thread waits,
 * lets a subclass build one preview row per source row, then binds the grid. Selection, the
 * row-number box and the status buttons all address PreviewData by the same index that picks the
 * matching tOriginalData row. DoOkAll reloads every remaining row and approves each one that can
 * be parsed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Threading;
using GALRIRIX.Common;
using Xceed.Grid;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;
using System.Linq;
using System.Collections.Generic;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Step_ParseRowsBase - шаг (например, второй: "Разбор и контроль данных").
	/// Предки должны реализовать виртуальные функции анализа записей данных:
	/// </summary>
	public class Step_ParseRowsBase : UserControl
	{
		#region members of controls
		private System.Windows.Forms.Button btnApprove;
		private System.Windows.Forms.Button btnApproveAll;
		private System.Windows.Forms.Button btnClearAll;
		private Xceed.Grid.GridControl grid;
		private Xceed.Grid.GroupByRow groupByRow;
		private Xceed.Grid.ColumnManagerRow columnManagerRow1;
		private Xceed.Grid.DataRow dataRow;
		private System.Windows.Forms.Label lRowNumber;
		private System.Windows.Forms.NumericUpDown txtRowNumber;
		private System.Windows.Forms.Button btnOkAll;
		private System.Windows.Forms.Button btnReject;
		/// <summary>
		/// Source rows of the current block or, after DoOkAll, of every remaining row; row i here
		/// is the source of PreviewData[i], and ApproveAll relies on that match.
		/// </summary>
		private System.Data.DataTable tOriginalData;
		/// <summary>
		/// One PreviewRowBase per row of tOriginalData, built by CreatePreviewRow; it is the grid's
		/// data source and holds each row's status.
		/// </summary>
		private System.Collections.ArrayList PreviewData;
		/// <summary>
		/// Positions in m_Settings.columns of the columns that have parsers, in settings order;
		/// grid column ValueForColumn{i} shows settings column _columnIndices[i].
		/// </summary>
		private int[] _columnIndices;
		private System.ComponentModel.Container components = null;
		protected ISource m_Source;
        protected SettingsBase m_Settings;

		/// <summary>
		/// Block size from DataLoad; the worker stops at this many rows when it reads one block,
		/// and DataLoad divides by it to number the block.
		/// </summary>
		private int _RowsPerBlock;
		private System.Windows.Forms.Label lblSrc2;
		private System.Windows.Forms.Label lblSrc;
		private System.Windows.Forms.Label lblSrc1;
		private System.Windows.Forms.Panel pnlTop;
		private System.Windows.Forms.Panel pnlGrid;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Panel pnlView;
		public System.Windows.Forms.Panel pnl;
		#endregion

		#region code for two-thread dataloading process

		// Два потока, реализуют работу по загрузке данных в датасет,
		// в закладке выбора порции для разбора данных, в методе DataLoad
		// Основной вызывает первый ниже, который запускает работу
		// в отдельном потоке и синхронизируется
		// с завершением этой работы. В этом же потоке работает крутилка
		//
		// второй реализует фактическую загрузку данных (все, либо блок строк, в зависимости
		// от значения FillBlockOnly
		//
		// Сама процедура DataLoad, которая вызывается из потоков,
		// в тредах читает только значение RowsPerBlock и не пишет в переменные
		//

		/// <summary>
		/// Заполняет таблицу src данными. Если FillBlockOnly, то только блоком, иначе всем набором; на время
		/// загрузки пользователю показывается окно ожидания
		/// </summary>
        private bool bloading = false;
        /// <summary>
        /// Arguments for the worker thread, since ThreadStart passes none; they are set before the
        /// thread starts, and the source and table are cleared once it ends.
        /// </summary>
        private ISource fillSource;
        private System.Data.DataTable dt;
        private int nLineNo;
        private bool bFillBlockOnly;
        private PreviewRowBase LastPreviewRow = null;
        private PreviewRowBase CurrentPreviewRow = null;
        private PanelItem ControlItem = null;
		/// <summary>
		/// Blocks the caller until the worker clears bloading, polling every 10 ms and pumping
		/// messages with DoEvents so the window and the waiter keep repainting meanwhile.
		/// </summary>
		private void FillDataTable_start(ISource source, System.Data.DataTable table, int LineNo, bool FillBlockOnly)
		{
			if (StepAssembly != null)
				StepAssembly.ShowWaiter();

            // Set before the thread starts, else the wait loop below could see false and return
            // before any row is read.
            bloading = true;
            this.fillSource = source;
            this.dt = table;
            this.nLineNo = LineNo;
            this.bFillBlockOnly = FillBlockOnly;

            System.Threading.Thread t = new System.Threading.Thread(new System.Threading.ThreadStart(this.FillDataTable_Threaded));
            t.Start();
            while (bloading)
            {
                System.Threading.Thread.Sleep(10);
                System.Windows.Forms.Application.DoEvents();
            }
            this.fillSource = null;
            this.dt = null;
			if (StepAssembly != null)
				StepAssembly.HideWaiter();
		}
		/// <summary>
		/// Фактическая загрузка данных - блок строк либо все
		/// </summary>
		public void FillDataTable_Threaded()
		{
			try
			{
				// params in this.
				int icount = 0;
				// скопируем имена колонок в колонки таблицы
				foreach (string src in fillSource.GetColumnNames())
				{
					dt.Columns.Add(src);
					icount++;
				}
				
				System.Data.DataRow newrow;
				int icol;
				// Rows are requested from position LineNo plus first_line, so the first_line lines
				// and the saved_line rows already handled are skipped; values are copied by
				// position, one per column name.
				foreach (ISourceRow orow in fillSource.GetExactRows(nLineNo + m_Settings.first_line))
				{
					newrow = dt.NewRow();
					for (icol = 0; icol < icount; icol++)
					{
						newrow[icol] = orow.GetColumnValue(icol);
					}
					dt.Rows.Add(newrow);
					// With RowsPerBlock 100 a block load stops after the 100th row; a full load
					// reads to the end of the source.
					if (this.bFillBlockOnly && dt.Rows.Count >= _RowsPerBlock)
						break;
				}

			}
			catch (Exception e)
			{
				Console.WriteLine(e.ToString());
			}
			finally
			{
				// Cleared in finally so the wait loop always ends, even when the source throws;
				// the exception itself is only written to the console.
				bloading = false;
			}
		}

		#endregion

		private const string StatusColumnName = "Approved";
		/// <summary>
		/// Replaced with the grid's back color when columns are bound, and passed to each preview
		/// row's StatusBackColor as its default.
		/// </summary>
		private Color DefaultRowBackColor = Color.FromName("Window");

		/// <summary>
		/// LoadGrid uses the template and header rows made by InitializeComponent, so it must come
		/// after it; with no editor chosen yet, LoadPanelItem only clears pnlView.
		/// </summary>
		public Step_ParseRowsBase()
		{
			InitializeComponent();
			LoadGrid();
			LoadPanelItem();
		}
        /// <summary>
        /// Предок должен переопределить, если есть DefaultImportHandler
        /// </summary>
        protected virtual ISelectPanelItem DefaultSelectPanelItem
        {
            get { return null; }
        }
		/// <summary>
		/// The step host is the parent of pnl, not of this control; the result is null when pnl
		/// sits in anything that is not an IStepAssembly, and callers check for that.
		/// </summary>
		protected IStepAssembly StepAssembly
		{
			get
			{
				return pnl.Parent as IStepAssembly;
			}
		}

		virtual protected bool IsVisibleFieldName { get { return true; } }
		virtual protected bool IsVisibleFieldType { get { return true; } }

        // в конструкторе вызывается загрузка компонент, создание грида и панели редактирования
        // элемента, в DataLoad - заполнение грида предварительными блоками для исследования перед
        // загрузкой порции данных

		#region SubEditors
        protected PanelItem GetPanelItem(System.Type type)
		{
            // The selector from the host's import settings wins; when the host, its settings or
            // its selector is missing, the subclass default is used, and with neither the result
            // is null and no editor is shown.
            ISelectPanelItem isp = null;
            // check import settings
            if (this.StepAssembly == null || this.StepAssembly.ImportSettings==null || this.StepAssembly.ImportSettings.SelectPanelItem==null)
            {
                isp = this.DefaultSelectPanelItem;
            }
            else
            {
                isp = this.StepAssembly.ImportSettings.SelectPanelItem;
            }
            if (isp != null)
                return isp.SelectPanel(type);
            return null;
        }
		#endregion
		/// <summary>
		/// Создает грид и помещает его на панель грида
		/// </summary>
		protected void LoadGrid()
		{
			// Built in code rather than in InitializeComponent and given the designer's template
			// and header rows; its selection changes drive the editor panel.
			grid = new Xceed.Grid.GridControl();
			grid.AllowCellNavigation = true;
			grid.Dock = System.Windows.Forms.DockStyle.Fill;
			grid.DataRowTemplate = dataRow;
			grid.FixedHeaderRows.Add(groupByRow);
			grid.FixedHeaderRows.Add(columnManagerRow1);
			grid.HideSelection = false;
			grid.InactiveSelectionBackColor = SystemColors.InactiveCaption;
			grid.Name = "grid";
			grid.TabIndex = 7;
			grid.SelectedRowsChanged += new System.EventHandler(this.grid_SelectionChanged);
			pnlGrid.Controls.Add(grid);
			pnlGrid.Padding = new System.Windows.Forms.Padding(20, 0, 20, 0);
		}

		/// <summary>
		/// Installs ControlItem in pnlView, sized to the editor; the finally block then removes the
		/// first control that is not ControlItem, which is the previous editor, and it runs even
		/// when ControlItem is null, so pnlView can lose its old editor without getting a new one.
		/// </summary>
		protected void LoadPanelItem()
		{
			try
			{
				if (this.ControlItem == null)
					return;
				this.ControlItem.Dock = DockStyle.Fill;
				this.ControlItem.AutoScroll = false;
				this.ControlItem.Name = "ucontrol";
				this.ControlItem.TabIndex = 9;
				this.pnlView.Size = this.ControlItem.Size;
				pnlView.Controls.Add(ControlItem);
			}
			finally
			{
				// убираем прежнюю панель редактирования
				Control old = pnlView.Controls.Cast<Control>().FirstOrDefault(filter_controls);
				if (old != null)
					pnlView.Controls.Remove(old);
				pnlView.ResumeLayout(true);
			}
		}
        #region Display(untouched) as function

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lblSrc = new System.Windows.Forms.Label();
            this.lblSrc1 = new System.Windows.Forms.Label();
            this.lblSrc2 = new System.Windows.Forms.Label();
            this.btnOkAll = new System.Windows.Forms.Button();
            this.btnClearAll = new System.Windows.Forms.Button();
            this.btnApprove = new System.Windows.Forms.Button();
            this.txtRowNumber = new System.Windows.Forms.NumericUpDown();
            this.lRowNumber = new System.Windows.Forms.Label();
            this.btnReject = new System.Windows.Forms.Button();
            this.btnApproveAll = new System.Windows.Forms.Button();
            this.dataRow = new Xceed.Grid.DataRow();
            this.groupByRow = new Xceed.Grid.GroupByRow();
            this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.pnlGrid = new System.Windows.Forms.Panel();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.pnlView = new System.Windows.Forms.Panel();
            this.pnl = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.txtRowNumber)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
            this.pnlTop.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.pnl.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblSrc
            // 
            this.lblSrc.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblSrc.Location = new System.Drawing.Point(139, 8);
            this.lblSrc.Name = "lblsrc";
            this.lblSrc.Size = new System.Drawing.Size(84, 16);
            this.lblSrc.TabIndex = 18;
            this.lblSrc.Text = "2";
            this.lblSrc.TextChanged += new System.EventHandler(this.lblSrc_TextChanged);
            // 
            // lblSrc1
            // 
            this.lblSrc1.Location = new System.Drawing.Point(3, 10);
            this.lblSrc1.Name = "lblsrc1";
            this.lblSrc1.Size = new System.Drawing.Size(141, 16);
            this.lblSrc1.TabIndex = 17;
            this.lblSrc1.Text = "Исходные данные порции";
            // 
            // lblSrc2
            // 
            this.lblSrc2.Location = new System.Drawing.Point(151, 10);
            this.lblSrc2.Name = "lblsrc2";
            this.lblSrc2.Size = new System.Drawing.Size(100, 16);
            this.lblSrc2.TabIndex = 19;
            this.lblSrc2.Text = "из 5";
            // 
            // btnOkAll
            // 
            this.btnOkAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOkAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOkAll.Location = new System.Drawing.Point(264, 37);
            this.btnOkAll.Name = "btnOkAll";
            this.btnOkAll.Size = new System.Drawing.Size(207, 24);
            this.btnOkAll.TabIndex = 10;
            this.btnOkAll.Text = "Импортировать все автоматически";
            this.btnOkAll.Click += new System.EventHandler(this.btnOkAll_Click);
            // 
            // btnClearAll
            // 
            this.btnClearAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnClearAll.Location = new System.Drawing.Point(14, 37);
            this.btnClearAll.Name = "btnClearAll";
            this.btnClearAll.Size = new System.Drawing.Size(117, 24);
            this.btnClearAll.TabIndex = 5;
            this.btnClearAll.Text = "Очистить порцию";
            this.btnClearAll.Click += new System.EventHandler(this.btnClearAll_Click);
            // 
            // btnApprove
            // 
            this.btnApprove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnApprove.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnApprove.Location = new System.Drawing.Point(139, 37);
            this.btnApprove.Name = "btnApproveAll";
            this.btnApprove.Size = new System.Drawing.Size(117, 24);
            this.btnApprove.TabIndex = 2;
            this.btnApprove.Text = "Принять порцию";
            this.btnApprove.Click += new System.EventHandler(this.btnApprove_Click);
            // 
            // txtRowNumber
            // 
            this.txtRowNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.txtRowNumber.Location = new System.Drawing.Point(494, 11);
            this.txtRowNumber.Maximum = new decimal(new int[] {
            1000000000,
            0,
            0,
            0});
            this.txtRowNumber.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.txtRowNumber.Name = "txtRowNumber";
            this.txtRowNumber.Size = new System.Drawing.Size(48, 20);
            this.txtRowNumber.TabIndex = 3;
            this.txtRowNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtRowNumber.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.txtRowNumber.ValueChanged += new System.EventHandler(this.txtRowNumber_ValueChanged);
            // 
            // lRowNumber
            // 
            this.lRowNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lRowNumber.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.lRowNumber.Location = new System.Drawing.Point(150, 8);
            this.lRowNumber.Name = "lRowNumber";
            this.lRowNumber.Size = new System.Drawing.Size(344, 23);
            this.lRowNumber.TabIndex = 4;
            this.lRowNumber.Text = "Обработка строк 100000-100000 из 1000000, текущая строка №";
            this.lRowNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnReject
            // 
            this.btnReject.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnReject.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnReject.Location = new System.Drawing.Point(640, 11);
            this.btnReject.Name = "btnReject";
            this.btnReject.Size = new System.Drawing.Size(85, 24);
            this.btnReject.TabIndex = 1;
            this.btnReject.Text = "Пропустить";
            this.btnReject.Click += new System.EventHandler(this.btnReject_Click);
            // 
            // btnApproveAll
            // 
            this.btnApproveAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApproveAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnApproveAll.Location = new System.Drawing.Point(548, 11);
            this.btnApproveAll.Name = "btnApprove";
            this.btnApproveAll.Size = new System.Drawing.Size(85, 24);
            this.btnApproveAll.TabIndex = 0;
            this.btnApproveAll.Text = "Принять";
            this.btnApproveAll.Click += new System.EventHandler(this.btnApproveAll_Click);
            // 
            // dataRow
            // 
            this.dataRow.AutoHeightMode = ((Xceed.Grid.AutoHeightMode)(1));
            // 
            // groupByRow
            // 
            this.groupByRow.AllowSort = false;
            this.groupByRow.Visible = false;
            // 
            // columnManagerRow1
            // 
            this.columnManagerRow1.AllowSort = false;
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.lblSrc2);
            this.pnlTop.Controls.Add(this.lblSrc1);
            this.pnlTop.Controls.Add(this.lblSrc);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(738, 38);
            this.pnlTop.TabIndex = 1;
            // 
            // pnlGrid
            // 
            this.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlGrid.Location = new System.Drawing.Point(0, 38);
            this.pnlGrid.Name = "pnlGrid";
            this.pnlGrid.Size = new System.Drawing.Size(738, 0);
            this.pnlGrid.TabIndex = 2;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnOkAll);
            this.pnlBottom.Controls.Add(this.btnClearAll);
            this.pnlBottom.Controls.Add(this.btnApproveAll);
            this.pnlBottom.Controls.Add(this.btnApprove);
            this.pnlBottom.Controls.Add(this.btnReject);
            this.pnlBottom.Controls.Add(this.txtRowNumber);
            this.pnlBottom.Controls.Add(this.lRowNumber);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 67);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(738, 73);
            this.pnlBottom.TabIndex = 3;
            // 
            // pnlView
            // 
            this.pnlView.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlView.Location = new System.Drawing.Point(0, -73);
            this.pnlView.Name = "pnlView";
            this.pnlView.Size = new System.Drawing.Size(738, 140);
            this.pnlView.TabIndex = 4;
            // 
            // pnl
            // 
            this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.pnl.Controls.Add(this.pnlGrid);
            this.pnl.Controls.Add(this.pnlView);
            this.pnl.Controls.Add(this.pnlBottom);
            this.pnl.Controls.Add(this.pnlTop);
            this.pnl.Location = new System.Drawing.Point(0, 289);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(738, 140);
            this.pnl.TabIndex = 4;
            // 
            // Step_ParseRowsBase
            // 
            this.Controls.Add(this.pnl);
            this.Name = "Step_ParseRowsBase";
            this.Size = new System.Drawing.Size(738, 502);
            ((System.ComponentModel.ISupportInitialize)(this.txtRowNumber)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
            this.pnlTop.ResumeLayout(false);
            this.pnlBottom.ResumeLayout(false);
            this.pnl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion
        #endregion
        /// <summary>
        /// Clears the grid and attaches the designer template row and both header rows again, ready
        /// for a new data source.
        /// </summary>
        private void ReloadGrid()
        {
            grid.Clear();
            grid.DataRowTemplate = dataRow;
			grid.FixedHeaderRows.Add(groupByRow);
			grid.FixedHeaderRows.Add(columnManagerRow1);
        }
		#region methods for importing and filling the table
		public void DataLoad(SettingsBase settings, ISource source, int RowsPerBlock)
		{
			// True only while the grid binds its columns, which tells the catch below whether the
			// failure came from binding.
			bool binding = false;
			// Order matters below: FixParsers runs before the scan because DataRows_ScanStrings
			// picks the grid's value columns by each column's parser count, and the copy runs
			// before the scan because the scan reads tOriginalData.
			try
			{
				m_Source = source;
				m_Settings = settings;
				_RowsPerBlock = RowsPerBlock;

				// call virtual or non-virtual preprocessing of parsers - to add any parsers instead of NULL-value
				FixParsers();
                // copy strings according with saved_line parameter
                DataLoad_CopyStrings(m_Settings.saved_line);
                // scan rows to help user
                DataRows_ScanStrings(m_Settings.saved_line);

                // create dataset for grid
                grid.BeginInit();
                try
                {
                    binding = true;
                    ReloadGrid();
                    grid.DataSource = PreviewData;
                    DataRows_BindColumns(grid.Columns);
                    foreach (Xceed.Grid.Cell c in ((Xceed.Grid.CellRow)grid.DataRowTemplate).Cells)
                    {
                        c.KeyDown += new KeyEventHandler(this.dgrid_KeyDown);
                    }
                    binding = false;
                }
                finally
                {
                    // Ended even when the binding fails, else the grid stays in its init state and
                    // shows no rows on the next load.
                    grid.EndInit();
                }
				// Colours each status cell from its preview row, which needs the grid rows created
				// by the binding above.
				LoadData();
				// Row numbers count source lines from one: with saved_line 200, first_line 1 and
				// 100 preview rows the box runs from 202 to 301.
				txtRowNumber.Minimum = m_Settings.saved_line+ m_Settings.first_line+1;
                txtRowNumber.Maximum = m_Settings.saved_line + m_Settings.first_line + PreviewData.Count;
                txtRowNumber.Value = txtRowNumber.Minimum;
                // Block number shown to the user: with saved_line 200 and RowsPerBlock 100,
                // ceil(201 / 100) gives block 3.
                lblSrc.Text = ((int)System.Math.Ceiling((this.m_Settings.saved_line + 1.0) / this._RowsPerBlock)).ToString();
                int cnt = m_Source.Count;
                lRowNumber.Text = string.Format("Обработка строк {0}-{1} из {2}, текущая строка №", txtRowNumber.Minimum, txtRowNumber.Maximum, cnt);
				// Selects the first preview row, which through grid_SelectionChanged loads it into
				// the editor panel.
				CurrentSubject_Selected(0);
			}
			catch (Exception e)
			{
				Console.WriteLine(e.ToString());
				// Rows that were loaded but whose grid can't bind its columns (more parsed columns
				// than the preview row holds) stay for the import, as before; any other failure,
				// a block with no rows among them, is passed on.
				if (!binding || PreviewData.Count == 0)
					throw;
			}
		}
        /// <summary>
        /// Восстанавливает tOriginalData
        /// перенося в нее записи их источника записей
        /// LineNo задает сколько первых строк пропустить до начала разбора
        /// </summary>
        /// <param name="LineNo"></param>
        private void DataLoad_CopyStrings(int LineNo)
        {
            // A new table is needed because the worker adds every source column to it by name.
            tOriginalData = new DataTable();
            FillDataTableWithBlock(m_Source, tOriginalData, LineNo);
        }


		/// <summary>
		/// Public-версия метода, заполняет всю таблицу
		/// </summary>
		public void FillDataTableWithRest(ISource source, System.Data.DataTable table, int LineNo)
		{
			FillDataTable_start(source, table, LineNo, false);
		}

		/// <summary>
		/// Stub-процедура для заполнения блоков tOriginalData перед открытием порции. Слой
		/// между dataload и фабричной процедурой.
		/// </summary>
		public void FillDataTableWithBlock(ISource source, System.Data.DataTable table, int LineNo)
		{
			// Same worker path as the full load, but it stops after _RowsPerBlock rows.
			FillDataTable_start(source, table, LineNo, true);
		}
		/// <summary>
		/// Настройка колонок грида до показа пользователю: заголовки, ширина, видимость и порядок
		/// </summary>
		private void DataRows_BindColumns(Xceed.Grid.Collections.ColumnList columns)
		{
			// Columns are found by the bound preview row's member names, so a preview row type has
			// to expose Approved, Type, Name and ValueForColumn0 onward.
			columns[columns.IndexOf(StatusColumnName)].Title = "Принято?";
			columns[columns.IndexOf(StatusColumnName)].Width = 60;

			// Captured here, after binding, so status colours fall back to the grid's own
			// background.
			DefaultRowBackColor = grid.BackColor;

			columns[columns.IndexOf("Type")].Title = "Тип";
			columns[columns.IndexOf("Type")].Width = 50;
			columns[columns.IndexOf("Type")].Visible = IsVisibleFieldType;

			columns[columns.IndexOf("Name")].Title = "Имя/название";
			columns[columns.IndexOf("Name")].Width = 200;
			columns[columns.IndexOf("Name")].Visible = IsVisibleFieldName;
            
			System.Collections.ArrayList ttl = new ArrayList();
			// Titles each value column with the name of the settings column it maps to through
			// _columnIndices.
			for (int i = 0; i < _columnIndices.Length; i++)
			{
				// мы можем получить здесь имя колонки, мы можем настроить ее перед отображением
				string colname = string.Format("ValueForColumn{0}", i);
				Xceed.Grid.Column column = columns[columns.IndexOf(colname)];
				ColumnFormatBase cfb = (ColumnFormatBase)m_Settings.columns[_columnIndices[i]];
				column.Title=cfb.Name;
				ttl.Add(column);
			}
			Xceed.Grid.Column cStatus = columns[columns.IndexOf(StatusColumnName)];
			Xceed.Grid.Column cType = columns[columns.IndexOf("Type")];
			Xceed.Grid.Column cName = columns[columns.IndexOf("Name")];
            // Rebuilds the column list as status, type, name, then the value columns in parser
            // order; any other bound column is left out of the grid.
            columns.Clear();
			columns.Add(cStatus);
			columns.Add(cType);
			columns.Add(cName);

            foreach (Xceed.Grid.Column c in ttl)
			    columns.Add(c);
		}
		/// <summary>
		/// Восстановить строки и порядок источника пропустив это количество строк
		/// </summary>
		private void DataRows_RestoreIndices(System.Data.DataTable dt)
		{
			// Removes the first first_line rows one at a time from the front, so with first_line 2
			// the table's third row becomes its first.
			for (int i = 0; i < m_Settings.first_line; i++)
			{
				dt.Rows.RemoveAt(0);
			}
		}
        
		public System.Collections.IEnumerable ParsedSubjects
		{
			get
			{
				// Enumeration goes through ParsedSubjectEnumerator over the current PreviewData
				// list.
				return new ParsedSubjectEnumerator(PreviewData);
			}
		}
		public int ParsedSubjects_Count
		{
			get
			{
				// Counts only approved rows; rejected and undefined ones are left out.
				int rslt = 0;
				foreach (PreviewRowBase pd in PreviewData)
				{
					if (pd.status == Import.PreviewRowBase.Status.isApproved)
						++rslt;
				}
				return rslt;
			}
		}

		public int ResolvedSubjects_Count
		{
			get
			{
				// Counts every row whose status is not isUndefined, so approved and rejected rows
				// both count.
				int rslt = 0;
				foreach (PreviewRowBase pd in PreviewData)
				{
					if (pd.status != Import.PreviewRowBase.Status.isUndefined)
						++rslt;
				}
				return rslt;
			}
		}

		private string GetColumnStringValue(System.Data.DataRow row, string emstr)
		{
			// Returns an empty string, not an error, when the table has no column of that name.
			int index = row.Table.Columns.IndexOf(emstr);
			if (index >= 0)
			{
				return row[index].ToString();
			}
			return "";
		}

		private void btnApprove_Click(object sender, System.EventArgs e)
		{
            // ApproveAll recolours each row as it goes; LoadData repaints every status cell again
            // before the grid refresh.
            ApproveAll();
            LoadData();
			grid.Refresh();
		}

		/// <summary>
		/// Принимает строки, которые можно разобрать, остальные отклоняет.
		/// Возвращает количество принятых строк
		/// </summary>
		public int ApproveAll()
		{
			int approved = 0;
			int irow = 0;
			// Locks the editor and the row box while statuses change; they are turned back on at
			// the end.
			CurrentSubject_Enabled = false;
			bool canParse;
			// Walks tOriginalData and sets the status of the preview row at the same index, so
			// both lists must keep the same order and length.
			foreach (System.Data.DataRow row in tOriginalData.Rows)
			{
				canParse = CheckIfRowCanBeParsed(row);
				SetRowStatus(irow, canParse ? Import.PreviewRowBase.Status.isApproved : Import.PreviewRowBase.Status.isRejected);
				if (canParse)
					approved++;
				irow++;
			}
			CurrentSubject_Enabled = true;
			return approved;
		}

		/// <summary>
		/// Строку можно разобрать, если заполнены все обязательные колонки
		/// и хотя бы одна колонка с парсерами
		/// </summary>
		protected virtual bool CheckIfRowCanBeParsed(System.Data.DataRow row)
		{
			// icol is the table column position for the settings column in hand, so settings
			// columns and table columns must be in the same order. A mandatory empty column gives
			// false at once; a row whose only filled columns have no parsers also gives false.
			int icol = 0;
			bool noParsedValues = true;
			bool isEmpty;
			foreach (ColumnFormatBase cfb in m_Settings.columns)
			{
				isEmpty = CheckValueRowEmpty(row, icol);
				if (cfb.IsMandatory && isEmpty)
					return false;
				if (cfb.Parsers.Count > 0 && !isEmpty)
					noParsedValues = false;
				icol++;
			}
			return !noParsedValues;
		}

		protected bool CheckValueRowEmpty(System.Data.DataRow row, int icol)
		{
			object value = row[icol];
			// DBNull or text made only of whitespace counts as empty, so a cell holding three
			// spaces is empty.
			return value == System.DBNull.Value || value.ToString().Trim() == "";
		}

		private void btnClearAll_Click(object sender, System.EventArgs e)
		{
			// Resets every row of the block, not just the selected ones, then recolours them.
			foreach (PreviewRowBase row in PreviewData)
			{
				row.status = Import.PreviewRowBase.Status.isUndefined;
			}
			LoadData();
			grid.Refresh();
		}

		private void CurrentSubject_Selected(int irow)
		{
			// Out-of-range indices, such as one past the last row after the last row is handled,
			// are ignored.
			if (irow < PreviewData.Count & irow >= 0)
			{
				Xceed.Grid.DataRow row = grid.DataRows[irow];
				// Skipping a row that is already selected stops grid_SelectionChanged and
				// txtRowNumber_ValueChanged from setting each other in a loop.
				if (!row.IsSelected)
				{
					grid.SelectedRows.Clear();
					row.IsSelected = true;
					grid.CurrentRow = row;
					row.BringIntoView();
				}
			}
		}

		private void txtRowNumber_ValueChanged(object sender, System.EventArgs e)
		{
			// Maps the displayed line number back to a PreviewData index: value 205 with minimum
			// 202 gives row 3.
			int irow = (int)(txtRowNumber.Value - txtRowNumber.Minimum);
			CurrentSubject_Selected(irow);
		}

		private void btnApproveAll_Click(object sender, System.EventArgs e)
		{
			// Stores the editor's changes into the current preview row before the selection is
			// approved.
			SaveCurrentSubject();
			SetSelectedRowsStatus(Import.PreviewRowBase.Status.isApproved);
		}

		private void btnReject_Click(object sender, System.EventArgs e)
		{
			SetSelectedRowsStatus(Import.PreviewRowBase.Status.isRejected);
		}

		private void SetSelectedRowsStatus(PreviewRowBase.Status status)
		{
			foreach (Xceed.Grid.DataRow row in grid.SelectedRows)
			{
				SetRowStatus(row.Index, status);
				row.Invalidate();
			}
			// Only a single-row action moves on to the next row; after a multi-row selection the
			// selection stays.
			if (grid.SelectedRows.Count <= 1)
				SelectNextRow();
		}

		private void SelectNextRow()
		{
			// Next row after the highest selected index; with nothing selected, last stays -1 and
			// the first row is chosen.
			int last = -1;
			foreach (Xceed.Grid.DataRow row in grid.SelectedRows)
			{
				if (last < row.Index)
					last = row.Index;
			}
			CurrentSubject_Selected(last + 1);
		}

		/// <summary>
		/// Обновляет отображение статусов всех строк
		/// </summary>
		private void LoadData()
		{
			// Each grid row's status colour is set only here and in SetRowStatus, so this runs
			// after binding and after bulk status changes.
			for (int irow = 0; irow < PreviewData.Count; irow++)
			{
				UpdateRowStatusColors(irow);
			}
		}

		private void SetRowStatus(int irow, PreviewRowBase.Status status)
		{
			// The index is used both for PreviewData and for the grid's data rows; the header row
			// has sorting turned off and the group-by row is hidden, which keeps the two in the
			// same order.
			PreviewRowBase row = (PreviewRowBase)PreviewData[irow];
			row.status = status;
			UpdateRowStatusColors(irow);
		}

		private void UpdateRowStatusColors(int irow)
		{
			grid.DataRows[irow].Cells[StatusColumnName].ForeColor = (PreviewData[irow] as PreviewRowBase).StatusForeColor;
			grid.DataRows[irow].Cells[StatusColumnName].BackColor = (PreviewData[irow] as PreviewRowBase).StatusBackColor(DefaultRowBackColor);
		}

		/// <summary>
		/// Строит строки предварительного просмотра по строкам tOriginalData
		/// </summary>
		private void DataRows_ScanStrings(int LineNo)
		{
			// Position of the column named ВидКонтрагента in the source table, or -1 when it has
			// none; passed on to CreatePreviewRow.
			int itypecolumn = tOriginalData.Columns.IndexOf("ВидКонтрагента");
			System.Collections.ArrayList indices = new ArrayList();
			int icol = 0;
			foreach (ColumnFormatBase cfb in m_Settings.columns)
			{
				if (cfb.Parsers.Count != 0)
					indices.Add(icol);
				icol++;
			}
			_columnIndices = (int[])indices.ToArray(typeof(int));
			PreviewData = new ArrayList();
			string note;
			PreviewRowBase prow;
			int irow = 0;
			foreach (System.Data.DataRow orow in tOriginalData.Rows)
			{
				// The note is empty when the option to skip the source note is checked; otherwise
				// it gets the current time and the absolute source position irow plus LineNo.
				note = m_Settings.options.OptDoNotNoteImportSource.Checked ? "" : m_Source.PrepareImportNote(m_TimeProvider.Now, m_Settings, irow + LineNo);
				prow = CreatePreviewRow(m_Settings, orow, _columnIndices, itypecolumn, note);
				// Each new preview row is passed to the host's Home before it joins the list.
				if (StepAssembly != null && StepAssembly.Home != null)
					StepAssembly.Home.PreviewRow(prow);
				PreviewData.Add(prow);
				irow++;
			}
		}

		/// <summary>
		/// Предок должен переопределить, создавая строку предварительного просмотра
		/// </summary>
		protected virtual PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note)
		{
			return null;
		}

		/// <summary>
		/// Runs at the start of DataLoad, before parser counts are read; the base does nothing.
		/// </summary>
		protected virtual void FixParsers()
		{
		}

		private void grid_SelectionChanged(object sender, System.EventArgs e)
		{
			// Any selection other than exactly one row disables the editor and the row box.
			if (grid.SelectedRows.Count != 1)
			{
				CurrentSubject_Enabled = false;
				return;
			}
			int irow = ((Xceed.Grid.DataRow)grid.SelectedRows[0]).Index;
			// Setting the box value fires txtRowNumber_ValueChanged, which finds the row already
			// selected and stops there.
			txtRowNumber.Value = irow + txtRowNumber.Minimum;
			CurrentSubject_Enabled = true;
			PreviewRowBase row = (PreviewRowBase)PreviewData[irow];
			ShowPreviewRow(row);
		}

		private void ShowPreviewRow(PreviewRowBase row)
		{
			// The previous row's edits are saved with the old editor before a new one is picked,
			// since the new editor is chosen by the new row's type.
			LastPreviewRow = CurrentPreviewRow;
			CurrentPreviewRow = row;
			if (ControlItem != null && LastPreviewRow != null)
				ControlItem.DataSave(LastPreviewRow.Item);
			System.Type type = CurrentPreviewRow == null ? null : CurrentPreviewRow.type;
			ControlItem = GetPanelItem(type);
			LoadPanelItem();
			if (ControlItem != null)
				ControlItem.DataLoad(row.Item);
		}

		private void SaveCurrentSubject()
		{
			// Only a single selected row has its edits saved; the row's type is taken from the
			// editor along with its data.
			if (grid.SelectedRows.Count == 1)
			{
				Xceed.Grid.DataRow row = (Xceed.Grid.DataRow)grid.SelectedRows[0];
				if (CurrentPreviewRow != null && ControlItem != null)
				{
					CurrentPreviewRow.type = ControlItem.CurrentType;
					ControlItem.DataSave(CurrentPreviewRow.Item);
				}
				row.Invalidate();
			}
		}

		private bool CurrentSubject_Enabled
		{
			set
			{
				// Write-only switch for the editor and the row box; the editor part is skipped
				// when none is loaded.
				if (ControlItem != null)
					ControlItem.Enabled = value;
				txtRowNumber.Enabled = value;
			}
		}

		private void dgrid_KeyDown(object sender, KeyEventArgs e)
		{
			// Ctrl+C copies the cell's value as text; the second argument keeps it on the
			// clipboard after the program exits.
			if (e.Control && e.KeyCode == Keys.C)
			{
				string text = ((Xceed.Grid.Cell)sender).Value.ToString();
				Clipboard.SetDataObject(text, true);
			}
		}

		private void btnOkAll_Click(object sender, System.EventArgs e)
		{
            this.DoOkAll();
			// Moves on to the next step only when pnl's parent is a step host.
			if (typeof(IStepAssembly).IsAssignableFrom(pnl.Parent.GetType()))
				((IStepAssembly)pnl.Parent).ClickNextStep();
		}
		public void DoOkAll()
		{
			// прогружаем всю таблицу
			tOriginalData = new System.Data.DataTable();
            // Reads from saved_line to the end of the source, with no block limit.
            FillDataTableWithRest(m_Source, tOriginalData, m_Settings.saved_line);
			// snap: convert rows to subjects
			DataRows_ScanStrings(m_Settings.saved_line);
			grid.BeginInit();
            ReloadGrid();
            grid.DataSource = PreviewData;
            DataRows_BindColumns(grid.Columns);
            foreach (Xceed.Grid.Cell c in ((Xceed.Grid.CellRow)grid.DataRowTemplate).Cells)
            {
				c.KeyDown += new KeyEventHandler(this.dgrid_KeyDown);
			}
			grid.EndInit();
            // Unlike DataLoad, numbering starts at 1 and runs to the row count.
            txtRowNumber.Minimum = 1;
            txtRowNumber.Maximum = PreviewData.Count;
            txtRowNumber.Value = 1;
            // Every parseable row is approved and the rest rejected, with no review by the user.
            ApproveAll();
            grid.Refresh();
			// Tells the host that parsing is no longer in progress.
			if (typeof(IStepAssembly).IsAssignableFrom(pnl.Parent.GetType()))
				((IStepAssembly)pnl.Parent).ParsingStarted = false;
		}
		private void lblSrc_TextChanged(object sender, System.EventArgs e)
		{
			// перемещаем вторую надпись, так, чтобы она располагалась напротив конца первой
			System.Drawing.Graphics g = lblSrc.CreateGraphics();
			System.Drawing.StringFormat sf = new System.Drawing.StringFormat();
			System.Drawing.CharacterRange[] cra = new System.Drawing.CharacterRange[] { new System.Drawing.CharacterRange(0, lblSrc.Text.Length) };
			sf.SetMeasurableCharacterRanges(cra);
			System.Drawing.RectangleF rf = new System.Drawing.RectangleF(new PointF(0.0F, 0.0F), g.MeasureString(lblSrc.Text, lblSrc.Font));
			Region[] regs = g.MeasureCharacterRanges(lblSrc.Text, lblSrc.Font, rf, sf);
			int x = (int)regs[0].GetBounds(g).Width;
			lblSrc2.Location = new Point(lblSrc.Location.X + x + 4, lblSrc2.Location.Y);
		}

		private bool filter_controls(Control c)
		{
            // True for every control except the current editor; LoadPanelItem uses it to find the
            // control to remove.
            return !c.Equals(ControlItem);
        }
        #endregion

        /// <summary>
        /// Public and static, so one clock serves every instance, and replacing it changes the time
        /// in every note written afterwards.
        /// </summary>
        public static ITimeProvider m_TimeProvider = new SimpleTimeProvider();
    }
}
