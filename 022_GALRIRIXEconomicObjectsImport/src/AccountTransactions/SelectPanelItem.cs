/*
 * Offers two editing panels for account transactions, one for incomes and one for outcomes, and
 * picks the panel whose CurrentType equals a given item type.
 */
using System;
using System.Linq; // For LINQ
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
  public class SelectPanelItem : ISelectPanelItem
  {
    private PanelItem[] panels =
    {
      new Objects.AccountTransactions.UCIncome(),
      new Objects.AccountTransactions.UCOutcome()
    };
    public PanelItem[] Panels
    {
      get
      {
        return panels;
      }
    }

    public PanelItem SelectPanel(Type type)
    {
      // The first match in array order wins; null comes back when no panel matches.
      return Panels.FirstOrDefault(p => p.CurrentType == type);
    }
  } // class SelectPanelItem
} // namespace AccountTransactions
