/*
 * Gives every cell of a field row a fixed color, whatever the row contains: light beige for the
 * name, black for the old value and pointer, dark green for the new value and bright green for the
 * merged value.
 */
namespace GALRIRIX.Merger
{
	using System.Drawing;

	public class AddPathResultColorer: IFieldsColorer
	{
        Color NotDeclared = Color.DarkGreen;
        Color NotDeclaredBit = Color.FromArgb(200, 200, 200);
        Color ReadOnlyColor = Color.FromArgb(0, 0, 0);

        public Color NameColor(FieldValues row)
        {
            return Color.FromArgb(236, 233, 216);
        }

        public Color OldColor(FieldValues row)
        {
            return ReadOnlyColor;
        }

        public Color NewColor(FieldValues row)
        {
            return NotDeclared;
        }

        public Color MergedColor(FieldValues row)
        {
            return Color.FromArgb(0, 255, 0);
        }

        public Color PointerColor(FieldValues row)
        {
            return Color.FromArgb(0, 0, 0);
        }
	}
}
