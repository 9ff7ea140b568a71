/*
 * Names eight action kinds, Empty through TextBox, with default values zero to seven.
 */
namespace GALRIRIX.ReportLib.OfficeAddin
{
	public enum ActionTypes
	{
		Empty,
		Default,
		Icon,
		IconText,
		Checked,
		ComboBox,
		Menu,
		TextBox,
	}
}
