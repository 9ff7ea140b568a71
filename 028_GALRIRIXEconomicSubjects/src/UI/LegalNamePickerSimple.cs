/*
 * Stacks three anchored text boxes, for full name, short name and addressee, at heights 0, 24 and
 * 48, and leaves all data work to a LegalNameControls instance. The constructor calls Init on that
 * instance only after InitializeComponent, because before then the text box fields are still null.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class LegalNamePickerSimple : System.Windows.Forms.UserControl, ILegalNameControls
	{
		//------------------------------------
		//--- Поля преставления имени юр лица --------------
		private System.Windows.Forms.TextBox txtNameLegal;
		private System.Windows.Forms.TextBox txtShortNameLegal;
		private System.Windows.Forms.TextBox txtNameTo;

		// exemplar of work object
		public LegalNameControls m_LegalNameControls = new LegalNameControls();

		private System.ComponentModel.Container components = null;

		//--------------------------------
		public LegalNamePickerSimple()
		{
			//---------------------
			InitializeComponent();
			//--- Инициализация Work объекта -----------
			m_LegalNameControls.Init(txtNameLegal, this.txtShortNameLegal, this.txtNameTo);
		}
		//--- Включает и отключает доступность контролов на запись -----
		public bool ReadOnly { set { m_LegalNameControls.ReadOnly = value; } }
		//--- Признак видимости поля NameTo ---------------------
		public bool isToVisible { get { return m_LegalNameControls.isToVisible; } set { m_LegalNameControls.isToVisible = value; } }
		//--------------------------------------------
		public void DataLoad(ILegalPerson lp)
		{
			// Every data call goes through m_LegalNameControls. That field is public, so callers
			// can also use its InitMaxLengthForControlsByChecker to replace the designer limits of
			// 250, 200 and 200 characters.
			m_LegalNameControls.DataLoad(lp);
		}
		//--------------------------------------------
		public void DataLoad(ISubject em)
		{
			// A natural person's last, first and middle names land in the full-name, short-name
			// and addressee boxes.
			m_LegalNameControls.DataLoad(em);
		}
		//-------------------------
		public void DataSave(ILegalPerson lp)
		{
			m_LegalNameControls.DataSave(lp);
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
		//---- Initialize some controls --------------------------
		private void InitializeComponent()
		{
			this.txtNameLegal = new System.Windows.Forms.TextBox();
			this.txtShortNameLegal = new System.Windows.Forms.TextBox();
			this.txtNameTo = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txtNameLegal
			// 
			this.txtNameLegal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtNameLegal.Location = new System.Drawing.Point(0, 0);
			this.txtNameLegal.MaxLength = 250;
			this.txtNameLegal.Name = "txtName";
			this.txtNameLegal.Size = new System.Drawing.Size(33, 20);
			this.txtNameLegal.TabIndex = 27;
			this.txtNameLegal.Text = "";
			// 
			// txtShortNameLegal
			// 
			this.txtShortNameLegal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtShortNameLegal.Location = new System.Drawing.Point(0, 24);
			this.txtShortNameLegal.MaxLength = 200;
			this.txtShortNameLegal.Name = "txtShortName";
			this.txtShortNameLegal.Size = new System.Drawing.Size(33, 20);
			this.txtShortNameLegal.TabIndex = 28;
			this.txtShortNameLegal.Text = "";
			// 
			// txtNameTo
			// 
			this.txtNameTo.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.txtNameTo.Location = new System.Drawing.Point(0, 48);
			this.txtNameTo.MaxLength = 200;
			this.txtNameTo.Name = "txtNameTo";
			this.txtNameTo.Size = new System.Drawing.Size(33, 20);
			this.txtNameTo.TabIndex = 31;
			this.txtNameTo.Text = "";
			// 
			// LegalNamePickerSimple
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(36, 68);
			this.Controls.Add(this.txtNameTo);
			this.Controls.Add(this.txtShortNameLegal);
			this.Controls.Add(this.txtNameLegal);
			this.Name = "LegalNamePickerSimple";
			this.Size = new System.Drawing.Size(36, 68);
			this.ResumeLayout(false);
		}
	}
}
