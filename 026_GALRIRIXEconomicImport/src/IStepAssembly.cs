/*
 * Declares the wizard step host: settings, conflict resolver, home and a parsing flag, plus
 * showing a waiter, advancing steps and labelling the next button.
 */
using GALRIRIX.Common.UI.Dialogs;

namespace GALRIRIX.Economic.Import
{
	public interface IStepAssembly
	{
		bool ParsingStarted { get; set; }
		IImportSettings ImportSettings { get; set; }
		IResolver ConflictResolver { get; set; }
		IHomeBase Home { get; }

		void ShowWaiter();
		void HideWaiter();
		void ClickNextStep();
		void SetNextButtonText();
		StepAssemblyBase.Step Next_ForChoosedSourceBatch();
	}
}
