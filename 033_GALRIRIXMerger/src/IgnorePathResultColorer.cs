/*
 * Returns fixed colors whatever the row holds: light beige for the field name and black for the
 * old, new, merged and pointer cells.
 */
namespace GALRIRIX.Merger
{
	using System.Drawing;

	public class IgnorePathResultColorer: IFieldsColorer
	{
        Color Bit = Color.FromArgb(200, 200, 200);
        Color DefaultColor = Color.FromArgb(255, 255, 255);

        /// <summary>
        /// The row argument is never read, so every row of the table looks the same.
        /// </summary>
        public Color NameColor(FieldValues row)
        {
            return Color.FromArgb(236, 233, 216);
        }

        public Color OldColor(FieldValues row)
        {
            return Color.FromArgb(0, 0, 0);
        }

        public Color NewColor(FieldValues row)
        {
            return Color.FromArgb(0, 0, 0);
        }

        public Color MergedColor(FieldValues row)
        {
            return Color.FromArgb(0, 0, 0);
        }

        public Color PointerColor(FieldValues row)
        {
            return Color.FromArgb(0, 0, 0);
        }
	}
}
