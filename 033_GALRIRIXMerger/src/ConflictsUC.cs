/*
 * Lists conflicts in an Xceed grid, shows how many there are in total, how many are unresolved and
 * how many are selected, and lets the user change decisions. Decisions change one at a time in
 * ConflictForm, or for all selected rows through pop-up menus. DataLoad binds a caller-owned
 * ArrayList of Conflict objects, and every later step assumes that grid row i shows mConflicts[i].
 * Each decision change ends in FixTableLookAndFeel, which reapplies column order, fonts, decision
 * colors and counters. mOldWidth is shared by UpdateColumnWidth and the SizeChanged handler, so a
 * resize only adds or removes the width difference.
 */
namespace GALRIRIX.Merger
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
    using Xceed.Grid;

	public class ConflictsUC : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Decision cell text colors: red for an unresolved conflict whose values differ, blue for
        /// an unresolved one whose old and new values are equal on its fields, and green for any
        /// other decision.
        /// </summary>
        protected static System.Drawing.Color ColorConflict = Color.FromArgb(255, 0, 0);
        protected static System.Drawing.Color ColorMerge = Color.FromArgb(0, 128, 0);
        protected static System.Drawing.Color ColorEqual = Color.FromArgb(0, 0, 255);

        /// <summary>
        /// Field names of the bound Conflict properties; only these three columns stay visible, and
        /// the decision column keeps a fixed width.
        /// </summary>
        private const string F_Old_Name = "OldObjectName";
        private const string F_Merged_Name = "MergedObjectName";
        private const string F_Decision_Text = "DecisionText";

		public Xceed.Grid.GridControl grid;
		private Xceed.Grid.DataRow dataRowTemplate1;
		private Xceed.Grid.VisualGridElementStyle dataRowStyle1;
		private Xceed.Grid.ColumnManagerRow columnManagerRow1;
		private System.Windows.Forms.LinkLabel linkMergeCurrent;
		private System.Windows.Forms.LinkLabel linkMergeSelected;
		private System.Windows.Forms.LinkLabel linkSelect;

		private System.ComponentModel.Container components = null;

		public ConflictsUC()
		{
            Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>";

			InitializeComponent();
            mOldWidth = grid.Size.Width;
            // Replaces the designer's » with a down arrow (U+2193); ChangeArrowsToTriangles swaps
            // it for a down-pointing triangle (U+25BC).
            linkSelect.Text = string.Format("Выделить объекты {0}", (char)0x2193);
            linkMergeSelected.Text = string.Format("Действия с объектами {0}", (char)0x2193);
		}

        public void ChangeArrowsToTriangles()
        {
            linkSelect.Text = string.Format("Выделить объекты {0}", (char)0x25BC);
            linkMergeSelected.Text = string.Format("Действия с объектами {0}", (char)0x25BC);
        }

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && ((this.components != null) ) )
			{
				this.components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Borrowed Data Sources (Don't own data sources)

        /// <summary>
        /// Held by reference, not copied, and used as the grid's data source; index i here must
        /// match grid row i, and every item must be a Conflict or the casts below throw.
        /// </summary>
        private ArrayList mConflicts;
        /// <summary>
        /// Double-click handlers are attached only to the rows that exist right after binding; then
        /// titles, order, widths and counters are set up.
        /// </summary>
        public void DataLoad(ArrayList aconflicts)
        {
            mConflicts = aconflicts;
            grid.DataSource = mConflicts;
            AddCellDoubleClickHandler();
            internalFixTableLookAndFeel();
        }

        private void internalFixTableLookAndFeel()
        {
            FixTableLookAndFeel();
            UpdateColumnWidth();
        }

        /// <summary>
        /// Orders the visible columns as decision text, old name, merged name and hides every other
        /// bound column. It runs again after each decision change to redo fonts, colors and
        /// counters.
        /// </summary>
        public void FixTableLookAndFeel()
        {
            var cols = grid.Columns;

            foreach (Column col in cols)
            {
                switch (col.FieldName)
                {
                    case F_Old_Name:
                        col.Title = "Объект";
                        col.VisibleIndex = 1;
                        break;
                    case F_Merged_Name:
                        col.Title = "Новый объект";
                        col.VisibleIndex = 2;
                        break;
                    case F_Decision_Text:
                        col.Title = "Состояние";
                        col.VisibleIndex = 0;
                        break;
                    default:
                        col.Visible = false;
                        break;
                }
            }

            ChangeConflictNameColors();
            grid.Refresh();
            DisplayConflictResolutionStat();
        }

        /// <summary>
        /// Gives the decision column 150 pixels and splits the rest equally after subtracting the
        /// row selector width and 23 more pixels. For example, a 624-pixel grid with a 20-pixel
        /// selector leaves 431, so every other column, hidden ones included, gets 215 by integer
        /// division. mOldWidth is reset here so that later resizes start from this layout.
        /// </summary>
        private void UpdateColumnWidth()
        {
            const int conflictNameWidth = 150;
            
            mOldWidth = grid.Width;
            int width = mOldWidth - grid.RowSelectorPane.Width - 23 - conflictNameWidth;
            int w = width / 2;
            foreach (Column col in grid.Columns)
            {
                col.Width = col.FieldName == F_Decision_Text ? conflictNameWidth : w;
            }
        }

        private void AddCellDoubleClickHandler()
        {
            foreach (DataRow row in grid.DataRows)
            {
                foreach (Cell cell in row.Cells)
                {
                    cell.DoubleClick += new EventHandler(cell_DoubleClick);
                }
            }
        }

        #endregion

        #region Designer generated code

        private System.Windows.Forms.Label lTotalConflictTitle;
		private System.Windows.Forms.TextBox txtTotalConflictCount;
		private System.Windows.Forms.Label lUnresolvedConflictTitle;
		private System.Windows.Forms.TextBox txtUnresolvedConflictsCount;
		private System.Windows.Forms.Label lSelectedTitle;
		private System.Windows.Forms.TextBox txtSelectedCount;

		private void InitializeComponent()
		{
            this.grid = new Xceed.Grid.GridControl();
            this.dataRowTemplate1 = new Xceed.Grid.DataRow();
            this.dataRowStyle1 = new Xceed.Grid.VisualGridElementStyle();
            this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            this.linkMergeCurrent = new System.Windows.Forms.LinkLabel();
            this.linkMergeSelected = new System.Windows.Forms.LinkLabel();
            this.linkSelect = new System.Windows.Forms.LinkLabel();
            this.lTotalConflictTitle = new System.Windows.Forms.Label();
            this.txtTotalConflictCount = new System.Windows.Forms.TextBox();
            this.lUnresolvedConflictTitle = new System.Windows.Forms.Label();
            this.txtUnresolvedConflictsCount = new System.Windows.Forms.TextBox();
            this.lSelectedTitle = new System.Windows.Forms.Label();
            this.txtSelectedCount = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
            this.SuspendLayout();
            this.grid.AllowCellNavigation = false;
            this.grid.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right;
            this.grid.BackColor = System.Drawing.Color.White;
            this.grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.grid.DataRowTemplate = this.dataRowTemplate1;
            this.grid.DataRowTemplateStyles.Add(this.dataRowStyle1);
            this.grid.FixedHeaderRows.Add(this.columnManagerRow1);
            this.grid.GridLineColor = System.Drawing.SystemColors.ControlText;
            this.grid.HideSelection = false;
            this.grid.Location = new System.Drawing.Point(8, 8);
            this.grid.Name = "grid";
            this.grid.ReadOnly = false;
            this.grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.grid.ShowFocusRectangle = true;
            this.grid.Size = new System.Drawing.Size(624, 208);
            this.grid.TabIndex = 18;
            this.grid.Title = "Конфликты";
            this.grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            this.grid.SizeChanged += new System.EventHandler(this.ConflictsUC_SizeChanged);
            this.grid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ConflictsUC_KeyDown);
            this.grid.SelectedRowsChanged += new System.EventHandler(this.grid_SelectedRowsChanged);
            this.dataRowTemplate1.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            this.columnManagerRow1.CanBeCurrent = true;
            this.columnManagerRow1.CanBeSelected = true;
            this.linkMergeCurrent.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.linkMergeCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkMergeCurrent.Font = new System.Drawing.Font("Times New Roman", 9F);
            this.linkMergeCurrent.Location = new System.Drawing.Point(440, 248);
            this.linkMergeCurrent.Name = "linkMergeCurrent";
            this.linkMergeCurrent.Size = new System.Drawing.Size(200, 16);
            this.linkMergeCurrent.TabIndex = 19;
            this.linkMergeCurrent.TabStop = true;
            this.linkMergeCurrent.Text = "Редактировать текущий конфликт…";
            this.linkMergeCurrent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkMergeCurrent.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkMergeCurrent_LinkClicked);
            this.linkMergeSelected.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left));
            this.linkMergeSelected.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkMergeSelected.Font = new System.Drawing.Font("Times New Roman", 9F);
            this.linkMergeSelected.Location = new System.Drawing.Point(136, 248);
            this.linkMergeSelected.Name = "linkMergeSelected";
            this.linkMergeSelected.Size = new System.Drawing.Size(144, 16);
            this.linkMergeSelected.TabIndex = 23;
            this.linkMergeSelected.TabStop = true;
            this.linkMergeSelected.Text = "Действия с объектами »";
            this.linkMergeSelected.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.linkMergeSelected.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkMergeSelected_LinkClicked);
            this.linkSelect.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left));
            this.linkSelect.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkSelect.Font = new System.Drawing.Font("Times New Roman", 9F);
            this.linkSelect.Location = new System.Drawing.Point(8, 248);
            this.linkSelect.Name = "linkSelect";
            this.linkSelect.Size = new System.Drawing.Size(120, 16);
            this.linkSelect.TabIndex = 24;
            this.linkSelect.TabStop = true;
            this.linkSelect.Text = "Выделить объекты »";
            this.linkSelect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkSelect.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkSelect_LinkClicked);
            this.lTotalConflictTitle.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.lTotalConflictTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lTotalConflictTitle.Location = new System.Drawing.Point(304, 224);
            this.lTotalConflictTitle.Name = "lConflictCount";
            this.lTotalConflictTitle.Size = new System.Drawing.Size(104, 20);
            this.lTotalConflictTitle.TabIndex = 25;
            this.lTotalConflictTitle.Text = "Всего конфликтов";
            this.lTotalConflictTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.txtTotalConflictCount.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.txtTotalConflictCount.Location = new System.Drawing.Point(408, 224);
            this.txtTotalConflictCount.Name = "txtConflictCount";
            this.txtTotalConflictCount.ReadOnly = true;
            this.txtTotalConflictCount.Size = new System.Drawing.Size(40, 20);
            this.txtTotalConflictCount.TabIndex = 26;
            this.txtTotalConflictCount.Text = "10000";
            this.lUnresolvedConflictTitle.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.lUnresolvedConflictTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lUnresolvedConflictTitle.Location = new System.Drawing.Point(448, 224);
            this.lUnresolvedConflictTitle.Name = "lUnresolvedConflictCount";
            this.lUnresolvedConflictTitle.Size = new System.Drawing.Size(144, 20);
            this.lUnresolvedConflictTitle.TabIndex = 27;
            this.lUnresolvedConflictTitle.Text = "из них не неразрешённых";
            this.lUnresolvedConflictTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.txtUnresolvedConflictsCount.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.txtUnresolvedConflictsCount.Location = new System.Drawing.Point(592, 224);
            this.txtUnresolvedConflictsCount.Name = "txtUnresolvedConflictsCount";
            this.txtUnresolvedConflictsCount.ReadOnly = true;
            this.txtUnresolvedConflictsCount.Size = new System.Drawing.Size(40, 20);
            this.txtUnresolvedConflictsCount.TabIndex = 28;
            this.txtUnresolvedConflictsCount.Text = "10000";
            this.lSelectedTitle.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left));
            this.lSelectedTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lSelectedTitle.Location = new System.Drawing.Point(8, 224);
            this.lSelectedTitle.Name = "lSelected";
            this.lSelectedTitle.Size = new System.Drawing.Size(112, 20);
            this.lSelectedTitle.TabIndex = 29;
            this.lSelectedTitle.Text = "Выделено объектов";
            this.lSelectedTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.txtSelectedCount.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left));
            this.txtSelectedCount.Location = new System.Drawing.Point(120, 224);
            this.txtSelectedCount.Name = "txtSelectedCount";
            this.txtSelectedCount.ReadOnly = true;
            this.txtSelectedCount.Size = new System.Drawing.Size(40, 20);
            this.txtSelectedCount.TabIndex = 30;
            this.txtSelectedCount.Text = "10000";
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(496, 184);
            this.Controls.Add(this.txtSelectedCount);
            this.Controls.Add(this.lSelectedTitle);
            this.Controls.Add(this.txtUnresolvedConflictsCount);
            this.Controls.Add(this.lUnresolvedConflictTitle);
            this.Controls.Add(this.txtTotalConflictCount);
            this.Controls.Add(this.lTotalConflictTitle);
            this.Controls.Add(this.linkSelect);
            this.Controls.Add(this.linkMergeSelected);
            this.Controls.Add(this.linkMergeCurrent);
            this.Controls.Add(this.grid);
            this.Name = "ConflictsUC";
            this.Size = new System.Drawing.Size(640, 272);
            ((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
            this.ResumeLayout(false);
		}
		
        /// <summary>
        /// Opens the editor for the current row, then reapplies the table styling whether or not
        /// the dialog was confirmed.
        /// </summary>
        private void cell_DoubleClick(object sender, EventArgs e)
        {
            indState_DoubleClick();
            FixTableLookAndFeel();
        }

		/// <summary>
		/// Merged names appear in italics when the decision is a nonzero value other than Add, and
		/// in regular style otherwise; each cell gets a new Font object.
		/// </summary>
		private void ChangeConflictNameColors()
		{
			for (int ix = 0; ix < grid.DataRows.Count; ix++)
			{
				Conflict conflict = (Conflict)mConflicts[ix];
                FontStyle fs = conflict.Decision != 0 &&
                    conflict.Decision != ConflictDecision.Add
                    ? FontStyle.Italic : FontStyle.Regular;
				grid.DataRows[ix].Cells["MergedObjectName"].Font =
                    new Font("Microsoft Sans Serif", 8.25F, fs); 
			}
		}

		/// <summary>
		/// The dialog edits a ConflictBuffer built from the conflict. Only an OK result runs the
		/// buffer's SaveData and copies the dialog's decision onto the conflict. IndexOf gives -1
		/// when the current row is not among the data rows, and then nothing opens.
		/// </summary>
		private void indState_DoubleClick()
		{
			int ix = grid.DataRows.IndexOf((DataRow)grid.CurrentRow);
			if (ix >= 0)
			{
				Conflict conflict = (Conflict)mConflicts[ix];
                ConflictBuffer buf = new ConflictBuffer(conflict);
				ConflictForm confl = new ConflictForm(buf);
                confl.Decision = buf.Decision;
				DialogResult dret = confl.ShowDialog(this);
				if (dret == DialogResult.OK)
                {
                    buf.SaveData();
					conflict.Decision = confl.Decision;
					FixTableLookAndFeel();
                }
			}
		}

		/// <summary>
		/// Colors each decision cell and counts the Conflicted rows. For example, rows with
		/// decisions Conflicted (old equal to new), Conflicted (values differ) and Merge show blue,
		/// red and green, and the counters read 3 total and 2 unresolved.
		/// </summary>
		private void DisplayConflictResolutionStat()
		{
			int notRslv = 0;
			for (int ix = 0; ix < grid.DataRows.Count; ix++)
			{
				Conflict conflict = (Conflict)mConflicts[ix];

                Color confColor = conflict.Decision == ConflictDecision.Conflicted ? 
                        (ObjectValues.AreEqual(conflict.Old, conflict.New, conflict.Fields) ? ColorEqual : ColorConflict) : ColorMerge;

                if (conflict.Decision == ConflictDecision.Conflicted)
                    notRslv++;

                grid.DataRows[ix].Cells[F_Decision_Text].ForeColor = confColor;
			}

            txtTotalConflictCount.Text = grid.DataRows.Count.ToString();
			txtUnresolvedConflictsCount.Text = notRslv.ToString();
		}

		private void linkMergeCurrent_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			indState_DoubleClick();
		}

        void AddColToArr(String name, ArrayList arr)
        {
            Column col = grid.Columns[name];
            if (col != null)
                arr.Add(col);
        }

        private int mOldWidth = 0;
		/// <summary>
		/// Spreads the change in grid width evenly over the old and merged name columns. Growing
		/// from 624 to 701 gives dw 77, so each column gets 38 more and the odd pixel is dropped. A
		/// column is left alone if it is hidden or the change would make its width negative, but
		/// mOldWidth still moves to the new width.
		/// </summary>
		private void ConflictsUC_SizeChanged(object sender, System.EventArgs e)
		{
            int newWidth = grid.Width;
            int dw = newWidth - mOldWidth;

            ArrayList arr = new ArrayList();
            AddColToArr(F_Merged_Name, arr);
            AddColToArr(F_Old_Name, arr);

            if (arr.Count != 0)
            {
                int eqWidth = dw / arr.Count;
                foreach (Column c in arr)
                {
                    int newCwidth = c.Width + eqWidth;
                    if (newCwidth >= 0 && c.Visible)
                        c.Width = newCwidth;
                }
            }

            mOldWidth = newWidth;
		}

		/// <summary>
		/// Linear search comparing rows with Equals; returns -1 when the row is not in DataRows.
		/// </summary>
		int GetRowIndex(DataRow row)
		{
			for (int ix = 0; ix < grid.DataRows.Count; ix++)
			{
				if (grid.DataRows[ix].Equals(row))
					return ix;
			}
			return -1;
		}
		
		/// <summary>
		/// Builds a new context menu of four bulk decisions on each click and shows it at the right
		/// end of the link.
		/// </summary>
		private void linkMergeSelected_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			ContextMenu cm = new ContextMenu();
			System.Windows.Forms.Menu.MenuItemCollection c = cm.MenuItems;

			c.Add(new System.Windows.Forms.MenuItem("&Добавить импортирумые объекты", 
				new System.EventHandler(linkMergeAddNew_Click)));
			c.Add(new System.Windows.Forms.MenuItem("&Игнорировать импортируемые объекты (ничего не менять)", 
				new System.EventHandler(linkMergeIgnore_Click)));
			c.Add(new System.Windows.Forms.MenuItem("&Обновить объекты в базе (оставлять конфликтующие значения неизменёнными - из базы)", 
				new System.EventHandler(linkMergeBaseOld_Click)));
			c.Add(new System.Windows.Forms.MenuItem("&Обновить объекты в базе (брать конфликтующие значения из импортированных данных)", 
				new System.EventHandler(linkMergeBaseNew_Click)));

			System.Drawing.Point p = linkMergeSelected.Location;
			p.X += linkMergeSelected.Size.Width;
			cm.Show(this, p);
		}
		
		/// <summary>
		/// Applies the given Conflict.Resolve delegate to the conflict behind each selected row,
		/// finding its index through GetRowIndex. Styling and counters are refreshed once, after
		/// the loop.
		/// </summary>
		private void LinkMergeResolveConflict(Conflict.Resolve resolveConflict)
		{
			foreach (DataRow row in grid.DataRows)
			{
				if (row.IsSelected)
				{
					int ix = GetRowIndex(row);
					Conflict conflict = (Conflict)mConflicts[ix];
					resolveConflict(conflict);
				}
			}
			FixTableLookAndFeel();
		}

		/// <summary>
		/// The four menu handlers differ only in which static resolver of Conflict they pass to
		/// LinkMergeResolveConflict.
		/// </summary>
		private void linkMergeAddNew_Click(object sender, System.EventArgs e)
		{
			LinkMergeResolveConflict(Conflict.sAddNew);
		}

		private void linkMergeIgnore_Click(object sender, System.EventArgs e)
		{
			LinkMergeResolveConflict(Conflict.sIgnore);
		}

		private void linkMergeBaseOld_Click(object sender, System.EventArgs e)
		{
			LinkMergeResolveConflict(Conflict.sMergeBasedOnOld);
		}

		private void linkMergeBaseNew_Click(object sender, System.EventArgs e)
		{
			LinkMergeResolveConflict(Conflict.sMergeBasedOnNew);
		}

		private void ConflictSelectAll()
		{
			grid.SelectedRows.Clear();
			foreach (DataRow row in grid.DataRows)
				grid.SelectedRows.Add(row);
			grid.Refresh();
		}

		private void linkSelect_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			ContextMenu cm = new ContextMenu();
			System.Windows.Forms.Menu.MenuItemCollection c = cm.MenuItems;

			c.Add(new System.Windows.Forms.MenuItem("&Всё!", 
				new System.EventHandler(linkSelectAll_Click)));
			c.Add(new System.Windows.Forms.MenuItem("&Неразрешённое", 
				new System.EventHandler(linkSelectConflicted_Click)));
			c.Add(new System.Windows.Forms.MenuItem("&Невыбранное", 
				new System.EventHandler(linkSelectUnselected_Click)));

			System.Drawing.Point p = linkSelect.Location;
			p.X += linkSelect.Size.Width;
			cm.Show(this, p);
		}

		private void linkSelectAll_Click(object sender, System.EventArgs e)
		{
			ConflictSelectAll();
		}

		/// <summary>
		/// Selects exactly the rows whose conflict is still Conflicted, looking the conflict up by
		/// the row's Index rather than through GetRowIndex.
		/// </summary>
		private void linkSelectConflicted_Click(object sender, System.EventArgs e)
		{
			grid.SelectedRows.Clear();
			foreach (DataRow row in grid.DataRows)
			{
				Conflict conflict = (Conflict)mConflicts[row.Index];
				if (conflict.Decision == ConflictDecision.Conflicted)
				{
					grid.SelectedRows.Add(row);
				}
			}
			grid.Refresh();
		}

		/// <summary>
		/// Inverts the selection row by row: selected rows are removed and unselected ones added.
		/// </summary>
		private void linkSelectUnselected_Click(object sender, System.EventArgs e)
		{
			foreach (DataRow row in grid.DataRows)
				if (row.IsSelected)
					grid.SelectedRows.Remove(row);
				else
                    grid.SelectedRows.Add(row);
			grid.Refresh();
		}

		private void ConflictsUC_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.A && e.Control)
			{
				ConflictSelectAll();
			}
		}

		/// <summary>
		/// Shows the selection count and enables the single-conflict link only when exactly one row
		/// is selected.
		/// </summary>
		private void grid_SelectedRowsChanged(object sender, System.EventArgs e)
		{
			int ct = grid.SelectedRows.Count;
			this.txtSelectedCount.Text = ct.ToString();
			this.linkMergeCurrent.Enabled = ct == 1;
		}

		#endregion
	}
}
