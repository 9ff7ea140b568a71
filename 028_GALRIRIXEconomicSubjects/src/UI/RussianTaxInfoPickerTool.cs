/*
 * Binds a set of WinForms inputs to IRussianTaxInfo: DataLoad fills them and DataSave writes them
 * back, with the OGRN box mapped to OGRNIP or OGRN by the object's kind. Each OKFS and OKOPF code
 * box is paired with a combo of reference items, so picking an item writes its code and typing a
 * code shows the matching name. The handlers and validity checks enumerate the lists stored by
 * Init_OKFS_OKOPF_lists, so that method has to run before codes are typed or loaded.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using GALRIRIX.Common;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for RussianTaxInfoPickerTool.
	/// </summary>
	public class RussianTaxInfoPickerTool : ControlBindings
	{
		public ComboBox	cbOkfs;
		public TextBox	txtOkopf;
		public ComboBox	cbOkopf;
		public TextBox	txtOkfs;

		public TextBox	txtKpp;
		public TextBox	txtInn;
		public TextBox	txtOgrn;
		public TextBox	txtOkpo;
		public TextBox	txtOkved;

		/// <summary>
		/// When true, ValidateControls also demands a non-empty INN.
		/// </summary>
		public bool RequireINN = false;
		
		public override void InitHandlers()
		{
			base.InitHandlers ();
	
			this.txtOkfs.TextChanged		+= new System.EventHandler(this.txtOkfs_TextChanged);
			this.txtOkopf.TextChanged		+= new System.EventHandler(this.txtOkopf_TextChanged);
			this.cbOkfs.SelectedIndexChanged+= new System.EventHandler(this.cbOkfs_SelectedIndexChanged);
			this.cbOkopf.SelectedIndexChanged+= new System.EventHandler(this.cbOkopf_SelectedIndexChanged);		
		}
		
		/// <summary>
		/// The blank first item is an empty string and leaves the code box alone; any other item is
		/// an IOwnershipForm whose code is copied.
		/// </summary>
		private void cbOkfs_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			object temp = this.cbOkfs.SelectedItem;
			string s = temp as string;
			if(string.Empty != s)
				this.txtOkfs.Text = ((IOwnershipForm)temp).OKFS;
		}

		private void cbOkopf_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			object temp = this.cbOkopf.SelectedItem;
			string s = temp as string;
			if(string.Empty != s)
				this.txtOkopf.Text = ((IOrganizationalForm)temp).OKOPF;		
		}
		
		/// <summary>
		/// A natural person gets OGRNIP with a maximum length of 15 and locked KPP, OKFS and OKOPF
		/// inputs; a legal person gets OGRN with a maximum length of 13 and its KPP.
		/// </summary>
		public void DataLoad(IRussianTaxInfo tax_info)
		{			
			this.txtInn.Text	= tax_info.INN;				
			this.txtOkfs.Text	= tax_info.OKFS;
			this.txtOkpo.Text	= tax_info.OKPO;
			this.txtOkved.Text	= tax_info.OKVED;
			this.txtOkopf.Text	= tax_info.OKOPF;			
			
			if(tax_info is IRussianTaxInfoNaturalPerson)
			{
				IRussianTaxInfoNaturalPerson _ntax = (IRussianTaxInfoNaturalPerson)tax_info;
				this.txtOgrn.Text = _ntax.OGRNIP;
				this.txtOgrn.MaxLength = 15;
				
				this.txtKpp.ReadOnly	= true;
				this.txtOkfs.ReadOnly	= true;
				this.txtOkopf.ReadOnly	= true;
				this.cbOkfs.Enabled		= false;
				this.cbOkopf.Enabled	= false;
			}
			if(tax_info is IRussianTaxInfoLegalPerson)
			{
				IRussianTaxInfoLegalPerson _ltax = (IRussianTaxInfoLegalPerson)tax_info;
				this.txtOgrn.Text = _ltax.OGRN;
				this.txtOgrn.MaxLength = 13;
				this.txtKpp.Text = _ltax.KPP;
			}	
		}
		
		/// <summary>
		/// KPP is saved only for a legal person; the OGRN box goes to OGRNIP or OGRN depending on
		/// the kind.
		/// </summary>
		public void DataSave(IRussianTaxInfo tax_info)
		{	
			tax_info.INN		= this.txtInn.Text;
			tax_info.OKFS		= this.txtOkfs.Text;
			tax_info.OKPO		= this.txtOkpo.Text;
			tax_info.OKVED		= this.txtOkved.Text;
			tax_info.OKOPF		= this.txtOkopf.Text;
			
			if(tax_info is IRussianTaxInfoNaturalPerson)
			{
				IRussianTaxInfoNaturalPerson _ntax = (IRussianTaxInfoNaturalPerson)tax_info;
				_ntax.OGRNIP		= this.txtOgrn.Text;
			}
			if(tax_info is IRussianTaxInfoLegalPerson)
			{
				IRussianTaxInfoLegalPerson _ltax = (IRussianTaxInfoLegalPerson)tax_info;
				_ltax.OGRN	= this.txtOgrn.Text;
				_ltax.KPP	= this.txtKpp.Text;
			}						
		}
		
		IEnumerable IOKFSs;
		IEnumerable IOKOPFs;
		/// <summary>
		/// Each combo starts with an empty string as the blank choice and shows its items by Name.
		/// Items are appended, so a second call adds them again.
		/// </summary>
		public void Init_OKFS_OKOPF_lists(IEnumerable okfs_list, IEnumerable okopf_list)
		{
			this.IOKFSs  = okfs_list;
			this.IOKOPFs = okopf_list;
			
			this.cbOkfs.Items.Add(string.Empty);
			foreach (IOwnershipForm m_Item in okfs_list)
			{				
				this.cbOkfs.Items.Add(m_Item);				
				this.cbOkfs.DisplayMember = "Name";				
			}
			
			this.cbOkopf.Items.Add(string.Empty);
			foreach (IOrganizationalForm m_Item in okopf_list)
			{
				this.cbOkopf.Items.Add(m_Item);				
				this.cbOkopf.DisplayMember = "Name";
			}
		}
		
		/// <summary>
		/// Searches the list linearly for the typed code: the first match puts its Name into the
		/// combo, and no match blanks the combo.
		/// </summary>
		private void txtOkfs_TextChanged(object sender, System.EventArgs e)
		{
			string _txtOkfs = this.txtOkfs.Text;
	
			foreach (IOwnershipForm okfs in this.IOKFSs)
			{
				if(okfs.OKFS == _txtOkfs)
				{
					this.cbOkfs.Text = okfs.Name;
					return;
				}
			}	
			this.cbOkfs.Text = string.Empty;
		}

		private void txtOkopf_TextChanged(object sender, System.EventArgs e)
		{
			string _txtOkopf = this.txtOkopf.Text;
	
			foreach (IOrganizationalForm okopf in this.IOKOPFs)
			{
				if(okopf.OKOPF == _txtOkopf)
				{
					this.cbOkopf.Text = okopf.Name;
					return;
				}
			}	
			this.cbOkopf.Text = string.Empty;
		}
		
		/// <summary>
		/// Valid when the combo text equals the code text, which covers both being empty, or when
		/// the typed code exists in the list.
		/// </summary>
		private bool Is_cbOkopf_Valid()
		{
			if(this.cbOkopf.Text == this.txtOkopf.Text)
				return true;
			
			foreach (IOrganizationalForm okopf in this.IOKOPFs)
				if(okopf.OKOPF == this.txtOkopf.Text)
					return true;
			
			return false;
		}

		private bool Is_cbOkfs_Valid()
		{
			if(this.cbOkfs.Text == this.txtOkfs.Text)
				return true;
			
			foreach (IOwnershipForm okfs in this.IOKFSs)
				if(okfs.OKFS == this.txtOkfs.Text)
					return true;
			
			return false;
		}
		
		/// <summary>
		/// INN and OGRN formats are always checked, and each unknown code marks both the code box
		/// and its combo.
		/// </summary>
		public void ValidateControls(ValidationContext m_Validator)
		{
			m_Validator.ValidateINN			(this.txtInn);
			if(this.RequireINN)
				m_Validator.ValidateRequired(this.txtInn);
			m_Validator.ValidateOGRN		(this.txtOgrn);

			string NotFoundError = "Неверный код";
			m_Validator.ValidateIf(this.txtOkopf, ! Is_cbOkopf_Valid(), NotFoundError);
			m_Validator.ValidateIf(this.cbOkopf, ! Is_cbOkopf_Valid(), NotFoundError);
			m_Validator.ValidateIf(this.txtOkfs, ! Is_cbOkfs_Valid(), NotFoundError);
			m_Validator.ValidateIf(this.cbOkfs, ! Is_cbOkfs_Valid(), NotFoundError);
		}
		
		/// <summary>
		/// The given handler runs on every text change of these six inputs, in addition to the
		/// lookup handlers from InitHandlers.
		/// </summary>
		public void InitializeValidation(EventHandler handler)
		{
			this.txtInn.TextChanged += handler;
			this.txtOgrn.TextChanged += handler;
			this.cbOkopf.TextChanged += handler;
			this.txtOkopf.TextChanged += handler;
			this.cbOkfs.TextChanged += handler;
			this.txtOkfs.TextChanged += handler;
		}
	}
}
