using GALRIRIX.Economic.Subjects.UI;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI.Bank
{
	/// <summary>
	/// BankAccountPickerTool class contain 
	/// copy of the text fields from BankAccountPicker user control 
	/// and loads and saves the bank account through them
	/// </summary>
	public class BankAccountPickerTool : ControlBindings
	{
		/// <summary>
		/// Bound from txtNameBank of BankAccountPicker by its name without the prefix.
		/// </summary>
		public TextBox NameBank;

		public void DataLoad( IBankAccount ba )
		{
			// ba.Bank must not be null.
			binfoTool.DataLoad( ba.Bank.BankInfo );

			NameBank.Text = ba.Bank.Name;
			RS.Text = ba.RS;
		}

		public void DataSave( IBankAccount ba )
		{
			binfoTool.DataSave( ba.Bank.BankInfo );

			ba.Bank.Name = NameBank.Text;
			ba.RS = RS.Text;
		}

		/// <summary>
		/// Nested tool. It is bound recursively to txtBIK, txtKS and txtRKC of the same picker, so
		/// those fields must stay public there.
		/// </summary>
		public BankInfoPickerTool binfoTool = new BankInfoPickerTool();

		public TextBox RS;
	}
}
