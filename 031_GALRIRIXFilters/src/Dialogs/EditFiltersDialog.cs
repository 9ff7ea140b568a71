/*
 * Hosts the filter list, description and conditions controls in one dialog and wires them together
 * before the list is filled. The constructor builds the controls, keeps the
 * EditFiltersDialogArguments and calls DataLoad. DataLoad links the controls, then raises
 * LoadDialogEvent so the list control receives the filters and the shared IUserFilterState. While
 * a filter is being added, cloned or edited, Apply and Cancel are hidden; Apply stores the list's
 * selected filter for CurrentFilter and closes with OK. Closing the form raises FinalizeViewEvent
 * and then saves the user filters through Serialize.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using GALRIRIX.Filters.Interface;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Filters.UserDefined;

namespace GALRIRIX.Filters.Dialogs
{
	/// <summary>
	/// LoadDialogEvent arguments
	/// </summary>
	public class EditFiltersDialogLoadEventArgs : EventArgs
	{
		/// <summary>
		/// Filter state
		/// </summary>
		public IUserFilterState UserFilterState;
		/// <summary>
		///  A new list of created filters, in case of new filters adding
		/// </summary>
		public ICollection Filters;
		
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="filters"></param>
		/// <param name="state"></param>
		public EditFiltersDialogLoadEventArgs( ICollection filters, IUserFilterState state )
		{
			this.Filters = filters;
			this.UserFilterState = state;
		}
	}

	/// <summary>
	/// Aggregated constructor arguments
	/// </summary>
	public class EditFiltersDialogArguments
	{
		/// <summary>
		/// List of created filters
		/// </summary>
		public ICollection			Filters;
		/// <summary>
		/// Standart filter count
		/// </summary>
		public int					StandartFilterCount;
		/// <summary>
		/// Filter state
		/// </summary>
		public IUserFilterState UserFilterState;
		/// <summary>
		/// Home object passed to the conditions control
		/// </summary>
		public Object Home;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="filters"></param>
		/// <param name="count"></param>
		/// <param name="state"></param>
		/// <param name="home"></param>
		public EditFiltersDialogArguments( ICollection filters, int count,
            IUserFilterState state, 
			Object home )
		{
			this.Filters = filters;
			this.StandartFilterCount = count;
			this.UserFilterState = state;
			this.Home = home;
		}

	}

	/// <summary>
	/// Summary description for EditFiltersDialog.
	/// </summary>
	public class EditFiltersDialog : System.Windows.Forms.Form
	{
		private GALRIRIX.Filters.Controls.FilterListControl	filterListControl;
		private GALRIRIX.Filters.Controls.FilterDescriptionControl	filterDescriptionControl;
		private System.ComponentModel.Container components;
		private GALRIRIX.Filters.Controls.FilterConditionsControl	filterConditionsControl;
		private System.Windows.Forms.Button				buttonApply;
		private System.Windows.Forms.Button				buttonCancel;

		#region Events
		
		/// <summary>
		/// Handler of a LoadDialogEvent 
		/// </summary>
		public delegate void EditFiltersDialogLoadEventHandler( object sender, EditFiltersDialogLoadEventArgs ea );
		public event EditFiltersDialogLoadEventHandler LoadDialogEvent;

		#endregion 

		/// <summary>
		/// Set in the constructor before DataLoad runs; Filters, UserFilterState and Home are read
		/// from it.
		/// </summary>
		private EditFiltersDialogArguments theArgs;

		/// <summary>
		/// Selection filter
		/// </summary>
		private NamedCustomDBFilter _filter;

		/// <summary>
		/// Gets the selection filter
		/// </summary>
		public NamedCustomDBFilter CurrentFilter
		{
			get
			{
				// Builds a new filter from _filter on each read; _filter is set only by
				// buttonApply_Click.
				return new NamedCustomDBFilter(this._filter);
			}
		}

		/// <summary>
		/// Initializes the dialog control
		/// </summary>
		public void DataLoad()
		{
			this.Text="Редактор пользовательских фильтров";
			
			this.filterDescriptionControl.theFilterListControl = this.filterListControl;
			this.filterDescriptionControl.Enabled = true;			

			// These subscriptions must come before LoadDialogEvent is raised at the end of this
			// method, or the list control would never receive its data.
			this.filterListControl.theFilterConditionsControl = this.filterConditionsControl;
			this.filterListControl.theEditFilterDialog = this;
			this.filterListControl.FilterListEditEvent += new GALRIRIX.Filters.Controls.FilterListControl.FilterListEditEventHandler(filterListControl_FilterListEditEvent);
						
			// The conditions control sits at the same position as the description control and
			// starts hidden.
			this.filterConditionsControl.Visible = false;
			this.filterConditionsControl.theFilterListControl = this.filterListControl;
			this.filterConditionsControl.Home = this.theArgs.Home;

			this.filterConditionsControl.CloseEvent += new GALRIRIX.Filters.Controls.FilterConditionsControl.CloseEventHandler( filterConditonsControl_CloseEvent );
			
			// Example: 190 + 500 gives a client area of 690 by 400, replacing the designer's 687
			// by 399.
			ClientSize = new Size( (this.filterListControl.Size.Width + this.filterConditionsControl.Size.Width),
				this.filterListControl.Size.Height );
			
			MaximizeBox = false;
			MinimizeBox = false;

			// Raised from inside the constructor, so only handlers attached above, such as the
			// list control's DataLoad, receive it.
			this.LoadDialogEvent( this, new EditFiltersDialogLoadEventArgs(this.Filters, this.UserFilterState) );
		}

		#region Class constructor, body

		/// <summary>
		/// Class constructor
		/// </summary>
		/// <param name="args"></param>
		public EditFiltersDialog(EditFiltersDialogArguments args)
		{
			// The controls must exist before DataLoad wires them.
			InitializeComponent();

			this.theArgs = args;

			DataLoad();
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
		#endregion

		#region Params

		/// <summary>
		/// Gets the list of created filters
		/// </summary>
		private ICollection Filters
		{
			get
			{
				return this.theArgs.Filters;
			}
		}

		/// <summary>
		/// Gets standart filter count
		/// </summary>
		private int StandartFilterCount
		{
			get
			{
				return this.theArgs.StandartFilterCount;
			}
		}

		/// <summary>
		/// Gets current UserFilterState
		/// </summary>
		private IUserFilterState UserFilterState
		{
			get
			{
				return this.theArgs.UserFilterState;
			}
		}

        /// <summary>
        /// Gets UserFilter
        /// </summary>
        private GALRIRIX.Filters.UserDefined.UserFilter UserFilter
        {
            get
            {
                return UserFilterState.UserFilterInstance;
            }
        }
        #endregion


		private void InitializeComponent()
		{
			this.filterListControl = new GALRIRIX.Filters.Controls.FilterListControl();
			this.filterDescriptionControl = new GALRIRIX.Filters.Controls.FilterDescriptionControl();
			this.filterConditionsControl = new GALRIRIX.Filters.Controls.FilterConditionsControl();
			this.buttonApply = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// filterListControl
			// 
			this.filterListControl.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left);
			this.filterListControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.filterListControl.Location = new System.Drawing.Point(0, 0);
			this.filterListControl.Name = "m_FilterListControl";
			this.filterListControl.Size = new System.Drawing.Size(190, 400);
			this.filterListControl.TabIndex = 0;
			// 
			// filterDescriptionControl
			// 
			this.filterDescriptionControl.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.filterDescriptionControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.filterDescriptionControl.Location = new System.Drawing.Point(190, 0);
			this.filterDescriptionControl.Name = "m_FilterDescriptionControl";
			this.filterDescriptionControl.Size = new System.Drawing.Size(298, 400);
			this.filterDescriptionControl.TabIndex = 3;
			// 
			// filterConditionsControl
			// 
			this.filterConditionsControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.filterConditionsControl.Location = new System.Drawing.Point(190, 0);
			this.filterConditionsControl.Name = "m_FilterConditionsControl";
			this.filterConditionsControl.Size = new System.Drawing.Size(500, 400);
			this.filterConditionsControl.TabIndex = 6;
			// 
			// buttonApply
			// 
			this.buttonApply.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonApply.Location = new System.Drawing.Point(495, 330);
			this.buttonApply.Name = "buttonApply";
			this.buttonApply.Size = new System.Drawing.Size(184, 24);
			this.buttonApply.TabIndex = 7;
			this.buttonApply.Text = "Применить";
			this.buttonApply.Click += new System.EventHandler(this.buttonApply_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Location = new System.Drawing.Point(495, 362);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(184, 24);
			this.buttonCancel.TabIndex = 8;
			this.buttonCancel.Text = "Отменить";
			// 
			// EditFiltersDialog
			// 
            this.AcceptButton = this.buttonApply;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(687, 399);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonApply);
			this.Controls.Add(this.filterListControl);
			this.Controls.Add(this.filterDescriptionControl);
			this.Controls.Add(this.filterConditionsControl);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditFiltersDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Closed += new System.EventHandler(this.EditFilterDialog_Closed);
			this.ResumeLayout(false);

		}		

		public event EventHandler FinalizeViewEvent;		

		private void EditFilterDialog_Closed(object sender, EventArgs e)
		{	
			// The list control forwards this as its own FinalizeViewEvent; the user filters are
			// serialized afterwards, whatever the DialogResult.
			this.FinalizeViewEvent( this, new EventArgs() );
			this.UserFilter.Serialize();
		}

		#region event handling methods
		/// <summary>
		/// Event handling methods
		/// </summary>		
		private void filterListControl_FilterListEditEvent(object sender, FilterListEditEventArgs e)
		{
			// Hidden while a filter is being added, cloned or edited;
			// filterConditonsControl_CloseEvent shows them again.
			this.buttonApply.Visible = false;
			this.buttonCancel.Visible = false;
		}
		private void filterConditonsControl_CloseEvent( object sender, GALRIRIX.Filters.Controls.CloseFilterConditionEventArgs e )
		{
			this.buttonApply.Visible = true;
			this.buttonCancel.Visible = true;
		}		

		private void buttonApply_Click(object sender, EventArgs e)
		{
			// Stores a new filter built from the selection, and CurrentFilter builds another one
			// from it on each read.
			this._filter = new NamedCustomDBFilter(this.filterListControl.CurrentFilter);

			// Setting DialogResult on a modal form closes it, which leads to
			// EditFilterDialog_Closed.
			this.DialogResult = DialogResult.OK;			
		}
		#endregion				
	}
}
