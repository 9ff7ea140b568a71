/*
 * Shows one object's fields as grid rows with Name, New, Old, a pointer-arrow column and Merged,
 * bound to an ObjectValuesWithFilteredFields. SetData only stores the fields, settings and
 * decision. UpdateGrid then copies the settings' show flags into the wrapper, rebinds the grid
 * from scratch, fills the pointer column, sets titles and visibility, attaches Merge click
 * handlers, sizes the columns and applies colours and fonts. SetData must come before UpdateGrid,
 * and grid rows are matched to fields by index. The three fonts are static and shared by every
 * instance.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.UI;
using Xceed.Utils;
using Xceed.Grid.Collections;

namespace GALRIRIX.Merger
{
	[DesignerCategory("UserControl")]
	public partial class FieldTable : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Bold marks whichever of Old or New equals Merged, italic marks key fields whose editing
		/// is turned off, and regular is the default.
		/// </summary>
		private static Font f_merged = CreateFontByFontStyle(FontStyle.Bold);
		private static Font f_diff = CreateFontByFontStyle(FontStyle.Italic);
		private static Font f_normal = CreateFontByFontStyle(FontStyle.Regular);
		/// <summary>
		/// Old, New and Merged are looked up both as grid column names and as the cell
		/// AccessibleName in CellDoubleClick.
		/// </summary>
		private const string OLD_COLNAME = "Old";
		private const string NEW_COLNAME = "New";
		private const string MERGED_COLNAME = "Merged";
		private const string POINTER_COLNAME = "pointer";
		public const string colOldTitle = "Старое значение";
		public const string colNewTitle = "Новое значение";
		public const string colMergedTitle = "Оставить значение";
		protected System.ComponentModel.Container components;
		public GridControl grid;
		protected DataRow dataRowTemplate;
		protected VisualGridElementStyle dataRowStyle;
		protected ColumnManagerRow columnManagerRow;

		protected LinkLabel linkEdit;
		protected LinkLabel linkDefaultMerge;

		protected ConflictDecision m_Decision;
		protected IViewFieldsSettings m_Settings;
		public ObjectValuesWithFilteredFields m_Fields;

		/// <summary>
		/// Grid width when it was last recorded, used by grid_SizeChanged to measure how much the
		/// width changed.
		/// </summary>
		protected int CurrTableWidth;
		
		public bool ShowNewColumn { get {return m_Settings.ShowNewColumn;}}
		
		protected static Font CreateFontByFontStyle(FontStyle style)
		{
			return new Font("Microsoft Sans Serif", 8.25F, style, GraphicsUnit.Point,((System.Byte)(204)));
		}

		/// <summary>
		/// New and Old are reset to regular first so fonts from an earlier state do not remain;
		/// only Merge changes them further. A key field with editing off gets italic in all three
		/// value cells. Otherwise, when Old and New differ, whichever equals Merged becomes bold.
		/// </summary>
		protected void SetFontsForRow(int iRow)
		{
			DataRow row = grid.DataRows[iRow];
			Font f = f_normal;
			((CellRow)row).Cells[NEW_COLNAME].Font = f;
			((CellRow)row).Cells[OLD_COLNAME].Font = f;

			if(m_Decision == ConflictDecision.Merge)
			{
				FieldValues fv=(FieldValues)(m_Fields.Fields[row.Index]);
				bool isKeyAndConfigIsWrong = fv.IsKeyField() && !m_Settings.EditKeyFields;
				if (isKeyAndConfigIsWrong)
				{
					((CellRow)row).Cells[MERGED_COLNAME].Font = f_diff;
					((CellRow)row).Cells[NEW_COLNAME].Font = f_diff;
					((CellRow)row).Cells[OLD_COLNAME].Font = f_diff;
				}
				else if(fv.Old != fv.New)
				{
					if(fv.Merged == fv.Old)((CellRow)row).Cells[OLD_COLNAME].Font = f_merged;
					if(fv.Merged == fv.New)((CellRow)row).Cells[NEW_COLNAME].Font = f_merged;
				}
			}
		}

		protected void ResolveValues(FieldValues row)
		{
			// Opens the resolver modally. Callers refresh and recolour afterwards, whatever the
			// dialog returns.
			ValueResolver valueRes = new ValueResolver(row);
			valueRes.ShowDialog(this);
		}
			
		public FieldTable()
		{
			Xceed.Grid.Licenser.LicenseKey = "<XCEED-GRID-LICENSE-KEY>";
			InitializeComponent();
			// Starting point for the width differences computed in grid_SizeChanged.
			CurrTableWidth = grid.Size.Width;
		}

		/// <summary>
		/// Only stores the references; the grid does not change until UpdateGrid.
		/// </summary>
		public virtual void SetData(ObjectValuesWithFilteredFields fields, IViewFieldsSettings settings,ConflictDecision decision)
		{
			m_Settings = settings;
			m_Fields = fields;
			m_Decision = decision;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
		protected void InitializeComponent()
		{
			this.grid = new Xceed.Grid.GridControl();
			this.dataRowTemplate = new Xceed.Grid.DataRow();
			this.dataRowStyle = new Xceed.Grid.VisualGridElementStyle();
			this.columnManagerRow = new Xceed.Grid.ColumnManagerRow();
			this.linkEdit = new System.Windows.Forms.LinkLabel();
			this.linkDefaultMerge = new System.Windows.Forms.LinkLabel();
			((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit();
			this.SuspendLayout();
			// 
			// grid
			// 
			this.grid.AllowCellNavigation = true;
			this.grid.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.grid.CanSelect = false;
			this.grid.Cursor = System.Windows.Forms.Cursors.Hand;
			this.grid.DataRowTemplate = this.dataRowTemplate;
			this.grid.DataRowTemplateStyles.Add(this.dataRowStyle);
			this.grid.FixedHeaderRows.Add(this.columnManagerRow);
			this.grid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.grid.GridLineColor = System.Drawing.SystemColors.ControlText;
			this.grid.HideSelection = true;
			this.grid.Location = new System.Drawing.Point(0, 0);
			this.grid.Name = "grid";
			this.grid.ReadOnly = false;
			this.grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.grid.ShowFocusRectangle = true;
			this.grid.Size = new System.Drawing.Size(272, 120);
			this.grid.TabIndex = 17;
			this.grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
			this.grid.SizeChanged += new System.EventHandler(this.grid_SizeChanged);
			// 
			// dataRowTemplate
			// 
			this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
			// 
			// linkEdit
			// 
			this.linkEdit.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.linkEdit.AutoSize = true;
			this.linkEdit.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkEdit.Location = new System.Drawing.Point(176, 128);
			this.linkEdit.Name = "linkEdit";
			this.linkEdit.Size = new System.Drawing.Size(91, 16);
			this.linkEdit.TabIndex = 18;
			this.linkEdit.TabStop = true;
			this.linkEdit.Text = "Редактировать…";
			this.linkEdit.TextAlign = System.Drawing.ContentAlignment.TopRight;
			this.linkEdit.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkEdit_LinkClicked);
			// 
			// linkDefaultMerge
			// 
			this.linkDefaultMerge.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.linkDefaultMerge.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkDefaultMerge.Location = new System.Drawing.Point(8, 128);
			this.linkDefaultMerge.Name = "linkDefaultMerge";
			this.linkDefaultMerge.Size = new System.Drawing.Size(160, 16);
			this.linkDefaultMerge.TabIndex = 19;
			this.linkDefaultMerge.TabStop = true;
			this.linkDefaultMerge.Text = "Заполнить всё по умолчанию";
			this.linkDefaultMerge.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkDefaultMerge_LinkClicked);
			// 
			// FieldTable
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(272, 152);
			this.Controls.Add(this.linkDefaultMerge);
			this.Controls.Add(this.linkEdit);
			this.Controls.Add(this.grid);
			this.Name = "FieldTable";
			this.Size = new System.Drawing.Size(272, 152);
			((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
		
		/// <summary>
		/// First copies view settings (which fields to show) to m_Fields;
		///		grid source is set to null, cleared;
		///		sets new source and data for grid columns.
		///		
		///		SetDecisionColumnsVisibility;
		///		SetEventHandlersForCells;
		///		SetColorAndFontForGrid
		/// </summary>
		public void UpdateGrid()
		{
			// The settings are copied into the field wrapper before the grid is bound to its
			// Fields.
			m_Fields.m_ShowOldEmpty = m_Settings.ShowInfill;
			m_Fields.m_ShowNewEmpty = m_Settings.ShowAbsent;
			m_Fields.m_ShowBothEmpty = m_Settings.ShowEmpty;
			m_Fields.m_ShowBothEqual = m_Settings.ShowEqual;

			grid.GroupTemplates.Clear();
			
			// Columns, rows and the previous binding are all discarded, so every call rebuilds the
			// grid from scratch.
			grid.Columns.Clear();
			grid.DataRows.Clear();
			grid.DataSource = null;
			grid.DataSource = m_Fields.Fields;
			// Order matters: the pointer column must exist before its position and visibility are
			// set. Widths, colours and fonts need the final visible columns.
			InitPointerColumn();
			SetDecisionColumnsVisibility();
			SetEventHandlersForCells();
			grid.Refresh();

			AdjustColumnWidths();
			SetColorAndFontForGrid();
		}
		/// <summary>
		/// Used in UpdateGrid to set grid column titles and visibility depending on merge variant
		/// </summary>
		private void SetDecisionColumnsVisibility()
		{
			foreach(Column column in grid.Columns)
			{
				// Columns other than the five known names are hidden. Pointer and Merged are shown
				// only for Merge, and New only when the settings allow it.
				switch(column.FieldName)
				{
					case "Name":
						column.VisibleIndex = 0;
						column.Title = "Поле";
						break;
					case NEW_COLNAME:
						column.VisibleIndex = 1;
						column.Visible = ShowNewColumn;
						column.Title = colNewTitle;
						break;
					case OLD_COLNAME:
						column.Title = colOldTitle;
						column.VisibleIndex = 2;
						break;
					case POINTER_COLNAME:
						column.VisibleIndex = 3;
						column.Visible = m_Decision == ConflictDecision.Merge;
						break;
					case MERGED_COLNAME:
						column.VisibleIndex = 4;
						column.Visible = m_Decision == ConflictDecision.Merge;
						column.Title = m_Decision == ConflictDecision.Add ? ("Новый объект") : (colMergedTitle);
						break;
					default:
						column.Visible = false;
						break;
				}
			}
		}

		/// <summary>
		/// Adds the pointer column (if absent) and fills it with arrows for rows that have values
		/// </summary>
		protected void InitPointerColumn()
		{
			string arrow = '→'.ToString();
			// Added only when it is missing. It is not part of the bound data, so its cells are
			// filled by index below.
			if (grid.Columns[POINTER_COLNAME] == null)
				grid.Columns.Add(new Column(POINTER_COLNAME));
			for (int i = 0; i < m_Fields.Fields.Count; i++)
			{
				DataRow row = grid.DataRows[i];
				Cell cell = ((CellRow)row).Cells[POINTER_COLNAME];
				cell.Font = new Font("Times New Roman", 8.25F);
				FieldValues fv = (FieldValues)(m_Fields.Fields[i]);
				// A row whose Old and New are both empty gets no arrow.
				cell.Value = (fv.Old == "" && fv.New == "") ? "" : arrow;
				row.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
			}
			grid.Columns[POINTER_COLNAME].Title = "";
		}
	}
}
