/*
 * Lets the user assign cell parsers (formats) and a mandatory flag to each source column of an
 * import. DataLoad stores the source and settings, fills a preview table, builds a format table
 * with one row per configured column, and binds both tables to grids. The index of a format-grid
 * row, the index of a preview-grid column and the index into m_Settings.columns are treated as the
 * same number throughout, which is how selection is kept in step across the two grids.
 * Double-click, Enter or right-click opens a menu of parsers from PredefinedIns, and choosing an
 * item toggles that parser for the column and refreshes the format cell.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;

using System.Windows.Forms;
using System.Drawing;

using Xceed.Grid;
using GALRIRIX.Merger;

using GALRIRIX.Common;

using DataRow = Xceed.Grid.DataRow;

namespace GALRIRIX.Economic.Import {
    public class Step_FormatForColumnsBase : UserControl {
        #region const :: const
        /// <summary>
        /// Used for both the panel height and the control height, so the two stay equal.
        /// </summary>
        private const int parentHeight = 420;
        #endregion

        #region const :: field
        /// <summary>
        /// Rebuilt by createFormatTable on every DataLoad; later edits write into its rows by
        /// column index, so its row order must match m_Settings.columns.
        /// </summary>
        private DataTable tableFormat = new DataTable("TableFormat");
        /// <summary>
        /// Replaced on every DataLoad; fillTableFormat compares its column count with the number of
        /// configured columns.
        /// </summary>
        private DataTable preview = new DataTable("TablePreview");

        /// <summary>
        /// formatCell compares a cell's text with this value, ignoring case, to choose green italic
        /// instead of bold, so the placeholder text and that check are tied together.
        /// </summary>
        private String msg_SetFormat = "<установить формат>";
        /// <summary>
        /// Prefix put before each parser name whose position matches a "G" in ParsersAsString.
        /// </summary>
        private String msg_UsingFree = "Польз.поле:";
        #endregion

        #region const :: initialize
        /// <summary>
        /// The preview label text set here is overwritten by DataLoad, and the template and header
        /// rows assigned here are assigned again by gridFormat_Clear and gridPreview_Clear.
        /// </summary>
        private void InitializeComponent() {
            pnl = new Panel();
            gridFormat = new GridControl();
            dataRow1 = new DataRow();
            groupByRow2 = new GroupByRow();
            columnManagerRow2 = new ColumnManagerRow();
            gridPreview = new GridControl();
            dataRow2 = new DataRow();
            groupByRow1 = new GroupByRow();
            columnManagerRow1 = new ColumnManagerRow();
            lTablePreview = new Label();
            gboxNaturalPerson_Checker = new GroupBox();
            check_NP_must_have_MiddleName = new CheckBox();
            check_NP_must_have_FirstName = new CheckBox();
            check_NP_must_have_LastName = new CheckBox();
            check_NP_ParseByTypeColumn = new CheckBox();
            lnkSaveSettings = new LinkLabel();
            pnl.SuspendLayout();
            ((ISupportInitialize)(gridFormat)).BeginInit();
            ((ISupportInitialize)(dataRow1)).BeginInit();
            ((ISupportInitialize)(columnManagerRow2)).BeginInit();
            ((ISupportInitialize)(gridPreview)).BeginInit();
            ((ISupportInitialize)(dataRow2)).BeginInit();
            ((ISupportInitialize)(columnManagerRow1)).BeginInit();
            gboxNaturalPerson_Checker.SuspendLayout();
            SuspendLayout();
            // 
            // pnl
            // 
            pnl.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right));
            pnl.Controls.Add(lnkSaveSettings);
            pnl.Controls.Add(gridFormat);
            pnl.Controls.Add(gridPreview);
            pnl.Controls.Add(lTablePreview);
            pnl.Controls.Add(gboxNaturalPerson_Checker);
            pnl.Location = new Point(0, 0);
            pnl.Name = "pnl";
            pnl.Size = new Size(600, parentHeight);
            pnl.TabIndex = 0;
            pnl.Resize += new EventHandler(formPanel_Resize);
            // 
            // lnkSaveSettings
            // 
            lnkSaveSettings.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            lnkSaveSettings.Location = new Point(411, 157);
            lnkSaveSettings.Name = "lnkSaveSettings";
            lnkSaveSettings.Size = new Size(180, 23);
            lnkSaveSettings.TabIndex = 7;
            lnkSaveSettings.TabStop = true;
            lnkSaveSettings.Text = "Сохранить параметры импорта...";
            lnkSaveSettings.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkSaveSettings_LinkClicked);
            // 
            // gridFormat
            // 
            gridFormat.AllowCellNavigation = true;
            gridFormat.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            gridFormat.DataRowTemplate = dataRow1;
            gridFormat.FixedHeaderRows.Add(groupByRow2);
            gridFormat.FixedHeaderRows.Add(columnManagerRow2);
            gridFormat.HideSelection = false;
            gridFormat.Location = new Point(16, 16);
            gridFormat.Name = "gridFormat";
            gridFormat.Size = new Size(568, 139);
            gridFormat.TabIndex = 1;
            gridFormat.WordWrap = true;
            gridFormat.CurrentRowChanged += new EventHandler(gridFormat_CurrentRowChanged);
            // 
            // dataRow1
            // 
            dataRow1.AutoHeightMode = AutoHeightMode.AllContent;
            dataRow1.FitHeightToEditors = false;
            // 
            // groupByRow2
            // 
            groupByRow2.AllowGroupingModification = false;
            groupByRow2.AllowSort = false;
            groupByRow2.Visible = false;
            groupByRow2.VisibleWhenCollapsed = false;
            // 
            // columnManagerRow2
            // 
            columnManagerRow2.AllowSort = false;
            // 
            // gridPreview
            // 
            gridPreview.AllowCellNavigation = true;
            gridPreview.Anchor = ((AnchorStyles)((((AnchorStyles.Bottom
                        | AnchorStyles.Left)
                        | AnchorStyles.Right))));
            gridPreview.DataRowTemplate = dataRow2;
            gridPreview.FixedHeaderRows.Add(groupByRow1);
            gridPreview.FixedHeaderRows.Add(columnManagerRow1);
            gridPreview.Location = new Point(16, 188);
            gridPreview.Name = "gridPreview";
            gridPreview.Size = new Size(568, 175);
            gridPreview.TabIndex = 3;
            gridPreview.WordWrap = true;
            gridPreview.CurrentColumnChanged += new EventHandler(gridPreview_CurrentColumnChanged);
            // 
            // dataRow2
            // 
            dataRow2.AllowCellNavigation = true;
            dataRow2.AutoHeightMode = AutoHeightMode.AllContent;
            dataRow2.CanBeCurrent = true;
            dataRow2.CanBeSelected = false;
            // 
            // groupByRow1
            // 
            groupByRow1.AllowGroupingModification = false;
            groupByRow1.AllowSort = false;
            groupByRow1.Visible = false;
            // 
            // columnManagerRow1
            // 
            columnManagerRow1.AllowCellNavigation = true;
            columnManagerRow1.AllowSort = false;
            // 
            // lTablePreview
            // 
            lTablePreview.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Left)));
            lTablePreview.FlatStyle = FlatStyle.System;
            lTablePreview.Location = new Point(16, 172);
            lTablePreview.Name = "lTablePreview";
            lTablePreview.Size = new Size(271, 16);
            lTablePreview.TabIndex = 2;
            lTablePreview.Text = "Предварительный просмотр (первые 50 из 200)";
            // 
            // gboxNaturalPerson_Checker
            // 
            gboxNaturalPerson_Checker.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_MiddleName);
            gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_FirstName);
            gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_LastName);
            gboxNaturalPerson_Checker.Controls.Add(this.check_NP_ParseByTypeColumn);
            gboxNaturalPerson_Checker.FlatStyle = FlatStyle.System;
            gboxNaturalPerson_Checker.Location = new Point(16, 370);
            gboxNaturalPerson_Checker.Name = "gboxNaturalPerson_Checker";
            gboxNaturalPerson_Checker.Size = new Size(568, 40);
            gboxNaturalPerson_Checker.TabIndex = 4;
            gboxNaturalPerson_Checker.TabStop = false;
            gboxNaturalPerson_Checker.Text = "Считать физическим лицом, если";
            // 
            // check_NP_must_have_MiddleName
            // 
            check_NP_must_have_MiddleName.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            check_NP_must_have_MiddleName.Checked = true;
            check_NP_must_have_MiddleName.CheckState = CheckState.Checked;
            check_NP_must_have_MiddleName.FlatStyle = FlatStyle.System;
            check_NP_must_have_MiddleName.Location = new Point(228, 12);
            check_NP_must_have_MiddleName.Name = "check_NP_must_have_MiddleName";
            check_NP_must_have_MiddleName.Size = new Size(114, 24);
            check_NP_must_have_MiddleName.TabIndex = 2;
            check_NP_must_have_MiddleName.Text = "непустое отчество";
            // 
            // check_NP_must_have_FirstName
            // 
            check_NP_must_have_FirstName.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            check_NP_must_have_FirstName.Checked = true;
            check_NP_must_have_FirstName.CheckState = CheckState.Checked;
            check_NP_must_have_FirstName.FlatStyle = FlatStyle.System;
            check_NP_must_have_FirstName.Location = new Point(131, 12);
            check_NP_must_have_FirstName.Name = "check_NP_must_have_FirstName";
            check_NP_must_have_FirstName.Size = new Size(89, 24);
            check_NP_must_have_FirstName.TabIndex = 1;
            check_NP_must_have_FirstName.Text = "непустое имя";
            // 
            // check_NP_must_have_LastName
            // 
            check_NP_must_have_LastName.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            check_NP_must_have_LastName.Checked = true;
            check_NP_must_have_LastName.CheckState = CheckState.Checked;
            check_NP_must_have_LastName.FlatStyle = FlatStyle.System;
            check_NP_must_have_LastName.Location = new Point(8, 12);
            check_NP_must_have_LastName.Name = "check_NP_must_have_LastName";
            check_NP_must_have_LastName.Size = new Size(115, 24);
            check_NP_must_have_LastName.TabIndex = 0;
            check_NP_must_have_LastName.Text = "непустая фамилия";
            // 
            // check_NP_ParseByTypeColumn
            // 
            check_NP_ParseByTypeColumn.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            check_NP_ParseByTypeColumn.Checked = true;
            check_NP_ParseByTypeColumn.CheckState = CheckState.Checked;
            check_NP_ParseByTypeColumn.FlatStyle = FlatStyle.System;
            check_NP_ParseByTypeColumn.Location = new Point(384, 12);
            check_NP_ParseByTypeColumn.Name = "check_NP_ParseByTypeColumn";
            check_NP_ParseByTypeColumn.Size = new Size(168, 24);
            check_NP_ParseByTypeColumn.TabIndex = 3;
            check_NP_ParseByTypeColumn.Text = "по полю «Вид контрагента»";
            check_NP_ParseByTypeColumn.CheckedChanged += new System.EventHandler(check_NP_ParseByTypeColumn_CheckedChanged);
            // 
            // Step_FormatForColumns
            // 
            this.AutoScroll = true;
            this.Controls.Add(pnl);
            this.Name = "Step_FormatForColumns";
            this.Size = new Size(600, parentHeight);
            pnl.ResumeLayout(false);
            ((ISupportInitialize)(gridFormat)).EndInit();
            ((ISupportInitialize)(dataRow1)).EndInit();
            ((ISupportInitialize)(columnManagerRow2)).EndInit();
            ((ISupportInitialize)(gridPreview)).EndInit();
            ((ISupportInitialize)(dataRow2)).EndInit();
            ((ISupportInitialize)(columnManagerRow1)).EndInit();
            gboxNaturalPerson_Checker.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        #region private :: control
        /// <summary>
        /// Follows whatever container currently holds the public pnl, and yields null when that
        /// parent does not implement IStepAssembly.
        /// </summary>
        protected IStepAssembly StepAssembly {
            get { return pnl.Parent as IStepAssembly; }
        }

        private Container components = null;
        public Panel pnl;
        protected CheckBox check_NP_must_have_MiddleName;
        protected CheckBox check_NP_must_have_FirstName;
        protected CheckBox check_NP_must_have_LastName;
        protected CheckBox check_NP_ParseByTypeColumn;
        private GroupBox gboxNaturalPerson_Checker;
        private Label lTablePreview;
        private GroupByRow groupByRow1;
        private ColumnManagerRow columnManagerRow1;
        private DataRow dataRow2;
        protected GridControl gridFormat;
        private GroupByRow groupByRow2;
        private ColumnManagerRow columnManagerRow2;
        private DataRow dataRow1;
        private GridControl gridPreview;
        private LinkLabel lnkSaveSettings;
        #endregion

        #region protected :: IStepBase
        protected ISource m_Source;
        protected SettingsBase m_Settings;
        #endregion

        #region protected :: virtual
        /// <summary>
        /// Read from the base constructor, so an override runs before the derived constructor body
        /// and must not rely on fields that body sets.
        /// </summary>
        protected virtual Boolean IsInitBottomPanel {
            get { return false; }
        }

        /// <summary>
        /// Null here, while the context menu and mitem_Select dereference it, so a derived class
        /// has to override it before any format editing happens.
        /// </summary>
        public virtual PredefinedBase PredefinedIns {
            get { return null; }
        }
        #endregion

        #region public :: constructor
        public Step_FormatForColumnsBase() {
            InitializeComponent();

            // With the group box removed, the preview grid is made taller by the box's height (40)
            // so it fills the freed space.
            if (!this.IsInitBottomPanel) {
                this.pnl.Controls.Remove(this.gboxNaturalPerson_Checker);
                this.gridPreview.Height += this.gboxNaturalPerson_Checker.Height;
            }
        }
        #endregion

        #region public :: IStepBase
        /// <summary>
        /// The order matters: the preview table is filled before the format table because
        /// fillTableFormat checks the preview's column count, and the grids must exist before rows
        /// are coloured and sized. For example, a source with 30 records gets the plain label,
        /// while one with 200 gets the label stating the first 50 of 200.
        /// </summary>
        public void DataLoad(ISource source, SettingsBase settings) {
            m_Source = source;
            m_Settings = settings;
            lTablePreview.Text = 50 > source.Count ? String.Format("Предварительный просмотр") : String.Format("Предварительный просмотр (первые {0} из {1})", 50, source.Count);

            // Called before the format table is built, so the parser names shown come from the
            // adjusted settings.
            m_Settings.FixParsers();

            setNaturalPersonOnlyFromTypeColumn();
            loadData_PreviewTable();
            setUpGridColumnStyles();
            // Starts with preview column 0 highlighted.
            setForeColorPreview(0);
            setColumnGroupInformation();
        }
        /// <summary>
        /// The base step always reports success; derived steps can validate here.
        /// </summary>
        public virtual void DataSave(ref Boolean result) {
            result = true;
        }
        #endregion

        #region protected :: base.Dispose
        protected override void Dispose(Boolean disposing) {
            if (disposing) {
                if (this.components != null) {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region private :: void :: gridFormat
        /// <summary>
        /// Restores the same template and header rows that InitializeComponent assigned, after
        /// Clear.
        /// </summary>
        private void gridFormat_Clear() {
            gridFormat.Clear();
            gridFormat.DataRowTemplate = dataRow1;
            gridFormat.FixedHeaderRows.Add(groupByRow2);
            gridFormat.FixedHeaderRows.Add(columnManagerRow2);
        }

        /// <summary>
        /// The four columns are used by position elsewhere: cells 0–2 open the parser editor, cell
        /// 2 holds the parser text, and cell 3 holds the Boolean mandatory flag.
        /// </summary>
        private DataTable createFormatTable() {
            Russian_numeral columnTitle = m_Source.ColumnTitle;

            DataTable tableFormat = new DataTable("TableFormat");

            DataColumn NN = new DataColumn("№");
            DataColumn column = new DataColumn(columnTitle.numeral(1));
            DataColumn format = new DataColumn(String.Format("Формат {0}", columnTitle.numeral(2).ToLower()));
            DataColumn obligatory = new DataColumn("Обязательное поле", typeof(Boolean));
            tableFormat.Columns.AddRange(new DataColumn[] { NN, column, format, obligatory });

            fillTableFormat(tableFormat);

            return tableFormat;
        }

        /// <summary>
        /// If the settings list more columns than the preview has, the table is left with no rows.
        /// For example, 5 configured columns against 4 preview columns gives an empty format grid.
        /// Numbering in column 0 starts at 1.
        /// </summary>
        private void fillTableFormat(DataTable dt) {
            int i = 1;
            if (m_Settings.columns.Count > preview.Columns.Count) {
                return;
            }
            foreach (ColumnFormatBase cf in m_Settings.columns) {
                String parsers = cf.BuildLineParserNames();
                if (parsers == String.Empty) {
                    parsers = this.msg_SetFormat;
                }
                System.Data.DataRow row = dt.NewRow();
                row[0] = i++;
                row[1] = cf.Name;
                row[2] = parsers;
                row[3] = cf.IsMandatory;
                dt.Rows.Add(row);
            }
        }

        /// <summary>
        /// Handlers are attached to the template's cells between BeginInit and EndInit: the first
        /// three cells edit formats, and the fourth toggles the mandatory flag on click or Enter.
        /// </summary>
        private void gridFormat_CellRowInitialize() {
            for (int icol = 0; icol < 3; ++icol) {
                Cell cell = ((CellRow)gridFormat.DataRowTemplate).Cells[icol];
                cell.DoubleClick += new EventHandler(cellFormat_Click);
                cell.KeyDown += new KeyEventHandler(cellFormat_KeyDown);
                cell.MouseDown += new MouseEventHandler(cellFormat_MouseDown);
            }

            Cell cellObligatory = ((CellRow)gridFormat.DataRowTemplate).Cells[3];
            cellObligatory.Click += new EventHandler(cellObligatory_Click);
            cellObligatory.KeyDown += new KeyEventHandler(cellObligatory_KeyDown);
        }

        /// <summary>
        /// Runs only when the grid is wider than 300 and has exactly four columns; the format
        /// column takes what remains. For example, a width of 568 gives 568 − 30 − 120 − 110 − 40 =
        /// 268.
        /// </summary>
        private void formPanel_Resize() {
            if (gridFormat.Width > 300 && gridFormat.Columns.Count == 4) {
                gridFormat.Columns[0].Width = 30;
                gridFormat.Columns[1].Width = 120;
                gridFormat.Columns[3].Width = 110;
                gridFormat.Columns[2].Width = gridFormat.Width - gridFormat.Columns[0].Width -
                    gridFormat.Columns[1].Width - gridFormat.Columns[3].Width - 40;
            }
        }
        #endregion

        #region private :: grid
        /// <summary>
        /// Replaces the format table, rebinds it inside BeginInit/EndInit, then styles every format
        /// cell once the rows exist.
        /// </summary>
        private void setUpGridColumnStyles() {
            tableFormat = createFormatTable();

            gridFormat.BeginInit();
            gridFormat_Clear();
            gridFormat.DataSource = Utils.CreateDataView(tableFormat);
            formPanel_Resize();
            gridFormat_CellRowInitialize();
            gridFormat.EndInit();

            foreach (DataRow r in gridFormat.DataRows) {
                formatCell(r.Cells[2]);
            }
        }

        /// <summary>
        /// A placeholder cell is shown green and italic; any other cell gets bold text and its
        /// default fore colour.
        /// </summary>
        private void formatCell(Cell cell) {
            FontStyle italicOrBold;
            if (String.Compare(cell.Value.ToString(), this.msg_SetFormat, true) == 0) {
                italicOrBold = FontStyle.Italic;
                cell.ForeColor = Color.Green;
            } else {
                italicOrBold = FontStyle.Bold;
                cell.ResetForeColor();
            }
            cell.Font = new Font("Microsoft Sans Serif", 8.25f, italicOrBold,
                GraphicsUnit.Point, 204);
        }
        #endregion

        #region private :: gridPreview
        private void gridPreview_Clear() {
            //对gridPreview的初始化设置
            gridPreview.Clear();
            gridPreview.DataRowTemplate = dataRow2;
            gridPreview.FixedHeaderRows.Add(groupByRow1);
            gridPreview.FixedHeaderRows.Add(columnManagerRow1);
        }

        /// <summary>
        /// Gives the minimum height to rows before index first_line − 1. For example, first_line =
        /// 3 sets rows 0 and 1.
        /// </summary>
        private void setColumnGroupInformation() {
            for (int i = 0; i < m_Settings.first_line - 1; ++i) {
                DataRow Rows = gridPreview.DataRows[i];
                Rows.AutoHeightMode = AutoHeightMode.Minimum;
            }
        }

        /// <summary>
        /// The column name is looked up in the settings. If it is absent, the checkbox is unchecked
        /// and hidden. If it is present, the checkbox is checked and shown.
        /// </summary>
        private void setNaturalPersonOnlyFromTypeColumn() {
            ColumnFormatBase cf = m_Settings.FindColumnFormatByName("ВидКонтрагента");
            if (cf == null) {
                check_NP_ParseByTypeColumn.Checked = false;
                check_NP_ParseByTypeColumn.Visible = false;
                return;
            }
            check_NP_ParseByTypeColumn.Checked = true;
            check_NP_ParseByTypeColumn.Visible = true;
            // Set here directly because the change handler acts only while the checkbox is
            // visible, and it does not fire when Checked was already true.
            check_NP_must_have_FIO_Enabled = false;
        }

        /// <summary>
        /// Write-only switch that enables or disables all three name checkboxes together.
        /// </summary>
        private Boolean check_NP_must_have_FIO_Enabled {
            set {
                check_NP_must_have_FirstName.Enabled = value;
                check_NP_must_have_LastName.Enabled = value;
                check_NP_must_have_MiddleName.Enabled = value;
            }
        }

        /// <summary>
        /// A fresh DataTable is filled for every load, so columns from an earlier source do not
        /// carry over.
        /// </summary>
        private void loadData_PreviewTable() {
            preview = new DataTable("TablePreview");
            Step_ChooseTable.FillDataTableForPreview(m_Source, preview);

            gridPreview.BeginInit();

            gridPreview_Clear();
            gridPreview.DataSource = Utils.CreateDataView(preview);

            gridPreview_CellRowInitialize();

            gridPreview.EndInit();
        }

        /// <summary>
        /// Every preview template cell opens the editor for its column index, matching the format
        /// row with the same index.
        /// </summary>
        private void gridPreview_CellRowInitialize() {
            foreach (DataCell cell in gridPreview.DataRowTemplate.Cells) {
                cell.DoubleClick += new EventHandler(cellPreview_Click);
                cell.KeyDown += new KeyEventHandler(cellPreview_KeyDown);
                cell.MouseDown += new MouseEventHandler(cellPreview_MouseDown);
            }
        }
        #endregion

        #region private :: contextMenu
        /// <summary>
        /// Rebuilds the text of format cell icol from the column's parser names. Each position of
        /// "G" in ParsersAsString is used as an index into the comma-split names. For example,
        /// ParsersAsString "AG" with names "X,Y" gives "X,\r\n" + prefix + "\"Y\"". The first entry
        /// gets no leading line break; later entries do.
        /// </summary>
        protected void UpdateColumnAfterChanging(int icol) {
            ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[icol];
            String contextName = cf.BuildLineParserNames();
            if (contextName == String.Empty) {
                contextName = this.msg_SetFormat;
            }
            if (cf.ParsersAsString.IndexOf("G") >= 0) {
                String[] tmp = contextName.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                int index = cf.ParsersAsString.IndexOf("G");
                while (index > -1) {
                    if (index == 0) {
                        tmp[index] = String.Format("{0}\"{1}\"", this.msg_UsingFree, tmp[index].Replace("\r\n", String.Empty));
                    } else {
                        tmp[index] = String.Format("\r\n{0}\"{1}\"", this.msg_UsingFree, tmp[index].Replace("\r\n", String.Empty));
                    }
                    index = cf.ParsersAsString.IndexOf("G", index + 1);
                }
                // Joins the pieces with a trailing comma, and the last character is then removed.
                this.tableFormat.Rows[icol][2] = String.Empty;
                foreach (String s in tmp) {
                    this.tableFormat.Rows[icol][2] = String.Concat(this.tableFormat.Rows[icol][2], s, ',');
                }
                StringBuilder sb = new StringBuilder(this.tableFormat.Rows[icol][2].ToString());
                this.tableFormat.Rows[icol][2] = sb.Remove(sb.Length - 1, 1);
            } else {
                this.tableFormat.Rows[icol][2] = contextName;
            }

            // Reapplies the placeholder or bold styling, since the text may have changed in either
            // direction.
            Cell cell = gridFormat.DataRows[icol].Cells[2];
            formatCell(cell);
        }

        /// <summary>
        /// Flips the flag based on the table's current value, then writes the result to both the
        /// settings column and the table so the two agree.
        /// </summary>
        private void contextFormatMenu_IsMandatory_DoCheck(Int32 icol) {
            ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[icol];
            cf.IsMandatory = !(Boolean)tableFormat.Rows[icol][3];
            tableFormat.Rows[icol][3] = cf.IsMandatory;
        }

        /// <summary>
        /// Enter is forwarded to the click handler with null arguments, which that handler does not
        /// read.
        /// </summary>
        private void cellObligatory_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyData == Keys.Return) {
                cellObligatory_Click(sender, null);
            }
        }

        private void cellObligatory_Click(object sender, EventArgs e) {
            DataCell cell = (DataCell)sender;
            contextFormatMenu_IsMandatory_DoCheck(((DataRow)cell.ParentRow).Index);
        }

        private void cellFormat_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyData == Keys.Return) {
                cellFormat_Click(sender, null);
            }
        }

        /// <summary>
        /// A format cell identifies the column by its row index.
        /// </summary>
        private void cellFormat_Click(object sender, EventArgs e) {
            DataCell cell = (DataCell)sender;
            EditFormatsForColumnNumber(((DataRow)cell.ParentRow).Index);
        }

        private void cellPreview_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyData == Keys.Return) {
                cellPreview_Click(sender, null);
            }
        }

        /// <summary>
        /// A preview cell identifies the column by its column index, which is the same number as
        /// the format row index.
        /// </summary>
        private void cellPreview_Click(object sender, EventArgs e) {
            DataCell cell = (DataCell)sender;
            EditFormatsForColumnNumber(cell.ParentColumn.Index);
        }

        private void formPanel_Resize(object sender, EventArgs e) {
            formPanel_Resize();
        }
        #endregion

        #region protected :: select
        /// <summary>
        /// Recolours the preview, scrolls the column into view and makes it current.
        /// </summary>
        protected void gridPreviewSelectColumn(Int32 icol) {
            setForeColorPreview(icol);
            Column column = gridPreview.Columns[icol];
            column.BringIntoView();
            gridPreview.CurrentColumn = column;
        }

        /// <summary>
        /// Rows with an index below first_line are greyed out; in the other rows, only the cells of
        /// column icol are highlighted. For example, first_line = 2 and icol = 1 greys rows 0 and 1
        /// and highlights column 1 from row 2 on.
        /// </summary>
        private void setForeColorPreview(int icol) {
            foreach (DataRow row in gridPreview.DataRows) {
                foreach (DataCell cell in row.Cells) {
                    if (row.Index < m_Settings.first_line) {
                        cell.ForeColor = Color.Gray;
                    } else if (cell.ParentColumn.Index == icol) {
                        cell.BackColor = SystemColors.Highlight;
                        cell.ForeColor = SystemColors.HighlightText;
                    } else {
                        cell.ResetBackColor();
                        cell.ResetForeColor();
                    }
                }
            }
        }
        private void gridFormat_CurrentRowChanged(object sender, EventArgs e) {
            DataRow DataRow = (DataRow)((GridControl)sender).CurrentRow;
            // The Focused check limits syncing to user moves, so the selection that
            // gridFormatSelectRow makes does not bounce back between the grids.
            if (gridFormat.Focused && DataRow != null) {
                gridPreviewSelectColumn(DataRow.Index);
            }
        }

        private void gridPreview_CurrentColumnChanged(object sender, EventArgs e) {
            GridControl gridControl = (GridControl)sender;
            Column column = gridControl.CurrentColumn;
            // Syncing happens only while the preview has focus, for the same reason.
            if (gridPreview.Focused && column != null) {
                gridFormatSelectRow(column.Index);
                gridPreviewSelectColumn(column.Index);
            }
        }

        /// <summary>
        /// An index beyond the format rows is ignored, which happens when the format table was left
        /// empty.
        /// </summary>
        protected void gridFormatSelectRow(Int32 index) {
            if (gridFormat.DataRows.Count > index) {
                gridFormat.SelectedRows.Clear();
                DataRow formatRow = gridFormat.DataRows[index];
                formatRow.IsSelected = true;
                gridFormat.CurrentRow = formatRow;
                formatRow.BringIntoView();
            }
        }

        /// <summary>
        /// The name checkboxes are usable only when classification does not rely on the type
        /// column.
        /// </summary>
        private void check_NP_ParseByTypeColumn_CheckedChanged(object sender, EventArgs e) {
            if (check_NP_ParseByTypeColumn.Visible) {
                check_NP_must_have_FIO_Enabled = !check_NP_ParseByTypeColumn.Checked;
            }
        }
        #endregion

        #region private :: MouseDown
        /// <summary>
        /// The mouse point is relative to the cell, so it is shifted by the cell's bounds to give a
        /// grid-relative position for the menu.
        /// </summary>
        private void cellFormat_MouseDown(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Right) {
                Point point = new Point(e.X, e.Y);
                Cell cell = (Cell)sender;
                point.Offset(cell.Bounds.X, cell.Bounds.Y);
                RunContextMenuForColumnNumber(gridFormat, ((DataRow)cell.ParentRow).Index, point);
            }
        }

        private void cellPreview_MouseDown(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Right) {
                Point point = new Point(e.X, e.Y);
                Cell cell = (Cell)sender;
                point.Offset(cell.Bounds.X, cell.Bounds.Y);
                RunContextMenuForColumnNumber(gridPreview, cell.ParentColumn.Index, point);
            }
        }

        /// <summary>
        /// By default, opens the parser menu at the mouse; derived steps may open another editor
        /// instead.
        /// </summary>
        protected virtual void EditFormatsForColumnNumber(Int32 icol) {
            RunContextMenuForColumnNumber(icol);
        }

        /// <summary>
        /// Converts the screen mouse position to gridFormat client coordinates, whichever control
        /// raised the event.
        /// </summary>
        protected void RunContextMenuForColumnNumber(Int32 icol) {
            Point point, mousePosition;
            mousePosition = Control.MousePosition;
            point = new Point(mousePosition.X, Control.MousePosition.Y);
            point = gridFormat.PointToClient(point);
            RunContextMenuForColumnNumber(gridFormat, icol, point);
        }

        /// <summary>
        /// An out-of-range column is ignored. The row is selected first, which makes it current,
        /// because mitem_Select reads the column from gridFormat.CurrentRow. Ungrouped parsers come
        /// first, then one submenu per group, and the menu is shown 30 pixels above the point.
        /// </summary>
        protected virtual void RunContextMenuForColumnNumber(Control ctrl, Int32 icol, Point pos) {
            if (icol < 0 || icol >= m_Settings.columns.Count) {
                return;
            }
            ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[icol];

            gridFormatSelectRow(icol);
            gridPreviewSelectColumn(icol);

            ContextMenu contextMenu = new ContextMenu();

            foreach (ICellParser parser in this.PredefinedIns.TableParsers.Parsers) {
                contextMenu.MenuItems.Add(CreateMenuItem(parser, cf.Parsers));
            }

            foreach (GroupParsers gp in this.PredefinedIns.TableParsers.GroupParsers) {
                MenuItem mi = new MenuItem(gp.Name);
                contextMenu.MenuItems.Add(mi);
                foreach (ICellParser parser in gp.Parsers) {
                    mi.MenuItems.Add(CreateMenuItem(parser, cf.Parsers));
                }
            }

            pos.Y = pos.Y - 30;
            contextMenu.Show(ctrl, pos);
        }

        /// <summary>
        /// Keeps, in their original order, the parsers whose runtime type is CustomFieldFormatBase
        /// or a subclass of it; returns an empty list when there are none.
        /// </summary>
        public static IList<ICellParser> GetCustomFields(IList parsers) {
            IList<ICellParser> customFields = new List<ICellParser>();
            foreach (ICellParser cfp in parsers) {
                if (typeof(CustomFieldFormatBase).IsAssignableFrom(cfp.GetType())) {
                    customFields.Add(cfp);
                }
            }
            return customFields;
        }

        /// <summary>
        /// Does nothing in the base class.
        /// </summary>
        protected virtual void ShowCustomFieldForm(object o, EventArgs e) {
        }

        /// <summary>
        /// The item is checked when the column's list already contains this parser object, using
        /// ArrayList.Contains equality.
        /// </summary>
        protected virtual MenuItem CreateMenuItem(ICellParser parser, ArrayList parsers) {
            MenuItem mi = new MenuItem(parser.Name);
            mi.Checked = parsers.Contains(parser);

            mi.Click += new EventHandler(mitem_Select);
            return mi;
        }

        /// <summary>
        /// Looks up the parser by the menu text and toggles its membership in the column's live
        /// parser list, then refreshes the displayed format.
        /// </summary>
        protected virtual void mitem_Select(object sender, EventArgs e) {
            MenuItem mi = (MenuItem)sender;
            String name = mi.Text;

            Int32 icol = ((DataRow)gridFormat.CurrentRow).Index;
            ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[icol];

            ArrayList parsers = cf.Parsers;
            ICellParser parser = this.PredefinedIns.TableParsers.FindParserByName(name);

            if (parsers.Contains(parser)) {
                parsers.Remove(parser);
            } else {
                parsers.Add(parser);
            }
            UpdateColumnAfterChanging(icol);
        }

        /// <summary>
        /// Appends to newArr without clearing it first.
        /// </summary>
        protected void CopyArrayList(ArrayList arr, ArrayList newArr) {
            foreach (ICellParser cellParser in arr) {
                newArr.Add(cellParser);
            }
        }

        /// <summary>
        /// Returns true when no parser has this exact, case-sensitive name, including when the list
        /// is empty.
        /// </summary>
        protected Boolean NotContainsName(ArrayList parsers, String name) {
            foreach (ICellParser cellParser in parsers) {
                if (cellParser.Name == name) {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns true when no parser has this exact type string.
        /// </summary>
        protected bool NotContainsType(ArrayList parsers, string type) {
            foreach (ICellParser cellParser in parsers) {
                if (cellParser.Type == type) {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Removes every parser of the given type. Matches are gathered into a separate list first,
        /// because removing from an ArrayList while iterating it with foreach throws
        /// InvalidOperationException.
        /// </summary>
        protected void DeleteType(ArrayList parsers, string type) {
            bool NotContainType = false;
            foreach (ICellParser cellParser in parsers) {
                if (cellParser.Type == type) {
                    break;
                }
            }

            if (!NotContainType) {
                ArrayList deleteParsers = new ArrayList();
                foreach (ICellParser cellParser in parsers) {
                    if (cellParser.Type == type) {
                        deleteParsers.Add(cellParser);
                    }
                }
                DeleteParser(deleteParsers, parsers);
            }
        }

        /// <summary>
        /// Removes each listed parser once, by equality.
        /// </summary>
        protected void DeleteParser(ArrayList deleteParsers, ArrayList parsers) {
            foreach (ICellParser cellParser in deleteParsers) {
                parsers.Remove(cellParser);
            }
        }

        /// <summary>
        /// Cancelling the dialog does nothing. A save failure is logged and shown with the file
        /// name, and the settings stay in memory.
        /// </summary>
        private void lnkSaveSettings_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            using (SaveFileDialog dlg = new SaveFileDialog()) {
                dlg.DefaultExt = ".import.settings.xml";
                dlg.Filter = "Настройки импорта контрагентов|*.import.settings.xml|Все файлы|*.*";
                dlg.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath);
                dlg.Title = "Сохранить настройки импорта контрагентов в файл";
                dlg.RestoreDirectory = true;
                if (dlg.ShowDialog() == DialogResult.OK) {
                    String fn = dlg.FileName;
                    try {
                        m_Settings.Save(fn);
                    } catch (Exception ex) {
                        String msg = String.Format("Не могу записать настройки импорта контрагентов в файл\r\n{0}", fn);
                        log.Error(msg, ex);
                        Alert.Error(this, msg, ex);
                        return;
                    }
                }
            }
        }
        #endregion
        /// <summary>
        /// One logger is shared by every instance and named after the declaring type.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
