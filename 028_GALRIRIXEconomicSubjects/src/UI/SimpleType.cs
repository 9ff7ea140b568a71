/*
 * Two radio buttons choose between legal and natural person, and ITypeControl exposes the choice
 * as a Type. A change on either button is forwarded to the single ChangeEvent delegate.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Common;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for SimpleType.
	/// </summary>
	public class SimpleType : System.Windows.Forms.UserControl, ITypeControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		protected System.Windows.Forms.RadioButton rbLegalPerson;
		protected System.Windows.Forms.RadioButton rbNaturalPerson;

		public SimpleType()
		{
			// This call is required by the Windows.Forms Form Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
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

		#region ITypeControl Members

		/// <summary>
		/// Get returns ILegalPerson only while that button is checked, else INaturalPerson. Set
		/// checks the legal button for any type assignable to ILegalPerson and the natural button
		/// for everything else.
		/// </summary>
		public Type CurrentType
		{
			get
			{
				return (this.rbLegalPerson.Checked) ? typeof(ILegalPerson) : typeof(INaturalPerson);
			}
			set
			{
				Type type = value;
				if(typeof(ILegalPerson).IsAssignableFrom(type))
				{
					this.rbLegalPerson.Checked = true;
					this.rbNaturalPerson.Checked = false;
				}
				else
				{
					this.rbLegalPerson.Checked = false;
					this.rbNaturalPerson.Checked = true;
				}
			}
		}

		EventHandler _ChangeEvent;
		/// <summary>
		/// A plain delegate property, so assigning it replaces any earlier handler.
		/// </summary>
		public EventHandler ChangeEvent
		{
			get
			{
				return _ChangeEvent;
			}
			set
			{
				_ChangeEvent = value;
			}
		}

		/// <summary>
		/// Both buttons are wired here, so one switch can call ChangeEvent twice: once for the
		/// button turning off and once for the one turning on.
		/// </summary>
		private void rb_CheckedChanged(object sender, System.EventArgs e)
		{
			if (ChangeEvent != null)
				ChangeEvent(sender, e);
		}
		
		public void DataLoad(ISubject em)
		{
			this.CurrentType = em.Type;
			this.ReadOnly = true;		
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.rbLegalPerson = new System.Windows.Forms.RadioButton();
			this.rbNaturalPerson = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// rbLegalPerson
			// 
			this.rbLegalPerson.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.rbLegalPerson.AutoSize = true;
			this.rbLegalPerson.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbLegalPerson.Location = new System.Drawing.Point(148, 4);
			this.rbLegalPerson.Name = "rbLegalPerson";
			this.rbLegalPerson.Size = new System.Drawing.Size(160, 22);
			this.rbLegalPerson.TabIndex = 3;
			this.rbLegalPerson.TabStop = true;
			this.rbLegalPerson.Text = "Юридическое лицо";
			this.rbLegalPerson.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.rbLegalPerson.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
			// 
			// rbNaturalPerson
			// 
			this.rbNaturalPerson.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left);
			this.rbNaturalPerson.AutoSize = true;
			this.rbNaturalPerson.Checked = true;
			this.rbNaturalPerson.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rbNaturalPerson.Location = new System.Drawing.Point(4, 4);
			this.rbNaturalPerson.Name = "rbNaturalPerson";
			this.rbNaturalPerson.Size = new System.Drawing.Size(150, 22);
			this.rbNaturalPerson.TabIndex = 2;
			this.rbNaturalPerson.TabStop = true;
			this.rbNaturalPerson.Text = "Физическое лицо";
			this.rbNaturalPerson.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.rbNaturalPerson.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
			// 
			// SimpleType
			// 
			this.Controls.Add(this.rbLegalPerson);
			this.Controls.Add(this.rbNaturalPerson);
			this.Name = "SimpleType";
			this.Size = new System.Drawing.Size(308, 24);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Write-only; true disables just the unchecked button, so the current choice stays visible
		/// but can't be changed.
		/// </summary>
		public bool ReadOnly
		{
			set
			{		
				if(!value)
				{
					rbLegalPerson.Enabled = true;
					rbNaturalPerson.Enabled = true;
				}
				else
				{
					rbLegalPerson.Enabled = rbLegalPerson.Checked;
					rbNaturalPerson.Enabled = rbNaturalPerson.Checked;
				}
			}
		}
	}
}
