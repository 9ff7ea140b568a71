/*
 * Opens the massa import wizard: the constructor copies the chosen massa type into
 * ColumnFormat.TypeMassa before Init, and CreateImportWizard builds a StepAssembly and calls
 * SetHome on it with the same settings.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Smart;

namespace GALRIRIX.Economic.Objects.Import.Massa {
public class WizardForm : WizardFormBase
{
  public WizardForm(ImportSettings import_settings) : base(import_settings, false)
  {
    ImportSettingsMassa s = import_settings as ImportSettingsMassa;

    if (s != null)
    {
      // When the settings are not ImportSettingsMassa, ColumnFormat.TypeMassa keeps whatever value
      // it already had.
      ColumnFormat.TypeMassa = s.TypeMassa;
    }

    Init();
  }

  protected override Common.UI.Dialogs.WizardBase CreateImportWizard()
  {
    var wizard = new StepAssembly(ImportSettings);
    wizard.SetHome(ImportSettings);

    return wizard;
  }
}

} // namespace Import.Massa
