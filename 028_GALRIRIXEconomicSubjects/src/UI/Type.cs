/*
 * Wraps SimpleType in a captioned group box and forwards every ITypeControl member and DataLoad to
 * it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for Type.
	/// </summary>
	public class Type : System.Windows.Forms.UserControl, ITypeControl
	{
		private System.Windows.Forms.GroupBox groupCntrType;
		private GALRIRIX.Economic.Subjects.UI.SimpleType simpleType;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Type()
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
				if(components != null)
					components.Dispose();

			base.Dispose( disposing );
		}

		#region ITypeControl Members

		/// <summary>
		/// Written as System.Type because inside this class the bare name Type means the class
		/// itself.
		/// </summary>
		public System.Type CurrentType
		{
			get
			{
				return this.simpleType.CurrentType;
			}
			set
			{
				this.simpleType.CurrentType = value;
			}
		}

		/// <summary>
		/// Reads and writes the inner control's delegate, so handlers set here are the ones its
		/// radio buttons call.
		/// </summary>
		public EventHandler ChangeEvent
		{
			get
			{
				return this.simpleType.ChangeEvent;
			}
			set
			{
				this.simpleType.ChangeEvent = value;
			}
		}

		/// <summary>
		/// Passes the value through; the inner control then disables the unselected option.
		/// </summary>
		public bool ReadOnly
		{
			set
			{
				this.simpleType.ReadOnly = value;
			}
		}
		#endregion

		/// <summary>
		/// Through SimpleType, this also makes the choice read-only.
		/// </summary>
		public void DataLoad(ISubject em)
		{
			this.simpleType.DataLoad(em);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupCntrType = new System.Windows.Forms.GroupBox();
			this.simpleType = new GALRIRIX.Economic.Subjects.UI.SimpleType();
			this.groupCntrType.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupCntrType
			// 
			this.groupCntrType.Controls.Add(this.simpleType);
			this.groupCntrType.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupCntrType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupCntrType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.groupCntrType.Location = new System.Drawing.Point(0, 0);
			this.groupCntrType.Name = "groupCntrType";
			this.groupCntrType.Size = new System.Drawing.Size(288, 52);
			this.groupCntrType.TabIndex = 1;
			this.groupCntrType.TabStop = false;
			this.groupCntrType.Text = "Тип контрагента";
			// 
			// simpleType
			// 
			this.simpleType.ChangeEvent = null;
			this.simpleType.CurrentType = typeof(GALRIRIX.Economic.Import.INaturalPerson);
			this.simpleType.Dock = System.Windows.Forms.DockStyle.Top;
			this.simpleType.Location = new System.Drawing.Point(3, 19);
			this.simpleType.Name = "simpleType";
			this.simpleType.Size = new System.Drawing.Size(282, 24);
			this.simpleType.TabIndex = 0;
			// 
			// Type
			// 
			this.Controls.Add(this.groupCntrType);
			this.Name = "Type";
			this.Size = new System.Drawing.Size(288, 52);
			this.groupCntrType.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
