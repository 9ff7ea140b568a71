using System.Drawing;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Colours of the cells of one row of the field table.
	/// </summary>
	public interface IFieldsColorer
	{
		Color NameColor(FieldValues row);
		Color OldColor(FieldValues row);
		Color NewColor(FieldValues row);
		Color MergedColor(FieldValues row);
		Color PointerColor(FieldValues row);
	}
}
