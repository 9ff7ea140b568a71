/*
 * Edits the conditions of one named user filter in a read-only grid and saves the filter under a
 * name taken from a text box. A parent FilterListControl drives it through events: an edit request
 * loads a filter (DataLoad), loading the list hides this control, and finalizing the view offers
 * to save unsaved changes. Adding or changing a condition goes through FilterConditionDialog, and
 * SaveFilterItem then updates both the filter's FieldFilters list and the matching grid row.
 * m_ModifyFilterIndex selects the mode: -1 appends, any other value replaces that row. Saving
 * checks the name and then adds or changes the filter through the UserFilter store according to
 * FilterAction; saving or cancelling raises CloseEvent.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using GALRIRIX.Common;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Filters.UserDefined;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Filters.Dialogs;
using Xceed.Grid;
using Xceed.Grid.Collections;



namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for FilterConditionsControl.
	/// </summary>
	public class FilterConditionsControl : System.Windows.Forms.UserControl
	{
		private Xceed.Grid.GridControl m_Grid;
		private Xceed.Grid.Column column1;
		private Xceed.Grid.Column column2;
		private Xceed.Grid.DataRow dataRow1;
		private Xceed.Grid.ColumnManagerRow columnManagerRow1;
		private Xceed.Grid.ColumnManagerCell columnManagerCell1;
		private Xceed.Grid.ColumnManagerCell columnManagerCell2;

		/// <summary>
		/// Set by every add, change, delete and clear. Reset by a successful save and by cancel,
		/// and read by OnFinalizeView.
		/// </summary>
		private bool m_IsChanged;

		internal bool IsChanged
		{
			get
			{
				return m_IsChanged;
			}
			set
			{
				m_IsChanged = value;
			}
		}

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.Button buttonDeleteFilterCondition;
		private System.Windows.Forms.Button buttonChangeFilterCondition;
		private System.Windows.Forms.Button buttonNewFilterCondition;
		private NamedCustomDBFilter m_Filter;
		/// <summary>
		/// A view of the loaded filter's FieldFilters, null until DataLoad supplies a filter. The
		/// code treats a grid row's Index as the position of its item in this list.
		/// </summary>
		private ArrayList m_FilterValues
		{
			get
			{
				return m_Filter != null ? m_Filter.FieldFilters : null;
			}
			set
			{
				if(m_Filter != null)
					m_Filter.FieldFilters = value;
			}
		}
		private System.Windows.Forms.TextBox textBoxFilterName;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button buttonSaveFilter;
		
		// Parent UI
		internal FilterListControl theFilterListControl
		{
			// Hooks DataLoad, OnLoadFilters and OnFinalizeView to the parent's events, and keeps
			// the parent for the ContainsFilter name check.
			set
			{
				value.FilterListEditEvent += new FilterListControl.FilterListEditEventHandler(DataLoad);
				value.LoadFiltersEvent    += new EventHandler(OnLoadFilters);
				value.FinalizeViewEvent   += new EventHandler(OnFinalizeView);

				m_FilterControl = value;
			}
		}

		internal object Home
		{
			set
			{
				m_Home = value;
			}
		}

		internal FilterAction FilterAction
		{
			get
			{
				return m_FilterAction;
			}
			set
			{
				m_FilterAction = value;
			}
		}

		// Событие для родителя - Закрыть контрол
		public event CloseEventHandler CloseEvent;

		/// <summary>
		/// Returns the typed name, which can differ from m_Filter.Name until a save assigns it.
		/// </summary>
		internal string LastFilter
		{
			get
			{
				return textBoxFilterName.Text;
			}
		}

		private UserFilter UserFilter
		{
			get
			{
				// Comes from the state passed in DataLoad, so UserFilter and UserFilterType are
				// usable only after a filter is loaded.
				return m_UserFilterState.UserFilterInstance;
			}
		}

		private string UserFilterType
		{
			get
			{
				return m_UserFilterState.UserFilterType; 
			}
		}

		/// <summary>
		/// -1 means the next dialog result is appended; any other value is the grid row and list
		/// slot it replaces.
		/// </summary>
		private int modifyFilterIndex  = -1;

		private Xceed.Grid.Column columnFilled;
		private Xceed.Grid.ColumnManagerCell columnManagerCell3;
		private Xceed.Grid.DataCell dataCell1;
		private FilterListControl m_FilterControl;
		private Object m_Home;
		private FilterAction m_FilterAction;
		private Xceed.Grid.DataCell dataCell2;
		private Xceed.Grid.DataCell dataCell3;
		private System.Windows.Forms.Button buttonClearAll;
		private System.Windows.Forms.Button buttonCancel;

		private IUserFilterState m_UserFilterState;

		public FilterConditionsControl()
		{
			// The grid license key is assigned before InitializeComponent constructs the grid.
			Xceed.Grid.Licenser.LicenseKey = "YOUR-XCEED-GRID-LICENSE-KEY";
			InitializeComponent();
		}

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

		/// <summary>
		/// Offers to save only when there are unsaved changes and at least one condition, and only
		/// when Alert.YesNo returns true. SaveFilter's result is ignored, so a failed name check
		/// leaves IsChanged set.
		/// </summary>
		protected void OnFinalizeView(object sender, EventArgs ea) 
		{
			if(IsChanged && m_FilterValues.Count != 0 &&
				Alert.YesNo(this, "Сохранить изменения в фильтре " + m_Filter.Name))
			{	
				SaveFilter();
			}
		}

		public void DataLoad(object sender, FilterListEditEventArgs ea) 
		{
			// Resetting to -1 before the loop makes DataLoadFilterItem append one row per item
			// instead of overwriting a row.
			m_ModifyFilterIndex = -1;
			m_Filter = ea.Filter;
			FilterAction = ea.Action;
			m_UserFilterState = ea.UserFilterState;

			m_Grid.BeginInit();
			m_Grid.DataRows.Clear();
			// Each entry is cast to CustomFilterItem by foreach, so an entry of any other type
			// throws InvalidCastException.
			foreach(CustomFilterItem fi in m_FilterValues)
			{
				//Заполняем таблицу
				DataLoadFilterItem(fi);
			}
			m_Grid.EndInit();

			NormalizeGridAppearance(null, null);

			// An empty filter leaves only "add condition" and cancel usable.
			if(m_FilterValues.Count == 0) 
				StopEditAndDisableButtons();

			textBoxFilterName.Text = m_Filter.Name;
			Visible = true;
			Focus();

		}

		public void OnLoadFilters(object sender, EventArgs ea) 
		{
			this.Visible = false;
		}

		/// <summary>
		/// Fills cells 0, 1 and 2 with the title, the text built by PrepareDescription and
		/// IsFilledText. In the row template these cells bind to Column1 ("Поле"), Column2
		/// ("Значение") and columnFilled. Whether a row is appended or edited follows
		/// m_ModifyFilterIndex.
		/// </summary>
		private void DataLoadFilterItem(CustomFilterItem filteritem) 
		{
			m_Grid.BeginInit();
			Xceed.Grid.DataRow newDataRow = null;
			if(m_ModifyFilterIndex == -1)
			{
				newDataRow = m_Grid.DataRows.AddNew();
			}
			else
			{
				newDataRow = m_Grid.DataRows[m_ModifyFilterIndex];
				newDataRow.BeginEdit();
			}
			
			newDataRow.Cells[0].Value = filteritem.Title;

			StringBuilder sb = new StringBuilder();
			filteritem.PrepareDescription(sb);

			newDataRow.Cells[1].Value = sb.ToString();
			newDataRow.Cells[2].Value = filteritem.IsFilledText;

			// EndEdit commits the values for both the newly added row and the row opened with
			// BeginEdit.
			newDataRow.EndEdit();
			m_Grid.EndInit();
		}

		private void StopEditAndDisableButtons() 
		{
			m_ModifyFilterIndex = -1;
			SetButtonsEnabled(false);
		}

		private void EnableButtons() 
		{
			SetButtonsEnabled(true);
		}

		/// <summary>
		/// The "add condition" and cancel buttons are never toggled here, so a condition can always
		/// be added.
		/// </summary>
		private void SetButtonsEnabled(bool enabled) 
		{
			buttonClearAll.Enabled = enabled;
			buttonDeleteFilterCondition.Enabled = enabled;
			buttonChangeFilterCondition.Enabled = enabled;
			buttonSaveFilter.Enabled = enabled;
		}

		internal int m_ModifyFilterIndex
		{
			get
			{
				return modifyFilterIndex;
			}
			set
			{
				modifyFilterIndex = value;
			}
		}


		/// <summary>
		/// OnChange event handler
		/// Set m_ModifyFilterIndex property
		/// </summary>
		public void OnChange() 
		{
			// Records the current row's index so that the next SaveFilterItem replaces that row
			// instead of appending.
			m_ModifyFilterIndex = (m_Grid.CurrentRow as Xceed.Grid.DataRow).Index;
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_Grid = new Xceed.Grid.GridControl();
			this.column1 = new Xceed.Grid.Column();
			this.column2 = new Xceed.Grid.Column();
			this.columnFilled = new Xceed.Grid.Column();
			this.dataRow1 = new Xceed.Grid.DataRow();
			this.dataCell3 = new Xceed.Grid.DataCell();
			this.dataCell2 = new Xceed.Grid.DataCell();
			this.dataCell1 = new Xceed.Grid.DataCell();
			this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
			this.columnManagerCell3 = new Xceed.Grid.ColumnManagerCell();
			this.columnManagerCell1 = new Xceed.Grid.ColumnManagerCell();
			this.columnManagerCell2 = new Xceed.Grid.ColumnManagerCell();
			this.buttonDeleteFilterCondition = new System.Windows.Forms.Button();
			this.buttonChangeFilterCondition = new System.Windows.Forms.Button();
			this.buttonNewFilterCondition = new System.Windows.Forms.Button();
			this.textBoxFilterName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonSaveFilter = new System.Windows.Forms.Button();
			this.buttonClearAll = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
			this.SuspendLayout();
			// 
			// m_Grid
			// 
			this.m_Grid.AllowCellNavigation = false;
			this.m_Grid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.m_Grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.m_Grid.Columns.Add(this.column1);
			this.m_Grid.Columns.Add(this.column2);
			this.m_Grid.Columns.Add(this.columnFilled);
			this.m_Grid.DataRowTemplate = this.dataRow1;
			this.m_Grid.FixedHeaderRows.Add(this.columnManagerRow1);
			this.m_Grid.GridLineBackColor = System.Drawing.SystemColors.Control;
			this.m_Grid.GridLineColor = System.Drawing.SystemColors.ControlDark;
			this.m_Grid.Location = new System.Drawing.Point(10, 69);
			this.m_Grid.Name = "gridFilterValues";
			this.m_Grid.ReadOnly = true;
			this.m_Grid.RowSelectorPane.Visible = false;
			this.m_Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical;
			this.m_Grid.SelectionMode = System.Windows.Forms.SelectionMode.One;
			this.m_Grid.Size = new System.Drawing.Size(480, 287);
			this.m_Grid.SortedColumns.AddRange(new Xceed.Grid.Column[] {
																		   this.column1});
			this.m_Grid.TabIndex = 5;
			this.m_Grid.Title = "";
			this.m_Grid.TreeLineColor = System.Drawing.SystemColors.ControlDark;
			this.m_Grid.UIStyle = Xceed.UI.UIStyle.Standard;
			this.m_Grid.DoubleClick += new System.EventHandler(this.btnNewCondition_Click);
			// 
			// column1
			// 
			this.column1.SortDirection = Xceed.Grid.SortDirection.Ascending;
			this.column1.Title = "Поле";
			this.column1.VisibleIndex = 1;
			this.column1.Width = 257;
			this.column1.Initialize("Column1", typeof(string));
			// 
			// column2
			// 
			this.column2.SortDirection = Xceed.Grid.SortDirection.None;
			this.column2.Title = "Значение";
			this.column2.VisibleIndex = 2;
			this.column2.Width = 458;
			this.column2.Initialize("Column2", typeof(string));
			// 
			// columnFilled
			// 
			this.columnFilled.SortDirection = Xceed.Grid.SortDirection.None;
			this.columnFilled.Title = "Заполнен";
			this.columnFilled.VisibleIndex = 0;
			this.columnFilled.Width = 66;
			this.columnFilled.Initialize("column1", typeof(string));
			// 
			// dataRow1
			// 
			this.dataRow1.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
			this.dataRow1.Cells.Add(this.dataCell3);
			this.dataRow1.Cells.Add(this.dataCell2);
			this.dataRow1.Cells.Add(this.dataCell1);
			this.dataRow1.DoubleClick += new System.EventHandler(this.OnChangeFormConfirmCondition);
			// 
			// dataCell3
			// 
			this.dataCell3.BackColor = System.Drawing.SystemColors.Window;
			this.dataCell3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.dataCell3.ForeColor = System.Drawing.SystemColors.WindowText;
			this.dataCell3.ReadOnly = true;
			this.dataCell3.DoubleClick += new System.EventHandler(this.OnChangeFormConfirmCondition);
			this.dataCell3.Initialize("Column1");
			// 
			// dataCell2
			// 
			this.dataCell2.BackColor = System.Drawing.SystemColors.Window;
			this.dataCell2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.dataCell2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.dataCell2.ReadOnly = true;
			this.dataCell2.DoubleClick += new System.EventHandler(this.OnChangeFormConfirmCondition);
			this.dataCell2.Initialize("Column2");
			// 
			// dataCell1
			// 
			this.dataCell1.DoubleClick += new System.EventHandler(this.OnChangeFormConfirmCondition);
			this.dataCell1.Initialize("column1");
			// 
			// columnManagerRow1
			// 
			this.columnManagerRow1.Cells.Add(this.columnManagerCell3);
			// 
			// columnManagerCell3
			// 
			this.columnManagerCell3.Initialize("column1");
			// 
			// buttonDeleteFilterCondition
			// 
			this.buttonDeleteFilterCondition.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonDeleteFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonDeleteFilterCondition.Location = new System.Drawing.Point(242, 39);
			this.buttonDeleteFilterCondition.Name = "buttonDeleteFilterCondition";
			this.buttonDeleteFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonDeleteFilterCondition.TabIndex = 3;
			this.buttonDeleteFilterCondition.Text = "Удалить условие";
			this.buttonDeleteFilterCondition.Click += new System.EventHandler(this.buttonDeleteFilterCondition_Click);
			// 
			// buttonChangeFilterCondition
			// 
			this.buttonChangeFilterCondition.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonChangeFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonChangeFilterCondition.Location = new System.Drawing.Point(126, 39);
			this.buttonChangeFilterCondition.Name = "buttonChangeFilterCondition";
			this.buttonChangeFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonChangeFilterCondition.TabIndex = 2;
			this.buttonChangeFilterCondition.Text = "Изменить условие";
			this.buttonChangeFilterCondition.Click += new System.EventHandler(this.OnChangeFormConfirmCondition);
			// 
			// buttonNewFilterCondition
			// 
			this.buttonNewFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonNewFilterCondition.Location = new System.Drawing.Point(10, 39);
			this.buttonNewFilterCondition.Name = "buttonNewFilterCondition";
			this.buttonNewFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonNewFilterCondition.TabIndex = 1;
			this.buttonNewFilterCondition.Text = "Добавить условие";
			this.buttonNewFilterCondition.Click += new System.EventHandler(this.btnNewCondition_Click);
			// 
			// textBoxFilterName
			// 
			this.textBoxFilterName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textBoxFilterName.Location = new System.Drawing.Point(136, 10);
			this.textBoxFilterName.MaxLength = 100;
			this.textBoxFilterName.Name = "textBoxFilterName";
			this.textBoxFilterName.Size = new System.Drawing.Size(352, 21);
			this.textBoxFilterName.TabIndex = 0;
			this.textBoxFilterName.Text = "";
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(10, 10);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(121, 23);
			this.label1.TabIndex = 18;
			this.label1.Text = "Название фильтра";
			// 
			// buttonSaveFilter
			// 
			this.buttonSaveFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonSaveFilter.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonSaveFilter.Location = new System.Drawing.Point(80, 363);
			this.buttonSaveFilter.Name = "buttonSaveFilter";
			this.buttonSaveFilter.Size = new System.Drawing.Size(200, 23);
			this.buttonSaveFilter.TabIndex = 6;
			this.buttonSaveFilter.Text = "Сохранить фильтр";
			this.buttonSaveFilter.Click += new System.EventHandler(this.OnSaveFilter);
			// 
			// buttonClearAll
			// 
			this.buttonClearAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonClearAll.Location = new System.Drawing.Point(378, 39);
			this.buttonClearAll.Name = "buttonClearAll";
			this.buttonClearAll.Size = new System.Drawing.Size(113, 23);
			this.buttonClearAll.TabIndex = 4;
			this.buttonClearAll.Text = "Удалить все";
			this.buttonClearAll.Click += new System.EventHandler(this.OnClearAll);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Location = new System.Drawing.Point(291, 363);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(200, 23);
			this.buttonCancel.TabIndex = 7;
			this.buttonCancel.Text = "Отменить";
			this.buttonCancel.Click += new System.EventHandler(this.OnCancel);
			// 
			// FilterConditionsControl
			// 
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonClearAll);
			this.Controls.Add(this.buttonSaveFilter);
			this.Controls.Add(this.textBoxFilterName);
			this.Controls.Add(this.buttonDeleteFilterCondition);
			this.Controls.Add(this.buttonChangeFilterCondition);
			this.Controls.Add(this.buttonNewFilterCondition);
			this.Controls.Add(this.m_Grid);
			this.Controls.Add(this.label1);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterConditionsControl";
			this.Size = new System.Drawing.Size(500, 400);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
			this.ResumeLayout(false);

		}


		#region Зарезервированные обработчики событий

		public delegate void ChangeConditionEventHandler(object sender, ChangeConditionEventArgs ea);
		/// <summary>
		/// Delegate for CloseEvent; its arguments carry the filter name from the text box.
		/// </summary>
		public delegate void CloseEventHandler(object sender, CloseFilterConditionEventArgs ea);
		public delegate void EditFilterConditionLoadEventHandler(object sender, EditFilterConditionLoadEventArgs ea);
		/// <summary>
		/// CloseEvent is raised only after a successful save. On failure the warning has already
		/// been shown and the control stays open with its state unchanged.
		/// </summary>
		private void OnSaveFilter(object sender, System.EventArgs e)
		{
			if(! SaveFilter())
			{
				return;
			}
			m_ModifyFilterIndex = -1;
			IsChanged = false;
			CloseEvent.Invoke(this, new CloseFilterConditionEventArgs(textBoxFilterName.Text));
		}

		/// <summary>
		/// Accepts a name that UserFilter.CheckFilterName allows and the parent list does not yet
		/// contain, or an unchanged name while changing an existing filter. Example: editing "A"
		/// with ChangeFilter and keeping "A" passes, while NewFilter or CloneFilter named "A" fails
		/// when the list holds "A".
		/// </summary>
		private bool FilterChangedValidate() {
			if(   (UserFilter.CheckFilterName(UserFilterType, textBoxFilterName.Text) && ! m_FilterControl.ContainsFilter(textBoxFilterName.Text))
				|| (m_Filter.Name == textBoxFilterName.Text && FilterAction == FilterAction.ChangeFilter)) 
				{
					return true;
				}
			Alert.Warning(this, 
				"Фильтр с таким именем уже существует." + Environment.NewLine + "Введите другое имя.");
			return false;
		
		}
		/// <summary>
		/// Rejects any '*'; FilterDescriptionControl puts that character in front of system filter
		/// names.
		/// </summary>
		private bool FilterNameYesStar() {
			if(textBoxFilterName.Text.IndexOf("*") == -1)
			{
				return true;
			}
			Alert.Warning(this, "Имя фильтра не может содержать символ '*'." + Environment.NewLine 
				+ "Введите другое имя.");
			return false;

		}
		private bool FilterNameNoEmpty() {
			// A name made only of whitespace counts as empty.
			if(textBoxFilterName.Text.Trim() != String.Empty)
				return true;
			Alert.Warning(this, 
				"Имя фильтра не может быть пустым." + Environment.NewLine + "Введите другое имя.");
			return false;
		}

		/// <summary>
		/// The checks run in order (empty, '*', uniqueness), and the first failure shows its
		/// warning and stops. The new name is written into m_Filter before the store call, so it
		/// stays renamed even when that call returns false.
		/// </summary>
		private bool SaveFilter()
		{
			if( ! FilterNameNoEmpty()) 
			{
				return false;
			}
			if( ! FilterNameYesStar() ) 
			{
				return false;
			}
			if( ! FilterChangedValidate() ) 
			{
				return false;
			}

			switch(FilterAction) 
			{
				case FilterAction.ChangeFilter:
					// The old name is captured before renaming so the store can find the existing
					// entry.
					string oldName = m_Filter.Name;
					m_Filter.Name = textBoxFilterName.Text;
					return UserFilter.ChangeFilter(UserFilterType, oldName, m_Filter);
				case FilterAction.NewFilter:
					m_Filter.Name = textBoxFilterName.Text;
					return UserFilter.AddFilter(UserFilterType, m_Filter);
				case FilterAction.CloneFilter:
					m_Filter.Name = textBoxFilterName.Text;
					return UserFilter.AddFilter(UserFilterType, m_Filter);
				default:
					return false;
			}

		}


		private void btnNewCondition_Click(object sender, System.EventArgs e)
		{
			// Refuses once CustomItemCount reaches 3. The same handler also serves grid
			// double-clicks.
			if(m_Filter.CustomItemCount < 3)
			{
				m_ModifyFilterIndex = -1;
				StartDialog(m_ModifyFilterIndex);
			}
			else
				Alert.Warning(this, "Число незаполненных условий фильтра может быть не больше 3");
		}

		/// <summary>
		/// Appending enables the edit and save buttons, which matters for the first condition of an
		/// empty filter. Replacing writes the same slot that DataLoadFilterItem then rewrites,
		/// because both read the same m_ModifyFilterIndex.
		/// </summary>
		private void SaveFilterItem(CustomFilterItem filteritem) 
		{
			if(m_ModifyFilterIndex == -1)
			{
				m_FilterValues.Add(filteritem);
				EnableButtons();
			}
			else 
			{
				m_FilterValues[m_ModifyFilterIndex] = filteritem;
			}
			DataLoadFilterItem(filteritem);

			NormalizeGridAppearance(null, null);
			
			// Any stored condition marks the filter as changed, so cancel or finalize must decide
			// whether to save.
			IsChanged = true;
		}


		/// <summary>
		/// OnClick event handler for buttonChangeFilterCondition
		/// Calls StartDialog() using current selected row
		/// </summary>
		private void OnChangeFormConfirmCondition(object sender, System.EventArgs e)
		{
			// Wired to the change button and to double-clicks on the row template and its cells.
			// Nothing happens without a current row.
			if(m_Grid.CurrentRow != null)
			{
				m_ModifyFilterIndex = (m_Grid.CurrentRow as Xceed.Grid.DataRow).Index;
				StartDialog(m_ModifyFilterIndex);
			}
		}

		/// <summary>
		/// Callcs Dialog form for editing the current filter item
		/// </summary>
		private void StartDialog(int index) 
		{
			// The last argument tells the dialog whether CustomItemCount is still below 3.
			FilterConditionDialog dialog = 
				new FilterConditionDialog(m_Filter, index, m_Home, (m_Filter.CustomItemCount < 3));
			DialogResult dr = dialog.ShowDialog(this);
			// Only OK stores the dialog's item. On cancel the list and grid are unchanged, though
			// m_ModifyFilterIndex keeps the chosen row.
			if(dr == DialogResult.OK) {
				SaveFilterItem(dialog.CurrentFilterItem);
			}
		}



		private void buttonDeleteFilterCondition_Click(object sender, System.EventArgs e)
		{
			// The item and the row are removed at the same index so the list and grid stay
			// aligned. The buttons are disabled once the list is empty, even when no row was
			// selected.
			Xceed.Grid.DataRow irow = m_Grid.CurrentRow as Xceed.Grid.DataRow;
			if(irow != null)
			{
				m_FilterValues.RemoveAt(irow.Index);
				irow.Remove();
					
				NormalizeGridAppearance(null, null);

				IsChanged = true;
			}
			if(m_FilterValues.Count == 0) 
				StopEditAndDisableButtons();
		}

		/// <summary>
		/// Splits the grid's display width 16/42/rest. Example: a width of 500 gives 80, 210 and
		/// 210, and column2 takes the remainder so the three widths always add up to the display
		/// width. The EventHandler signature allows use as an event handler; calls here pass nulls.
		/// </summary>
		private void NormalizeGridAppearance(object sender, System.EventArgs e)
		{
			columnFilled.Width = Convert.ToInt32(m_Grid.DisplayRectangle.Width * 0.16);
			column1.Width = Convert.ToInt32(m_Grid.DisplayRectangle.Width * 0.42);
			column2.Width = m_Grid.DisplayRectangle.Width - column1.Width - columnFilled.Width;

			foreach(Xceed.Grid.Column col in m_Grid.Columns) 
			{
				col.ReadOnly = true;
			}
		}


		/// <summary>
		/// Only the flags are reset; conditions already written into m_Filter's FieldFilters list
		/// are not reverted here.
		/// </summary>
		private void OnCancel(object sender, System.EventArgs e)
		{
			m_ModifyFilterIndex = -1;
			IsChanged = false;
			OnClose();
		}

		private void OnClearAll(object sender, System.EventArgs e)
		{
			// An empty grid makes clearing a no-op, so IsChanged is not set.
			if(m_Grid.DataRows.Count == 0)
				return;

			m_FilterValues.Clear();
			m_Grid.DataRows.Clear();
			NormalizeGridAppearance(null, null);
			StopEditAndDisableButtons();
			IsChanged = true;
		}




		#endregion


		private void OnClose() 
		{
			// Buttons are re-enabled before closing so the next loaded filter starts with them
			// usable unless DataLoad disables them.
			EnableButtons();
			CloseEvent.Invoke(this, new CloseFilterConditionEventArgs(textBoxFilterName.Text));
		}

	}

	/// <summary>
	/// EventArgs for delegate ChangeConditionEventHandler
	/// </summary>
	public class ChangeConditionEventArgs : EventArgs 
	{
		/// <summary>
		/// Index of the condition row the event refers to.
		/// </summary>
		public int ModifiedIndex;
		public ChangeConditionEventArgs(int index) 
		{
			ModifiedIndex = index;
		}
	}

	/// <summary>
	/// EventArgs for delegate EditFilterConditionLoadEventHandler
	/// </summary>
	public class EditFilterConditionLoadEventArgs : EventArgs 
	{
		public int ModifiedIndex;
		public NamedCustomDBFilter Filter;
		public EditFilterConditionLoadEventArgs(NamedCustomDBFilter filter, int index) 
		{
			ModifiedIndex = index;
			Filter = filter;
		}
	}

	/// <summary>
	/// EventeArgs for delegate CloseEventHandler
	/// </summary>
	public class CloseFilterConditionEventArgs : EventArgs 
	{
		/// <summary>
		/// The text box contents when the control closed; after a cancel this may be a name that
		/// was never saved.
		/// </summary>
		public string FilterName;
		public CloseFilterConditionEventArgs(string name) 
		{
			FilterName = name;
		}
	}
}
