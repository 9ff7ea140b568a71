/*
 * Copies SpecialNote, Price, Weight, AmountOfCOD and FeeForShipping between an ILetterFields
 * object and five editors, converting double to the editors' decimal and back; ReadOnly locks or
 * unlocks all five.
 */
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public partial class UCPostLetterFields : System.Windows.Forms.UserControl
	{
		public UCPostLetterFields()
		{
			InitializeComponent();
		}

		public void DataLoad(ILetterFields plf)
		{
			txtSpecialNotes.Text	= plf.SpecialNote;
			// Assigning Value throws if the number is outside the spinner's range, for example any
			// negative amount, since no Minimum is set and it defaults to 0.
			nPrice.Value			= (decimal)plf.Price;
			nWeight.Value			= (decimal)plf.Weight;
			nAmountOfCOD.Value		= (decimal)plf.AmountOfCOD;
			nFeeForShipping.Value	= (decimal)plf.FeeForShipping;
		}

		public void DataSave(ILetterFields plf)
		{
			plf.SpecialNote		= txtSpecialNotes.Text;
			plf.Price			= (double)nPrice.Value;
			plf.Weight			= (double)nWeight.Value;
			plf.AmountOfCOD		= (double)nAmountOfCOD.Value;
			plf.FeeForShipping	= (double)nFeeForShipping.Value;
		}

		public bool ReadOnly
		{
			set
			{
				txtSpecialNotes.ReadOnly	=  value;
				nPrice.ReadOnly				=  value;
				nWeight.ReadOnly			=  value;
				nAmountOfCOD.ReadOnly		=  value;
				nFeeForShipping.ReadOnly	=  value;
			}
		}
	}
}
