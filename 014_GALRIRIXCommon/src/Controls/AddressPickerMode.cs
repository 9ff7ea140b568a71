namespace GALRIRIX.Common.Controls
{
	/// <summary>
	/// Как AddressPicker вводит область: текстом или выбором из списка
	/// </summary>
	public enum AddressPickerMode
	{
		TextBoxMode,
		ComboBoxMode
	}
}
