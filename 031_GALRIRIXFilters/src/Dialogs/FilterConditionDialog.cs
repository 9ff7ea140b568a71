/*
 * Lets the user choose a field specificator for one filter condition and edit its value, either
 * adding a condition or changing an existing one. The filter's specificators fill a combo box
 * through AddSpecNode, which skips fields that already have a condition. A parallel list keeps the
 * node tag behind each combo entry. Picking an entry puts that tag's value editor in the panel and
 * wires its change and validation events. OK clones the edited item, wraps it if the tag has a
 * wrapper, and exposes it as CurrentFilterItem.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Security.Permissions;
using System.Windows.Forms;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Dialogs
{
	/// <summary>
	/// Summary description for FilterConditionDialog.
	/// </summary>
	public class FilterConditionDialog : Form, IFilterSpecificatorList
	{
		private Label labelConditionSpecificator;
		private ComboBox cmbConditionSpecificator;
		internal Button buttonAddCondition;
		internal Panel pnlFilterValueEditor;
		private Label labelConditionEditor;
		internal Button buttonCancelModify;
		private RadioButton radioButtonFill;
		private RadioButton radioButtonNotFill;
		private System.ComponentModel.Container components = null;

		private System.Collections.ArrayList m_FilterValues
		{
			get
			{
				return ( m_Filter == null) ? null : m_Filter.FieldFilters;
			}
			set
			{
				if ( m_Filter != null)
					m_Filter.FieldFilters = value;
			}
		}

		private System.Collections.ArrayList m_IncludedIDList = new ArrayList();
		/// <summary>
		/// Holds the node tags in combo order, null entries included, so a combo index is also an
		/// index into this list.
		/// </summary>
		private System.Collections.ArrayList m_NoneSpecificatorsNodeList;

		private IWrapper CurrentWrapper;

		#region Properties
		/// <summary>
		/// This setter is the only place the tag list is recreated, while _InitSpecificators clears
		/// just the combo, so the filter must be set before specificators are filled to keep the
		/// two aligned.
		/// </summary>
		internal NamedCustomDBFilter Filter
		{
			set
			{ 
				this.m_Filter = value;
				m_NoneSpecificatorsNodeList = new System.Collections.ArrayList();
			}
		}
		#endregion

		#region Placed and PropertyList

		private CustomFilterItem m_ModifiedFilterItem;
		private GALRIRIX.Common.ValidationContext m_ValidationContext;
		private NamedCustomDBFilter m_Filter;
		private bool MODIFY;
		private object _home;
		private CustomFilterItem m_CurrentFilterItem;

		#region Properties
		internal CustomFilterItem CurrentFilterItem
		{
			get
			{
				return this.m_CurrentFilterItem;
			}
		}
		#endregion
		#endregion

		/// <summary>
		/// A modifiedindex of -1 opens the dialog for a new condition; any other value must index
		/// FieldFilters. The modified item is read before DialogLoad so GetIncludedIDList leaves
		/// its id out and its field stays selectable.
		/// </summary>
		public FilterConditionDialog( NamedCustomDBFilter filter, int modifiedindex, object home, bool iscustomsettable)
		{
			InitializeComponent();
			_home = home;
			Filter = filter;

			m_ValidationContext = new GALRIRIX.Common.ValidationContext();

			if ( modifiedindex > -1)
				m_ModifiedFilterItem = (GALRIRIX.Filters.Interface.CustomFilterItem)m_FilterValues[modifiedindex];

			DialogLoad( filter);

			if ( modifiedindex > -1)
				MODIFY_FilterCondition( modifiedindex);
			else
				OnAddCondition();

			if ( !iscustomsettable)
				radioButtonNotFill.Enabled = false;
		}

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
		/// The specificators call back AddSpecNode for each entry; a filter without specificators
		/// raises an exception naming the filter.
		/// </summary>
		private void _InitSpecificators()
		{
			GetIncludedIDList();
			cmbConditionSpecificator.Items.Clear();
			if ( m_Filter != null)
			{
				FilterItemsSpecs specificators = m_Filter.FieldSpecificators;
				if ( specificators != null)
				{
					specificators.Fill( this);
				}
				else
				{
					string filtername = m_Filter.Name;
					string errormsg = $@"Пустой спецификатор фильтра ""{ filtername}""";
					throw new Exception( errormsg);
				}
			}
		}

		/// <summary>
		/// Editing condition b of conditions a and b gives the list [a], so b's field is offered
		/// again; with no item being modified, every id is listed.
		/// </summary>
		private void GetIncludedIDList()
		{
			m_IncludedIDList.Clear();
			string originalID = ( m_ModifiedFilterItem == null) ? String.Empty : m_ModifiedFilterItem.id;
			foreach ( CustomFilterItem customItem in m_Filter.FieldFilters)
			{
				if ( ( originalID != String.Empty) && ( customItem.id == originalID))
					continue;
				else
					m_IncludedIDList.Add( customItem.id);
			}
		}

		/// <summary>
		/// A null tag is shown in brackets and still takes a slot in the tag list to keep indexes
		/// aligned.
		/// </summary>
		public void AddSpecNode( string text, GALRIRIX.Filters.Interface.NodeTag node_tag)
		{
			if ( m_IncludedIDList.IndexOf( node_tag == null ? String.Empty : node_tag.id) != -1)
				return;
			if ( node_tag == null)
				cmbConditionSpecificator.Items.Add( "[" + text + "]");
			else
				cmbConditionSpecificator.Items.Add( text);
			
			m_NoneSpecificatorsNodeList.Add( node_tag);
		}
		private NodeTag GetNodeTag( string id)
		{
			GALRIRIX.Filters.Interface.NodeTag node_tag = null;
			foreach ( NodeTag nt in m_NoneSpecificatorsNodeList)
			{
				if ( nt != null && nt.id == id)
				{
					node_tag = nt;
					break;
				}
			}
			return node_tag;
		}
	
		private void ClearControlsFilterModifiying()
		{
			pnlFilterValueEditor.Controls.Clear();
		}
		private void ShowModifiedFilterCondition( int modifyindex)
		{
			if ( m_ModifiedFilterItem.IsFilled)
			{
				radioButtonFill.Checked = true;
				radioButtonNotFill.Checked = false;
			}
			else
			{
				radioButtonFill.Checked = false;
				radioButtonNotFill.Checked = true;
			}

			// Setting SelectedIndex raises the selection handler, which puts a fresh empty editor
			// in the panel; the editor built below then replaces it, so this order keeps the
			// existing item's values on screen. The item's id is assumed to be among the listed
			// tags.
			NodeTag itemNT;
			itemNT = GetNodeTag( m_ModifiedFilterItem.id);
			cmbConditionSpecificator.SelectedIndex = m_NoneSpecificatorsNodeList.IndexOf( itemNT);

			CurrentWrapper = itemNT.wrapper;

			IFieldValueEditor vEditor = m_ModifiedFilterItem.Specification.CreateEditor( _home);
			vEditor.FilterItemSpec = m_ModifiedFilterItem.Specification;
			// A SubFilterItem is edited through its Original item.
			vEditor.FilterItem = (m_ModifiedFilterItem is SubFilterItem) 
				? (m_ModifiedFilterItem as SubFilterItem).Original 
				: m_ModifiedFilterItem;

			if ( vEditor != null)
			{
				UserControl c = ( UserControl) vEditor;
				c.Dock = DockStyle.Fill;
				vEditor.FilterChanged += new OnModify( PopulateModified);
				ClearControlsFilterModifiying();
				pnlFilterValueEditor.Controls.Add( c);
				buttonCancelModify.Text = "Отменить изменение";
				
				buttonCancelModify.Enabled =
				labelConditionEditor.Enabled = labelConditionSpecificator .Enabled = cmbConditionSpecificator.Enabled = true;
				((IValidateable)vEditor).InitializeValidation( new System.EventHandler( ValidateHandler));
				_Validate();
			}
		}

		/// <summary>
		/// Enter and Esc reach the add and cancel buttons as the form's accept and cancel buttons;
		/// their OK and Cancel results close the form unless a handler resets DialogResult to None.
		/// </summary>
		private void InitializeComponent()
		{
			this.labelConditionSpecificator = new System.Windows.Forms.Label();
			this.cmbConditionSpecificator = new System.Windows.Forms.ComboBox();
			this.buttonAddCondition = new System.Windows.Forms.Button();
			this.pnlFilterValueEditor = new System.Windows.Forms.Panel();
			this.labelConditionEditor = new System.Windows.Forms.Label();
			this.buttonCancelModify = new System.Windows.Forms.Button();
			this.radioButtonFill = new System.Windows.Forms.RadioButton();
			this.radioButtonNotFill = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// labelConditionSpecificator
			// 
			this.labelConditionSpecificator.AutoSize = true;
			this.labelConditionSpecificator.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelConditionSpecificator.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelConditionSpecificator.Location = new System.Drawing.Point(10, 10);
			this.labelConditionSpecificator.Name = "labelConditionSpecificator";
			this.labelConditionSpecificator.Size = new System.Drawing.Size(66, 17);
			this.labelConditionSpecificator.TabIndex = 8;
			this.labelConditionSpecificator.Text = "Параметр:";
			// 
			// cmbConditionSpecificator
			// 
			this.cmbConditionSpecificator.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbConditionSpecificator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbConditionSpecificator.Location = new System.Drawing.Point(90, 10);
			this.cmbConditionSpecificator.MaxDropDownItems = 16;
			this.cmbConditionSpecificator.Name = "cmbConditionSpecificator";
			this.cmbConditionSpecificator.Size = new System.Drawing.Size(390, 21);
			this.cmbConditionSpecificator.TabIndex = 0;
			this.cmbConditionSpecificator.SelectedIndexChanged += new System.EventHandler(this.cmbConditionSpecificator_SelectedIndexChanged);
			// 
			// buttonAddCondition
			// 
			this.buttonAddCondition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonAddCondition.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonAddCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonAddCondition.Location = new System.Drawing.Point(126, 209);
			this.buttonAddCondition.Name = "buttonAddCondition";
			this.buttonAddCondition.Size = new System.Drawing.Size(170, 24);
			this.buttonAddCondition.TabIndex = 4;
			this.buttonAddCondition.Text = "Добавить условие";
			this.buttonAddCondition.Click += new System.EventHandler(this.buttonAddCondition_Click);
			// 
			// pnlFilterValueEditor
			// 
			this.pnlFilterValueEditor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlFilterValueEditor.Location = new System.Drawing.Point(40, 120);
			this.pnlFilterValueEditor.Name = "pnlFilterValueEditor";
			this.pnlFilterValueEditor.Size = new System.Drawing.Size(440, 80);
			this.pnlFilterValueEditor.TabIndex = 3;
			// 
			// labelConditionEditor
			// 
			this.labelConditionEditor.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelConditionEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelConditionEditor.Location = new System.Drawing.Point(10, 50);
			this.labelConditionEditor.Name = "labelConditionEditor";
			this.labelConditionEditor.Size = new System.Drawing.Size(150, 20);
			this.labelConditionEditor.TabIndex = 10;
			this.labelConditionEditor.Text = "Условие и значение:";
			// 
			// buttonCancelModify
			// 
			this.buttonCancelModify.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancelModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancelModify.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancelModify.Location = new System.Drawing.Point(310, 209);
			this.buttonCancelModify.Name = "buttonCancelModify";
			this.buttonCancelModify.Size = new System.Drawing.Size(170, 24);
			this.buttonCancelModify.TabIndex = 5;
			this.buttonCancelModify.Text = "Отменить изменения";
			this.buttonCancelModify.Click += new System.EventHandler(this.buttonCancelModify_Click);
			// 
			// radioButtonFill
			// 
			this.radioButtonFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioButtonFill.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.radioButtonFill.Location = new System.Drawing.Point(20, 96);
			this.radioButtonFill.Name = "radioButtonFill";
			this.radioButtonFill.Size = new System.Drawing.Size(186, 24);
			this.radioButtonFill.TabIndex = 2;
			this.radioButtonFill.TabStop = true;
			this.radioButtonFill.Text = "Указать точное значение";
			this.radioButtonFill.CheckedChanged += new System.EventHandler(this.RadioCheckChange);
			// 
			// radioButtonNotFill
			// 
			this.radioButtonNotFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioButtonNotFill.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.radioButtonNotFill.Location = new System.Drawing.Point(20, 72);
			this.radioButtonNotFill.Name = "radioButtonNotFill";
			this.radioButtonNotFill.Size = new System.Drawing.Size(210, 24);
			this.radioButtonNotFill.TabIndex = 1;
			this.radioButtonNotFill.TabStop = true;
			this.radioButtonNotFill.Text = "Указать при вызове фильтра";
			this.radioButtonNotFill.CheckedChanged += new System.EventHandler(this.RadioNotFillCheckChange);
			// 
			// FilterConditionDialog
			// 
			this.AcceptButton = this.buttonAddCondition;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.buttonCancelModify;
			this.ClientSize = new System.Drawing.Size(492, 243);
			this.Controls.Add(this.labelConditionSpecificator);
			this.Controls.Add(this.cmbConditionSpecificator);
			this.Controls.Add(this.buttonAddCondition);
			this.Controls.Add(this.pnlFilterValueEditor);
			this.Controls.Add(this.labelConditionEditor);
			this.Controls.Add(this.buttonCancelModify);
			this.Controls.Add(this.radioButtonFill);
			this.Controls.Add(this.radioButtonNotFill);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FilterConditionDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "FilterConditionDialog";
			this.ResumeLayout(false);

		}

		/// <summary>
		/// With no editor in the panel, m_CurrentFilterItem is left unchanged. A failed validation
		/// shows a warning and resets DialogResult to None so the OK button does not close the
		/// form. IsFilled records whether the fill radio was checked, meaning a value given now
		/// rather than at the filter's call.
		/// </summary>
		private void OnAddCondition()
		{
			IFieldValueEditor vEditor = null;
			if ( this.pnlFilterValueEditor.Controls.Count > 0)
			{
				vEditor = ( pnlFilterValueEditor.Controls[0])as IFieldValueEditor;
				if ( vEditor != null)
				{
                    if(!m_ValidationContext.Validated)
                    {
                        Alert.Warning(this, "Некоторые поля содержат некорректные значения.");
                        DialogResult = DialogResult.None;
                        return;
                    }

					CustomFilterItem itemToReturn = ( CustomFilterItem)vEditor.FilterItem.Clone();
					
					if ( this.CurrentWrapper != null)
						itemToReturn = ( GALRIRIX.Filters.Interface.CustomFilterItem) this.CurrentWrapper.Wrap(itemToReturn);
					
					itemToReturn.IsFilled = this.radioButtonFill.Checked;
					this.m_CurrentFilterItem = itemToReturn;
				}
			}
			this.MODIFY = false;
		}

		private void MODIFY_FilterCondition( int modifiedindex)
		{
			MODIFY = true;
			ShowModifiedFilterCondition( modifiedindex);
		}
		
		/// <summary>
		/// Puts the form back to no selection, disabled buttons, the fill radio checked, a refilled
		/// combo, no wrapper and a reset validation context.
		/// </summary>
		public void DialogLoad( NamedCustomDBFilter filter)
		{
			cmbConditionSpecificator.SelectedIndex = -1;
			cmbConditionSpecificator.Enabled = true;
			buttonCancelModify.Enabled = false;
			buttonAddCondition.Enabled = false;
			this.Text = "Редактируемое условие";

			RadioCheckChange( true);
			_InitSpecificators();

			CurrentWrapper = null;

			m_ValidationContext.Initialize();
		}

		private void PopulateModified( bool arg)
		{
			buttonAddCondition.Enabled = true;
			buttonCancelModify.Enabled = true;
		}
		#region FilterValueEditor
		/// <summary>
		/// Each pass restarts the shared context, then the current editor reports into it;
		/// OnAddCondition reads its Validated flag.
		/// </summary>
		private void _Validate()
		{
			m_ValidationContext.StartValidation();
			if ( this.pnlFilterValueEditor.Controls.Count > 0)
			{
				IFieldValueEditor VEditor = ( pnlFilterValueEditor.Controls[0])as IFieldValueEditor;
				if ( VEditor != null)
					( VEditor as IValidateable).ValidateControls( m_ValidationContext);
			}
		}
		
		private void ValidateHandler(object sender, System.EventArgs e)
		{
			_Validate();
		}
		#endregion FilterValueEditor
		
		#region Properties
		private void RadioCheckChange( object sender, System.EventArgs e)
		{
			pnlFilterValueEditor.Enabled = true;
		}
		private void RadioNotFillCheckChange( object sender, System.EventArgs e)
		{
			pnlFilterValueEditor.Enabled = false;
		}
		private void RadioCheckChange(bool check)
		{
			radioButtonFill.Checked = check;
			pnlFilterValueEditor.Enabled = check;
			radioButtonNotFill.Checked = !check;
		}
		#endregion Properties
		
		private void cmbConditionSpecificator_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The caption is chosen before MODIFY is set below, so the first pick in add mode
			// reads as adding and any later pick reads as saving.
			buttonAddCondition.Text = MODIFY ? "Сохранить изменения" : "Добавить условие";
			if ( cmbConditionSpecificator.SelectedItem == null)
            {
                return;
            }

			buttonAddCondition.Enabled = true;
			buttonCancelModify.Enabled = true;

			ClearControlsFilterModifiying();
			// A null tag leaves the panel empty, so OK then yields no item and the click handler
			// turns the result into No.
			NodeTag itemNT =  ( NodeTag)( (IList)( m_NoneSpecificatorsNodeList))[cmbConditionSpecificator.SelectedIndex];
            if (itemNT == null)
			{
				CurrentWrapper = null;
			}
			else
			{
				CurrentWrapper = itemNT.wrapper;
			}

			IFieldValueEditor VE = null;
			if ( itemNT != null)
			{
				VE = itemNT.ItemSpec.CreateEditor( _home);
				VE.FilterItemSpec = itemNT.ItemSpec;
				VE.FilterItem = itemNT.ItemSpec.CreateField();

				if ( VE != null)
				{
					UserControl c = ( UserControl) VE;
					c.Dock = System.Windows.Forms.DockStyle.Fill;
					pnlFilterValueEditor.Controls.Add( c);
					VE.FilterChanged += new OnModify( PopulateModified);
					((IValidateable)VE).InitializeValidation( new System.EventHandler( ValidateHandler));
					_Validate();
				}
			}
			
			MODIFY = true;
		}

		/// <summary>
		/// When no item was produced, the dialog result becomes No instead of the button's OK,
		/// unless validation failed, in which case the dialog stays open.
		/// </summary>
		private void buttonAddCondition_Click( object sender, System.EventArgs e)
		{
			OnAddCondition();
			if( m_CurrentFilterItem == null && DialogResult != DialogResult.None)
				DialogResult = DialogResult.No;
		}

		/// <summary>
		/// The button's Cancel dialog result closes the form; this handler adds nothing.
		/// </summary>
		private void buttonCancelModify_Click( object sender, System.EventArgs e)
		{
		}
	}
}
