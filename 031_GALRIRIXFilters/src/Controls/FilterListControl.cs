/*
 * Shows the client-supplied filters and the user's own filters in one sorted list box, and lets
 * the user add, clone, edit or delete them, reporting each choice to listeners through events. The
 * owning dialog must be attached through theEditFilterDialog. Its LoadDialogEvent then calls
 * DataLoad, which stores the shared IUserFilterState and builds the list with FillInList.
 * filtersArray holds the filter objects in build order, while the list box holds sorted display
 * names with client filters marked by a leading '*', so IndexOf maps a display name back to an
 * array slot. Add, clone and edit disable the control and raise FilterListEditEvent; the
 * conditions control's close event re-enables it and rebuilds the list through Reset.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Filters.UserDefined;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for FilterListControl.
	/// </summary>
	public class FilterListControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnEdit;
		private System.Windows.Forms.Button btnClone;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.ListBox	lstFilters;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		#region Events

		#region EventType FilterListEdit

		/// <summary>
		/// Handler of a FilterListEdit event
		/// </summary>
		public delegate void FilterListEditEventHandler( object sender, FilterListEditEventArgs ea );
		public event FilterListEditEventHandler FilterListEditEvent;

		#endregion

		#region EventType FilterListSelect

		/// <summary>
		/// Handler of a FilterListSelect event
		/// </summary>
		public delegate void FilterListSelectEventHandler( object sender, FilterListSelectEventArgs ea );
		public event FilterListSelectEventHandler FilterListSelectEvent;

		#endregion

		/// <summary>
		/// LoadFiltersEvent handler
		/// </summary>
		public event EventHandler LoadFiltersEvent;

		/// <summary>
		/// FinalizeViewEvent handler
		/// </summary>
		public event EventHandler FinalizeViewEvent;

		#endregion 

		/// <summary>
		/// Upper bound that btnAdd_Click checks against the user filter count of the current type;
		/// because it is a public static field, changing it affects every instance.
		/// </summary>
		public static int MaxUserFilterCount = 20;

		/// <summary>
		/// Prefix for generated names; CreateUniqueFilterName appends a space and a number starting
		/// at 1.
		/// </summary>
		private static string newFilterTitle = "Новый фильтр";

		/// <summary>
		/// Filters in build order: entries from clientFilters first, then the user's filters; null
		/// when both sources are empty. Its order differs from the sorted list box, so look entries
		/// up by name with IndexOf.
		/// </summary>
		NamedCustomDBFilter[]	filtersArray;
		/// <summary>
		/// Filters handed in through DataLoad; these are the ones treated as standard and shown
		/// with a '*' prefix.
		/// </summary>
		ArrayList 				clientFilters = new ArrayList();
		/// <summary>
		/// Set by DataLoad; every property that reaches UserFilter, UserFilterType or
		/// FilterSpecifications dereferences it, so none of them may run before DataLoad.
		/// </summary>
		IUserFilterState		userFilterState;

		/// <summary>
		/// Index into the list box items, kept in step with SelectedIndex by
		/// lstFilters_SelectedIndexChanged.
		/// </summary>
		int current_item = -1;

		#region Properties

		/// <summary>
		/// Gets UserFilter
		/// </summary>
		UserFilter UserFilter
		{
			get
			{
				return this.userFilterState.UserFilterInstance;
			}
		}

		/// <summary>
		/// Gets UserFilterType
		/// </summary>
		private string UserFilterType
		{
			get
			{
				return this.userFilterState.UserFilterType;
			}
		}

		/// <summary>
		/// Gets FilterSpecifications
		/// </summary>
		FilterItemsSpecs FilterSpecifications
		{
			get
			{
				return this.userFilterState.FilterSpecifications;
			}
		}

		internal int CurrentItem
		{
			get
			{
				return this.current_item;
			}
			set
			{
				this.current_item = value;
			}
		}

		/// <summary>
		/// Reads the list item at CurrentItem, so CurrentItem must be a valid list index whenever
		/// this is read.
		/// </summary>
		internal bool IsStandartFilter 
		{
			get
			{
				return IsStandart(this.lstFilters.Items[this.CurrentItem].ToString());
			}
		}

		/// <summary>
		/// Looks for a matching name in clientFilters only, after removing '*'; an empty name
		/// returns false. Example: both "*Base" and "Base" return true when a client filter is
		/// named Base.
		/// </summary>
		internal bool IsStandart( string name )
		{
			if( name != String.Empty )
			{
				// Replace removes every '*' in the name, not only the leading marker.
				if(name[0] == '*')
					name = name.Replace("*", "");

				foreach( NamedCustomDBFilter filter in this.clientFilters )
					if( filter.Name == name )
						return true;
			}
			return false;
		}

		/// <summary>
		/// Write-only: subscribes to the conditions control's CloseEvent so that closing it
		/// re-enables this control and rebuilds the list; the control itself is not stored.
		/// </summary>
		internal FilterConditionsControl theFilterConditionsControl
		{
			set
			{
				value.CloseEvent += new FilterConditionsControl.CloseEventHandler( OnFilterConditionsControlClose );
			}
		}
		/// <summary>
		/// Write-only: hooks DataLoad to the dialog's LoadDialogEvent and forwards its
		/// FinalizeViewEvent; it must be set before the dialog raises LoadDialogEvent.
		/// </summary>
		internal GALRIRIX.Filters.Dialogs.EditFiltersDialog theEditFilterDialog
		{
			set
			{
				value.LoadDialogEvent += new GALRIRIX.Filters.Dialogs.EditFiltersDialog.EditFiltersDialogLoadEventHandler(DataLoad);
				value.FinalizeViewEvent += new EventHandler( OnFinalizeView );
			}
		}
		/// <summary>
		/// Returns the array element itself, or null when there are no filters; btnEdit_Click wraps
		/// it in a new NamedCustomDBFilter before sending it on.
		/// </summary>
		public NamedCustomDBFilter CurrentFilter
		{
			get
			{
				if(this.filtersArray == null || this.filtersArray.Length == 0)
					return null;

				// Maps the selected display name back to its slot in filtersArray, because the
				// sorted list order differs from the array order.
				return this.filtersArray[IndexOf(this.lstFilters.Items[this.lstFilters.SelectedIndex].ToString())];
			}
		}

		#endregion 

		public FilterListControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Raises the FinalizeViewEvent
		/// </summary>
		protected void OnFinalizeView(object sender, EventArgs ea)
		{
			// Re-raises the dialog's FinalizeViewEvent with this control as the sender.
			FinalizeViewEvent( this, new EventArgs() );
		}

		/// <summary>
		/// Cleanup any resources being used.
		/// </summary>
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
		private void InitializeComponent()
		{
			this.lstFilters = new ListBox();
			this.btnAdd= new Button();
			this.btnEdit = new Button();
			this.btnDelete = new Button();
			this.btnClone = new Button();			
			this.SuspendLayout();
			// 
			// lstFilters
			// 
			this.lstFilters.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.lstFilters.HorizontalScrollbar = true;
			this.lstFilters.Location = new Point(10, 10);
			this.lstFilters.Name = "listBoxFilters";
			this.lstFilters.Size = new Size(175, 264);
			this.lstFilters.TabIndex = 0;
			this.lstFilters.KeyDown += new KeyEventHandler(lstFilters_KeyDown);
			this.lstFilters.DoubleClick += new EventHandler(btnEdit_DoubleClick);
			this.lstFilters.SelectedIndexChanged += new EventHandler(lstFilters_SelectedIndexChanged);
			// 
			// btnAdd
			// 
			this.btnAdd.FlatStyle = FlatStyle.System;
			this.btnAdd.Location = new Point(10, 280);
			this.btnAdd.Name = "AddFilterButton";
			this.btnAdd.Size = new Size(175, 23);
			this.btnAdd.TabIndex = 1;
			this.btnAdd.Text = "Добавить";
			this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
			// 
			// btnEdit
			// 
			this.btnEdit.FlatStyle = FlatStyle.System;
			this.btnEdit.Location = new Point(10, 335);
			this.btnEdit.Name = "ChangeFilterButton";
			this.btnEdit.Size = new Size(175, 24);
			this.btnEdit.TabIndex = 3;
			this.btnEdit.Text = "Изменить";
			this.btnEdit.Click += new EventHandler(btnEdit_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.FlatStyle = FlatStyle.System;
			this.btnDelete.Location = new Point(10, 363);
			this.btnDelete.Name = "DeleteFilterButton";
			this.btnDelete.Size = new Size(175, 23);
			this.btnDelete.TabIndex = 4;
			this.btnDelete.Text = "Удалить";
			this.btnDelete.Click += new EventHandler(btnDelete_Click);
			// 
			// btnClone
			// 
			this.btnClone.FlatStyle = FlatStyle.System;
			this.btnClone.Location = new Point(10, 307);
			this.btnClone.Name = "CloneFilterButton";
			this.btnClone.Size = new Size(175, 23);
			this.btnClone.TabIndex = 2;
			this.btnClone.Text = "Клонировать";
			this.btnClone.Click += new EventHandler(btnClone_Click);
			// 
			// FilterListControl
			// 
			this.Controls.Add(this.btnClone);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnEdit);			
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.lstFilters);
			this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterListControl";
			this.Size = new Size(190, 400);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Initializes the controls
		/// </summary>
		/// <param name="ea"></param>
		public void DataLoad( object sender, Filters.Dialogs.EditFiltersDialogLoadEventArgs ea )
		{			
			// A null collection keeps the previous clientFilters; otherwise they are replaced by a
			// fresh list holding the given entries.
			if( ea.Filters != null )
			{
				this.clientFilters = new ArrayList();
				foreach( NamedCustomDBFilter filter in ea.Filters )
					clientFilters.Add( filter );

				this.CurrentItem = 0;
			}
			
			// Stored before FillInList, which reads UserFilter and UserFilterType from this state.
			this.userFilterState = ea.UserFilterState;

			// An empty name makes FillInList select the first sorted entry.
			FillInList(String.Empty);
		}

		/// <summary>
		/// Rebuilds the list, selecting filtername or the first entry when it is not found, then
		/// tells listeners the filters were reloaded.
		/// </summary>
		internal void Reset( string filtername )
		{					
			FillInList( filtername );
			LoadFiltersEvent( this, new EventArgs() );
		}

		/// <summary>
		/// Names in filtersArray order, without the '*' marker; null when filtersArray is null.
		/// </summary>
		private string[] FilterNames
		{
			get
			{
				string[]	res = null;
				int			ind = 0;
				if( this.filtersArray != null )
				{
					res = new string[this.filtersArray.Length];

					foreach ( NamedCustomDBFilter rec in this.filtersArray)
					{
						res[ind++] = rec.Name;
					}
				}
				return res;
			}
		}

		/// <summary>
		/// Fills in the list box
		/// </summary>
		private void FillInList( string filtername )
		{
			this.lstFilters.Items.Clear();
            
			ArrayList filter_list = this.UserFilter.GetNamedCustomDBFilters(this.UserFilterType);
			
			// After DataLoad clientFilters is never null, so this return is taken only when
			// neither list holds any filter.
			if( (filter_list == null || filter_list.Count == 0) && (this.clientFilters == null || this.clientFilters.Count == 0) )
			{
				this.filtersArray = null;
				this.btnEdit.Enabled = this.btnDelete.Enabled = false;
				this.FilterListSelectEvent( this, new FilterListSelectEventArgs(null, false) );
				return;
			}

			// Example: 2 client filters and 3 user filters give an array of 5, with slots 0-1 for
			// the client filters and 2-4 for the user filters.
			int count = ((filter_list == null)? 0 : filter_list.Count) +
						((this.clientFilters == null)? 0 : this.clientFilters.Count);
			
			this.filtersArray = new NamedCustomDBFilter[count];

			int i = 0;
			if( this.clientFilters != null )
				for (i=0;i<this.clientFilters.Count;i++)
				{
					this.filtersArray[i] = (NamedCustomDBFilter)this.clientFilters[i];
					
					// The '*' prefix marks a standard filter in the list; IndexOf and IsStandart
					// strip it to get back the filter name.
					this.lstFilters.Items.Add("*" + this.filtersArray[i].Name);
				}

			if( filter_list != null )
				foreach( NamedCustomDBFilter rec in filter_list )
				{
					// i continues from the client filter loop, so the user filters fill the slots
					// after them.
					this.filtersArray[i++] = rec;

					this.lstFilters.Items.Add(rec.Name);
				}

			// Sorting reorders only the list box, not filtersArray.
			this.lstFilters.Sorted = true;

			// After Clear SelectedIndex is -1, so setting it here raises SelectedIndexChanged, and
			// lstFilters_SelectedIndexChanged updates CurrentItem and the buttons.
			int index = this.lstFilters.Items.IndexOf(filtername);
			this.lstFilters.SelectedIndex = (index == -1)? 0 : index;
			

			// When filtername matches neither a list item nor an array entry, found falls back to
			// the filter shown first in the sorted list.
			int found = IndexOf(filtername);
            if( index == -1 && found == -1 )
				found = IndexOf( this.lstFilters.Items[0].ToString() );
			
			// A copy of the filter is sent, so listeners do not hold the array element.
			this.FilterListSelectEvent( this, new FilterListSelectEventArgs( new NamedCustomDBFilter(this.filtersArray[found]), this.IsStandartFilter ) );
		}
		
		/// <summary>
		/// Creates a filter name that is not used yet
		/// </summary>
		internal string CreateUniqueFilterName()
		{
			string	name;
			int		count = 1;

			// Compares against every name currently in filtersArray, client and user filters
			// alike.
			string[] strs = FilterNames;

			name = newFilterTitle + " " + count.ToString();
			if(strs != null)
			{
				bool found;
				do
				{
					found = false;
					// Each clash bumps the number and rescans the whole array from the start.
					// Example: with newFilterTitle plus " 1" and " 2" both taken, the loop tries
					// 1, then 2, then returns the name ending in 3.
					for( int j=0; j<strs.Length; j++ )
					{
						if( name.CompareTo(strs[j]) == 0 )
						{
							count++;
							name = newFilterTitle + " " + count.ToString();
                            found = true;
							break;
						}
					}
				}
				while( found );
			}
			return name;
		}
		#region Event handling methods

		/// <summary>
		/// Handles the btnEdit_Click
		/// </summary>
		private void btnEdit_Click(object sender, EventArgs e)
		{
			NamedCustomDBFilter filter = null;
			// Sends a new NamedCustomDBFilter built from the selected one rather than the array
			// element itself.
			filter = new NamedCustomDBFilter(this.CurrentFilter);

			// The control stays disabled until OnFilterConditionsControlClose runs.
			this.Enabled = false;
			this.FilterListEditEvent( this, new FilterListEditEventArgs(filter, FilterAction.ChangeFilter, userFilterState) );
		}

		private void btnEdit_DoubleClick(object sender, EventArgs e)
		{
            // Standard filters cannot be edited in place, so a double-click on one starts a clone
            // instead.
            if( this.IsStandartFilter )
                btnClone_Click( sender, e );
            else
			    btnEdit_Click( sender, e );
		}
		
		/// <summary>
		/// Handles the btnAdd_Click
		/// </summary>
		private void btnAdd_Click(object sender, EventArgs e)
		{
			NamedCustomDBFilter filter;

			// Example: with MaxUserFilterCount at 20 and 20 filters present, the click shows the
			// warning and rebuilds the list without raising FilterListEditEvent.
			if( UserFilter.FilterCount(this.UserFilterType) == FilterListControl.MaxUserFilterCount )
			{
				Alert.Warning( this, "Пользовательских фильтров может быть не больше " + FilterListControl.MaxUserFilterCount + "." + Environment.NewLine +
					"Удалите несколько из них." );
				this.Reset( String.Empty );
				return;
			}

			// New filters start from the state's FilterSpecifications and a name not yet in the
			// list.
			filter = new NamedCustomDBFilter(FilterSpecifications, CreateUniqueFilterName());
			
			this.Enabled = false;
			this.FilterListEditEvent( this, new FilterListEditEventArgs(filter, FilterAction.NewFilter, userFilterState) );
		}

		/// <summary>
		/// Handles the btnDelete_Click
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
			RemoveFilter();
		}

		/// <summary>
		/// Handles the lstFilters_SelectedIndexChanged
		/// </summary>
		private void lstFilters_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Standard filters can only be cloned, so edit and delete are disabled for them.
			this.CurrentItem = this.lstFilters.SelectedIndex;
			if(this.IsStandartFilter)
			{
				this.btnDelete.Enabled = false;
				this.btnEdit.Enabled = false;
			}
			else
			{
				this.btnDelete.Enabled = true;
				this.btnEdit.Enabled = true;
			}

			// Unlike FillInList, this sends the array element itself, not a copy.
			this.FilterListSelectEvent( this, new FilterListSelectEventArgs(this.CurrentFilter, this.IsStandartFilter) );
		}

		/// <summary>
		/// Linear search of filtersArray by name after removing '*'; returns -1 for an empty name
		/// or no match, and needs filtersArray to be non-null.
		/// </summary>
		private int IndexOf( string name )
		{
			int	id = 0;
			if( name != String.Empty )
			{
				if(name[0] == '*')
					name = name.Replace("*", "");				
				
				foreach( NamedCustomDBFilter filter in this.filtersArray )
				{
					if( filter.Name == name )
						return id;
					id ++;
				}						
			}
			return -1;
		}

		/// <summary>
		/// Whether a built-in or personal filter of that name is in the list.
		/// </summary>
		internal bool ContainsFilter( string name )
		{
			// The null check comes first because IndexOf walks filtersArray.
			return this.filtersArray != null && IndexOf( name ) != -1;
		}

		private void lstFilters_KeyDown(object sender, KeyEventArgs e)
		{
			// The Delete key is ignored for standard filters, in line with the disabled Delete
			// button.
			if((e.KeyCode == Keys.Delete) && this.IsStandartFilter == false)
					RemoveFilter();
		}
		
		private void RemoveFilter()
		{
			bool remove = true;
					
			// Returns unless the user answers yes.
			if( Alert.YesNo(this, "Вы действительно хотите удалить " + this.CurrentFilter.Name) != remove )
				return;
			
			// Removes the filter by name from the user's stored filters, then rebuilds the list
			// with the first entry selected.
			UserFilter.RemoveFilter(UserFilterType, this.CurrentFilter.Name);

			this.CurrentItem = 0;
			this.FillInList(String.Empty);
		}
		
		public void OnFilterConditionsControlClose( object sender, CloseFilterConditionEventArgs ea )
		{
			// Re-enables the control that add, clone or edit disabled, and selects the filter
			// named in the close arguments.
			this.Enabled = true;

			Reset( ea.FilterName );
		}
		
		/// <summary>
		/// Handles the btnClone_Click
		/// </summary>
		private void btnClone_Click(object sender, EventArgs e)
		{
			NamedCustomDBFilter filter = null;
			filter = new NamedCustomDBFilter(this.FilterSpecifications, CreateUniqueFilterName());
			// ArrayList.Clone is shallow: the new list holds the same field filter objects as the
			// source filter.
			filter.FieldFilters = (ArrayList)(this.CurrentFilter.FieldFilters.Clone());

			this.Enabled = false;
			this.FilterListEditEvent( this, new FilterListEditEventArgs(filter, FilterAction.CloneFilter, userFilterState) );
		}
		#endregion

	}
	/// <summary>
	/// SelectEvent arguments
	/// </summary>
	public class FilterListSelectEventArgs : EventArgs
	{
		/// <summary>
		/// The selected filter
		/// </summary>
		public Interface.NamedCustomDBFilter Filter;
		/// <summary>
		/// If the filter is standart
		/// </summary>
		public bool IsStandart;
		/// <summary>
		/// Class constructor
		/// </summary>
		/// <param name="filter"></param>
		/// <param name="isstandart"></param>
		public FilterListSelectEventArgs( Interface.NamedCustomDBFilter filter, bool isstandart )
		{
			this.Filter = filter;
			this.IsStandart = isstandart;
		}
	}

	/// <summary>
    /// EditEvent arguments
	/// </summary>
	public class FilterListEditEventArgs : EventArgs
	{
		/// <summary>
		/// Current filter
		/// </summary>
		public Interface.NamedCustomDBFilter Filter;
		/// <summary>
		/// The action type
		/// </summary>
		public FilterAction Action;

		/// <summary>
		/// Filter state
		/// </summary>
		public UserDefined.IUserFilterState UserFilterState;

		/// <summary>
		/// Class constructor
		/// </summary>
		/// <param name="filter"></param>
		/// <param name="action"></param>
		/// <param name="state"></param>
		public FilterListEditEventArgs( Interface.NamedCustomDBFilter filter, FilterAction action, UserDefined.IUserFilterState state )
		{
			this.Filter = filter;
			this.Action = action;
			// Carries the shared state so the handler works on the same UserFilter as this
			// control.
			this.UserFilterState = state;
		}
	}
}
