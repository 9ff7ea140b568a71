/*
 * Gives the column-format step of the account-transaction import the shared Predefined instance as
 * its predefined formats.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
  public class Step_FormatForColumns 
    : Step_FormatForColumnsBase
  {
    public override PredefinedBase PredefinedIns
    {
      get
      {
        return Predefined.Instance;
      }
    }
  }
}
