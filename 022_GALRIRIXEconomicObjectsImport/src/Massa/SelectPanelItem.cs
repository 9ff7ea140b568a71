/*
 * Lists the four editing panels for massa items, for objects, NDS, cash and debtors' debt, and
 * returns the one whose CurrentType equals a requested type.
 */
using System;
using System.Collections.Generic; // For IEnumerable (dirty)
using System.Linq; // For IEnumerable (dirty)
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Smart;

namespace GALRIRIX.Economic.Objects.Import.Massa {

public class SelectPanelItem : ISelectPanelItem
{
  private PanelItem[] panels =
  {
    new Objects.Massa.UCMassaObject(),
    new Objects.Massa.UCMassaNDS(),
    new Objects.Massa.UCMassaCash(),
    new Objects.Massa.UCMassaDeptorsDebt()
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
    // The first match in array order wins; null comes back when none matches.
    return Panels.FirstOrDefault(p => p.CurrentType == type);
  }
}

} // namespace Massa
