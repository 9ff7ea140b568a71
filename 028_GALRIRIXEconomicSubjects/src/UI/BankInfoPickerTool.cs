/*
 * Copies the BIK, correspondent account and RKC name between three external text boxes and an
 * IBankInfo, and checks the two numeric fields with regular expressions.
 */
using GALRIRIX.Economic.Subjects.UI;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class BankInfoPickerTool : ControlBindings
	{
		#region External controls
		public TextBox BIK, KS, RKC;
		#endregion
		#region DataSet handling Methods

		public void DataLoad( IBankInfo b )
		{
			BIK.Text = b.BIK;
			KS.Text = b.KS;
			RKC.Text = b.RKC;
		}

		public void DataSave( IBankInfo b )
		{
			b.BIK = BIK.Text;
			b.KS = KS.Text;
			b.RKC = RKC.Text;
		}

		#endregion

		public void ValidateControls( ValidationContext m_Validator )
		{
			// BIK must be exactly 9 digits and KS exactly 20, matching the MaxLength of 9 and 20
			// on the pickers' boxes; RKC text is free.
			m_Validator.ValidateRegEx(BIK,   @"^\d{9}$",  "Некорректный БИК");
			m_Validator.ValidateRegEx(KS,    @"^\d{20}$", "Некорректный Корреспондентский счет");
		}
	}
}
