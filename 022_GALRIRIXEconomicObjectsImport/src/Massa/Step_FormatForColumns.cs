/*
 * Column-format step that offers the parser set matching the massa type chosen in the import
 * settings.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class Step_FormatForColumns : Step_FormatForColumnsBase
    {
        public override PredefinedBase PredefinedIns
        {
            get
            {
                // Expects the assembly's settings to be an ImportSettingsMassa. Otherwise the as
                // cast gives null and reading TypeMassa throws.
                ImportSettingsMassa import_settings_massa = StepAssembly.ImportSettings as ImportSettingsMassa;
                return PredefinedMassa.GetPredefined(import_settings_massa.TypeMassa);
            }
        }
    }
}
