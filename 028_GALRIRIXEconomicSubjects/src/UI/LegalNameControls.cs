/*
 * Binds three caller-supplied text boxes for a legal entity's full name, short name and addressee,
 * and moves values between them and ILegalPerson or ISubject objects. Init stores the boxes,
 * creates the two Enter handlers and attaches them. Every other member dereferences the stored
 * boxes, so Init, called directly or through the three-argument constructor, has to run first.
 * FreeEvents detaches what InitEvents attached.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class LegalNameControls : ILegalNameControls
	{
		//--- Поля преставления имени юр лица --------------
		private System.Windows.Forms.TextBox txtNameLegal=null;
		private System.Windows.Forms.TextBox txtShortNameLegal=null;
		private System.Windows.Forms.TextBox txtNameTo=null;
		//--- обработчики событий ---------------
		private System.EventHandler txtNameLegalEnterHandler;
		/// <summary>
		/// The handlers are kept in fields so FreeEvents can remove the very delegate instances
		/// that InitEvents added.
		/// </summary>
		private System.EventHandler txtShortNameLegalEnterHandler;
		//--- creator ----------------
		public LegalNameControls(){}
		/// <summary>
		/// Unlike the parameterless constructor, which leaves all three boxes null until Init is
		/// called, this one returns an object ready for use.
		/// </summary>
		public LegalNameControls(System.Windows.Forms.TextBox txtName, System.Windows.Forms.TextBox txtShortName, System.Windows.Forms.TextBox txtNameTo)
		{
			Init(txtName, txtShortName, txtNameTo);			
		}
		public void Init(System.Windows.Forms.TextBox txtName, System.Windows.Forms.TextBox txtShortName, System.Windows.Forms.TextBox txtNameTo)
		{
			this.txtNameLegal=txtName;
			this.txtShortNameLegal=txtShortName;
			this.txtNameTo=txtNameTo;
			//--- обработчики событий ---------------			
			txtNameLegalEnterHandler=new System.EventHandler(this.txtNameLegal_Enter);
			txtShortNameLegalEnterHandler=new System.EventHandler(this.txtShortNameLegal_Enter);
			//----  инициализация событий
			InitEvents();
			
		}
		//----------------------------------
		public void InitMaxLengthForControlsByChecker(LegalPersonLengthFieldsChecker c)
		{
			// Replaces whatever MaxLength the boxes were created with by the limits held in the
			// checker.
			this.txtNameLegal.MaxLength = c.MaxLength_Name;
			this.txtShortNameLegal.MaxLength = c.MaxLength_ShortName;
			this.txtNameTo.MaxLength = c.MaxLength_NameTo;
		}
		//------ initialize control's events --------------
		public void InitEvents()
		{
			txtNameLegal.Enter +=txtNameLegalEnterHandler;
			txtShortNameLegal.Enter +=  txtShortNameLegalEnterHandler;
		}
		//========== освобождение событий ==============
		public void FreeEvents()
		{
			txtNameLegal.Enter -= txtNameLegalEnterHandler;
			txtShortNameLegal.Enter -= txtShortNameLegalEnterHandler;
		}
		//--- Включает и отключает доступность контролов на запись -----
		public bool ReadOnly			
		{ set										
				{							
					this.txtNameLegal.ReadOnly = value;			
					this.txtShortNameLegal .ReadOnly = value;			
					this.txtNameTo.ReadOnly = value;
				}	
		}
		//--- Признак видимости поля NameTo ---------------------
		public bool isToVisible
		{ get {return this.txtNameTo.Visible; }
			// Only the addressee box can be hidden; reading the property returns that box's
			// Visible flag.
			set {this.txtNameTo.Visible = value; } 
		}
		//--------------------------------------------
		public void DataLoad(ILegalPerson lp)
		{
			this.txtNameLegal.Text = lp.Name;
			this.txtShortNameLegal.Text = lp.ShortName;
			this.txtNameTo.Text = lp.NameTo;
		}
		//--------------------------------------------
		public void DataLoad(ISubject em)
		{
			// For a natural person the three boxes carry the name parts instead: last name in the
			// full-name box, first name in the short-name box and middle name in the addressee
			// box. Any other subject is read as ILegalPerson.
			if (typeof (INaturalPerson).IsAssignableFrom(em.Type) == true)
			{
				INaturalPerson e = em as INaturalPerson;
				this.txtNameLegal.Text = e.LastName;
				this.txtShortNameLegal.Text = e.FirstName;
				this.txtNameTo.Text = e.MiddleName;
			}
			else
			{
				ILegalPerson le = em as ILegalPerson;
				this.txtNameLegal.Text = le.Name;
				this.txtShortNameLegal.Text = le.ShortName;
				this.txtNameTo.Text = le.NameTo;
			}
		}
		//-------------------------
		public void DataSave(ILegalPerson lp)
		{
			// All three boxes are written, the addressee box included, even when it is hidden.
			lp.Name = txtNameLegal.Text;
			lp.ShortName = txtShortNameLegal.Text;
			lp.NameTo = txtNameTo.Text;
		}
		//------ обработчик Enter контрола txtName --------
		private void txtNameLegal_Enter(object sender, System.EventArgs e)
		{
			txtNameLegal.Focus();
		}
		//------ обработчик Enter контрола txtShortName -------
		private void txtShortNameLegal_Enter(object sender, System.EventArgs e)
		{
			txtShortNameLegal.Focus();
		}
	}
}
