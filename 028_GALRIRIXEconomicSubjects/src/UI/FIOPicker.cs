/*
 * A three-box name editor (last, first and middle name, left to right) whose loading, saving and
 * read-only switching are all passed on to one FIOPickerTools instance. The constructor must call
 * InitializeComponent before handing itself to tlFIO.BindControlsByNamesAndCheck, because the text
 * boxes only exist after that call.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class FIOPicker : System.Windows.Forms.UserControl
	{
		//--------------------------------
		public System.Windows.Forms.TextBox txtMiddleName;
		public System.Windows.Forms.TextBox txtLastName;
		public System.Windows.Forms.TextBox txtFirstName;
		/// <summary>
		/// The helper is created with the field, before the constructor body runs, so it already
		/// exists when the binding call is made.
		/// </summary>
		FIOPickerTools tlFIO = new FIOPickerTools();

		private System.ComponentModel.Container components = null;

		//--------------------------------
		public FIOPicker()
		{
			//---------------------
			InitializeComponent();
			//--- Инициализация Work объекта -----------
			tlFIO.BindControlsByNamesAndCheck(this);
		}
		//---- Освобождение ресурсов ---------------------
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}
		//--------------------------------------------
		public void DataLoad(INaturalPersonName np)
		{
			tlFIO.DataLoad(np);
		}
		//--------------------------------------------
		public void DataLoad(ISubject em)
		{
			tlFIO.DataLoad(em);
		}
		//--------------------------------------------
		public void DataSave(INaturalPersonName np)
		{
			tlFIO.DataSave(np);
		}
		//--- Включает и отключает доступность контролов на запись -----
		public bool ReadOnly { set { tlFIO.ReadOnly = value; } }

		//--------------------------------------------
		private void InitializeComponent()
		{
			this.txtMiddleName = new System.Windows.Forms.TextBox();
			this.txtLastName = new System.Windows.Forms.TextBox();
			this.txtFirstName = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txtMiddleName
			// 
			this.txtMiddleName.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.txtMiddleName.Location = new System.Drawing.Point(152, 0);
			this.txtMiddleName.MaxLength = 25;
			this.txtMiddleName.Name = "txtMiddleName";
			this.txtMiddleName.Size = new System.Drawing.Size(72, 20);
			this.txtMiddleName.TabIndex = 2;
			// 
			// txtLastName
			// 
			this.txtLastName.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.txtLastName.Location = new System.Drawing.Point(0, 0);
			this.txtLastName.MaxLength = 25;
			this.txtLastName.Name = "txtLastName";
			this.txtLastName.Size = new System.Drawing.Size(72, 20);
			this.txtLastName.TabIndex = 0;
			// 
			// txtFirstName
			// 
			this.txtFirstName.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.txtFirstName.Location = new System.Drawing.Point(76, 0);
			this.txtFirstName.MaxLength = 25;
			this.txtFirstName.Name = "txtFirstName";
			this.txtFirstName.Size = new System.Drawing.Size(72, 20);
			this.txtFirstName.TabIndex = 1;
			// 
			// FIOPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(228, 24);
			this.Controls.Add(this.txtMiddleName);
			this.Controls.Add(this.txtLastName);
			this.Controls.Add(this.txtFirstName);
			this.Name = "FIOPicker";
			this.Size = new System.Drawing.Size(228, 24);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
