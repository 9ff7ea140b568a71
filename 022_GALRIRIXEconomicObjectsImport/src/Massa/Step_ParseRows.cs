/*
 * Row-parsing step for the massa import. It supplies one lazily created SelectPanelItem and a
 * massa PreviewRow for each source row, and it hides field names.
 */
using GALRIRIX.Economic.Import;
using System.Data;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	public class Step_ParseRows : Step_ParseRowsBase
	{
		private ISelectPanelItem selectpanelitem;
		protected override ISelectPanelItem DefaultSelectPanelItem
		{
			get
			{
				if( selectpanelitem == null )
					selectpanelitem = new SelectPanelItem();
				return selectpanelitem;
			}
		}
		protected override PreviewRowBase CreatePreviewRow( SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note )
		{
			// Passes the column map, type column index and note through to PreviewRow unchanged.
			return new PreviewRow( settings, orow, cvmap, itypecolumn, note );
		}
		protected override bool IsVisibleFieldName { get { return false; } }
	}
}
