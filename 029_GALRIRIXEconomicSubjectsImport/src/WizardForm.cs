/*
 * Subject import wizard that picks its step assembly in the constructor. Standalone import uses a
 * StepAssembly homed on the settings. Import for an external process uses that process with the
 * settings' home and checker. CreateImportWizard returns the stored assembly.
 */
namespace GALRIRIX.Economic.Subjects.Import
{
	public class WizardForm : Economic.Import.WizardFormBase
	{
		Common.UI.Dialogs.WizardBase step_assembly;

		public WizardForm( Economic.Import.ImportSettings import_settings ) : base( import_settings, false )
		{
			StepAssembly sa = new StepAssembly( ImportSettings );
			sa.SetHome( ImportSettings );
			step_assembly = sa;
			// This static flag is set only on the standalone path.
			SubjectUtil.isFullAddressed = true;

			Init();
		}

		public WizardForm( Economic.Import.ImportSettings import_settings, Economic.Import.AbstractImporterBase process ) : base( import_settings, false )
		{
			// Throws InvalidCastException if Home or Checker is not of these types.
			step_assembly = new StepAssembly_ExternalProcess( process, null, (IHome) import_settings.Home, (Smart.LengthFieldsChecker) import_settings.Checker );
			Init();
		}

		protected override Common.UI.Dialogs.WizardBase CreateImportWizard()
		{
			return step_assembly;
		}
	}

	public interface ITypeAddress
	{
		string typeAddress { get; }
	}
}
