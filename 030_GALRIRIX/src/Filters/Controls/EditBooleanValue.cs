/*
 * Filter value editor for a boolean field with Yes and No radio buttons. Toggling either raises
 * FilterChanged(true). FilterItem converts between the checked state and a BooleanFieldFilter
 * built by the FilterItemSpec, so FilterItemSpec must be set before FilterItem is read or set to
 * null.
 */
namespace GALRIRIX.Filters.Controls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Xml.Serialization;

	using GALRIRIX.Filters.Common;
	using GALRIRIX.Filters.Interface;
	using GALRIRIX.Common;

	public class EditBooleanValue: System.Windows.Forms.UserControl, IFieldValueEditor, IValidateable
	{
		public event OnModify FilterChanged;

		public EditBooleanValue()
		{
			this.InitializeComponent();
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

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.rbtYes = new System.Windows.Forms.RadioButton();
			this.rbtNo = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// rbtYes
			// 
			this.rbtYes.Checked = true;
			this.rbtYes.Dock = System.Windows.Forms.DockStyle.Top;
			this.rbtYes.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbtYes.Location = new System.Drawing.Point(0, 0);
			this.rbtYes.Name = "rbtYes";
			this.rbtYes.Size = new System.Drawing.Size(376, 24);
			this.rbtYes.TabIndex = 0;
			this.rbtYes.TabStop = true;
			this.rbtYes.Text = "Да";
			this.rbtYes.CheckedChanged += new System.EventHandler(this.rbtYes_CheckedChanged);
			// 
			// rbtNo
			// 
			this.rbtNo.Dock = System.Windows.Forms.DockStyle.Top;
			this.rbtNo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbtNo.Location = new System.Drawing.Point(0, 24);
			this.rbtNo.Name = "rbtNo";
			this.rbtNo.Size = new System.Drawing.Size(376, 24);
			this.rbtNo.TabIndex = 1;
			this.rbtNo.Text = "Нет";
			this.rbtNo.CheckedChanged += new System.EventHandler(this.rbtNo_CheckedChanged);
			// 
			// EditBooleanValue
			// 
			this.Controls.Add(this.rbtNo);
			this.Controls.Add(this.rbtYes);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditBooleanValue";
			this.Size = new System.Drawing.Size(376, 88);
			this.ResumeLayout(false);

		}

		#region variables

		internal System.Windows.Forms.RadioButton rbtYes;
		internal System.Windows.Forms.RadioButton rbtNo;

		private System.ComponentModel.IContainer components = null;

		private FilterItemSpec _spec;

		#endregion

		#region Methods

		#region Event handlers

		/// <summary>
		/// One switch changes Checked on both buttons, so this handler and the one below each fire,
		/// raising FilterChanged twice.
		/// </summary>
		private void rbtYes_CheckedChanged(object sender, System.EventArgs e)
		{
			if(FilterChanged!=null)
			{
				FilterChanged(true);
			}
		}
		
		private void rbtNo_CheckedChanged(object sender, System.EventArgs e)
		{
			if(FilterChanged!=null)
			{
				FilterChanged(true);
			}
		}

		#endregion

		#endregion

		#region

		public GALRIRIX.Filters.Interface.IFilterItem FilterItem
		{
			get
			{
				// Each read builds a new filter from the spec; Yes checked means true.
				BooleanFieldFilter r=(BooleanFieldFilter)(_spec.CreateField());
				r.ValueToCompareWith=this.rbtYes.Checked;

				return r;
			}
			set
			{
				// Null falls back to a fresh filter from the spec, so the buttons show its default
				// value.
				BooleanFieldFilter b=value!=null?(BooleanFieldFilter)value:(BooleanFieldFilter)(_spec.CreateField());
				this.rbtYes.Checked=b.ValueToCompareWith;
				// No is set explicitly as well, so the pair stays consistent whichever button was
				// checked before.
				this.rbtNo.Checked=!this.rbtYes.Checked;

				value=b;
			}
		}

		public GALRIRIX.Filters.Interface.FilterItemSpec FilterItemSpec
		{
			get
			{
				return _spec;
			}
			set
			{
				_spec=value;
			}
		}

		/// <summary>
		/// Fixed height reported to the host.
		/// </summary>
		public int ControlHeight
		{
			get
			{
				return 75;
			}
		}

		/// <summary>
		/// Nothing to validate, since one of the two buttons is always checked.
		/// </summary>
		public void InitializeValidation(EventHandler handler)
		{
		}

		public void ValidateControls(GALRIRIX.Common.ValidationContext context)
		{
		}

		#endregion
	}
}
