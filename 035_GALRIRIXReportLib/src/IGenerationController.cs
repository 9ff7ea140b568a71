using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all generation controll classes
	/// </summary>
	public interface IGenerationController
	{
		/// <summary>
		/// Init and Update pass GenerationEventArgs; Step and Finish carry only plain EventArgs.
		/// </summary>
		event GenerationEventHandler GenerationInit;
		event GenerationEventHandler GenerationUpdate;
		event System.EventHandler GenerationStep;
		event System.EventHandler GenerationFinish;

		/// <summary>
		/// Register nsteps steps into the controller
		/// </summary>
		/// <param name="nsteps"></param>
		void RegisterProcess(int nsteps);
		
		/// <summary>
		/// Update the progress with nsteps steps
		/// </summary>
		/// <param name="nsteps"></param>
		void UpdateProcess(int nsteps);

		/// <summary>
		/// Engines can poll this between steps to stop a cancelled generation early.
		/// </summary>
		bool IsInterrupted();

		bool Generate();

		/// <summary>
		/// Overload taking a Form, likely used as the owner of any progress window.
		/// </summary>
		bool Generate(Form parentForm);

		/// <summary>
		/// Takes a step
		/// </summary>
		void DoStep();
	}
}
