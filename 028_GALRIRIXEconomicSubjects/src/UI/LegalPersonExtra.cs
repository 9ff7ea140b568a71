using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Additional data page of a company: its tax details in a RussianTaxInfoPicker.
	/// </summary>
	public class LegalPersonExtra : UserControl
	{
		private RussianTaxInfoPicker taxInfoPicker;

		public LegalPersonExtra()
		{
			taxInfoPicker = new RussianTaxInfoPicker();
			taxInfoPicker.Dock = DockStyle.Top;
			Controls.Add(taxInfoPicker);
		}

		public void Init_OKFS_OKOPF_lists(IEnumerable okfs_list, IEnumerable okopf_list)
		{
			taxInfoPicker.Init_OKFS_OKOPF_lists(okfs_list, okopf_list);
		}

		/// <summary>
		/// A null subject (one that is not IAdditionalDataLegalPerson) leaves the fields as they are.
		/// </summary>
		public void DataLoad(IAdditionalDataLegalPerson d)
		{
			if (d != null) taxInfoPicker.DataLoad(d);
		}

		public void DataSave(IAdditionalDataLegalPerson d)
		{
			if (d != null) taxInfoPicker.DataSave(d);
		}

		public bool ReadOnly
		{
			set
			{
				foreach (TextBox t in new TextBox[] { taxInfoPicker.txtInn, taxInfoPicker.txtKpp, taxInfoPicker.txtOgrn, taxInfoPicker.txtOkpo, taxInfoPicker.txtOkved, taxInfoPicker.txtOkfs, taxInfoPicker.txtOkopf })
					t.ReadOnly = value;
				taxInfoPicker.cbOkfs.Enabled = !value;
				taxInfoPicker.cbOkopf.Enabled = !value;
			}
		}

		public void InitializeValidation(EventHandler handler)
		{
			taxInfoPicker.InitializeValidation(handler);
		}

		public void ValidateControls(ValidationContext validator)
		{
			taxInfoPicker.ValidateControls(validator);
		}
	}
}
