/*
 * Shows a single filter condition as a group box titled with the item's title, hosting a value
 * editor that the item's specification creates. The constructor sets up a validation context and
 * loads the item. ResizeControl then builds the editor and sizes the box and the control around
 * it. GetModifiedFilterItem reads the edited item back from the editor, so it needs ResizeControl
 * to have created the editor first. Validation runs through the shared context, both on request
 * (ValidateControl) and whenever the editor raises the handler passed to InitializeValidation.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


using GALRIRIX.Common;
using GALRIRIX.Filters.Interface;


namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for FilterConditionControl.
	/// </summary>
	public class FilterConditionControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Group box whose caption is the filter item's title and whose first child is the value
		/// editor.
		/// </summary>
		private System.Windows.Forms.GroupBox m_Localizer;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Stays null until ReInitFilterEditorControl runs, and stays null when the specification
		/// creates no editor.
		/// </summary>
		private IFieldValueEditor m_ValueControl;
		private NodeTag m_NodeTag;
		/// <summary>
		/// One context is reused for every round, so each round must begin with StartValidation
		/// before editors report into it.
		/// </summary>
		private ValidationContext vc;
		private object m_Home;


		private IFilterItem m_FilterItem;
		public IFilterItem FilterItem
		{
			get
			{
				return m_FilterItem;
			}
			set
			{
				m_FilterItem = value;
			}
		}

		public FilterConditionControl(IFilterItem item, NodeTag nodetag, object home)
		{
			InitializeComponent();

			vc = new ValidationContext();
			// The context is initialized before DataLoad and before any editor exists, so
			// validation callbacks always find it ready.
			vc.Initialize();

			DataLoad(item);
			m_NodeTag = nodetag;
			m_Home = home;
			
		}

		/// <summary>
		/// Lays the editor out 20 pixels narrower than the control and returns the total height.
		/// Example: width 500 and an editor height of 120 give a 480 x 120 box at (10,10) and a 500
		/// x 140 control, and 140 is returned. With no editor the inner height falls back to 10, so
		/// the result is 30.
		/// </summary>
		public int ResizeControl(int width)
		{
			int height = ReInitFilterEditorControl(Point.Empty, width - 20);
			m_Localizer.Location = new Point(10, 10);
			m_Localizer.Size = new Size(width - 20, height);

			this.Size = new Size(width, height + 20);
			return this.Height;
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

	
		public void DataLoad(IFilterItem filteritem)
		{
			FilterItem = filteritem;
			m_Localizer.Text = FilterItem.Title;
		}

		/// <summary>
		/// Depends on m_ValueControl, which ResizeControl creates. The editor's item is cloned, and
		/// when the node tag has a wrapper, the clone is wrapped and the result is cast to
		/// CustomFilterItem.
		/// </summary>
		public IFilterItem GetModifiedFilterItem()
		{
			FilterItem = (IFilterItem) m_ValueControl.FilterItem.Clone();
			if(m_NodeTag.wrapper != null)
			{
				FilterItem = (CustomFilterItem) m_NodeTag.wrapper.Wrap(FilterItem);
			}
			return FilterItem;
		}

		private int ReInitFilterEditorControl(Point location, int width)
		{
			// A new editor is created on every call from the specification, with m_Home as its
			// argument.
			m_ValueControl = FilterItem.Specification.CreateEditor(m_Home);

			int controlHeight = 10;
			if(m_ValueControl != null)
			{
				m_ValueControl.FilterItemSpec = FilterItem.Specification;
				// For a SubFilterItem the editor receives its Original item; any other item is
				// passed as it is.
				m_ValueControl.FilterItem = ((FilterItem as SubFilterItem) == null) ? FilterItem : (FilterItem as SubFilterItem).Original;
				UserControl currentControl = m_ValueControl as UserControl;

				// Dock Fill makes the group box's client area decide the final size, whatever
				// Location and Width are set below.
				currentControl.Dock = DockStyle.Fill;
				currentControl.Location = location;
				currentControl.Width = width;
				currentControl.Height = m_ValueControl.ControlHeight;
				
				m_Localizer.Controls.Add(currentControl);

				// The editor's own ControlHeight becomes the returned height; 10 is kept only when
				// there is no editor.
				controlHeight = m_ValueControl.ControlHeight;
				(m_ValueControl as IValidateable).InitializeValidation(new EventHandler(Control_Validated));

			}
			
			return controlHeight;
		}

	
		/// <summary>
		/// Runs a fresh validation round, then reports the context's result.
		/// </summary>
		public bool ValidateControl() 
		{
			ValidateFilterItem();

			if(!vc.Validated)
				return false;

			return true;
		}
		
		private void ValidateFilterItem() 
		{
			vc.StartValidation();// Prepare ValidationContext for the next round of validation
			// Only the first child of the group box is asked to validate. If it is missing or is
			// not an IFieldValueEditor, the context keeps whatever state StartValidation left.
			if (m_Localizer.Controls.Count > 0) 
			{
				IFieldValueEditor ctrl = m_Localizer.Controls[0] as IFieldValueEditor;
				if(ctrl != null)
				{
					(ctrl as IValidateable).ValidateControls(vc);
				}
			}

		}


		/// <summary>
		/// Passed to the editor in InitializeValidation, so each validation event from the editor
		/// re-runs a full round.
		/// </summary>
		private void Control_Validated(object sender, EventArgs e)
		{
			ValidateFilterItem();
		}

		#region Код, автоматически созданный конструктором форм Windows

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_Localizer = new System.Windows.Forms.GroupBox();
			this.SuspendLayout();
			// 
			// groupBoxFilterCondition
			// 
			this.m_Localizer.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_Localizer.Location = new System.Drawing.Point(1, 1);
			this.m_Localizer.Name = "groupBoxFilterCondition";
			this.m_Localizer.Size = new System.Drawing.Size(488, 228);
			this.m_Localizer.TabIndex = 0;
			this.m_Localizer.TabStop = false;
			this.m_Localizer.Text = "groupBox1";
			// 
			// FilterConditionControl
			// 
			this.Controls.Add(this.m_Localizer);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterConditionControl";
			this.Size = new System.Drawing.Size(490, 230);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
