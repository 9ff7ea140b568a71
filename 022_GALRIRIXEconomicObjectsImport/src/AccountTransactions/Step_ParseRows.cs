/*
 * Adapts the row-parsing step to account transactions: it supplies the income/outcome panel
 * selector and builds one PreviewRow per table row, passing every argument straight through.
 */
using System.Data;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
  public class Step_ParseRows : Step_ParseRowsBase
  {
    private ISelectPanelItem DefaultSelectPanelItemIns;
    protected override ISelectPanelItem DefaultSelectPanelItem
    {
      get
      {
        // The selector is created on first access and the same one is reused afterwards.
        if (this.DefaultSelectPanelItemIns == null)
        {
          this.DefaultSelectPanelItemIns = new SelectPanelItem();
        }

        return this.DefaultSelectPanelItemIns;
      }
    }

    protected override PreviewRowBase CreatePreviewRow
      (SettingsBase settings, DataRow orow, int [] cvmap, int itypecolumn, string note)
    {
      return new PreviewRow(settings, orow, cvmap, itypecolumn, note);
    }

    protected override bool IsVisibleFieldName
    {
      get
      {
        return false;
      }
    }
  } // class Step_ParseRows
} // namespace AccountTransactions
