/*
 * Colors a field row by comparing its old, new and merged values, with red marking a difference
 * and dark green agreement. ColorForKeyFieldsWithoutEdit overrides every value color so that key
 * fields stay black with a gray pointer. For all other fields it defers to these rules.
 */
namespace GALRIRIX.Merger
{
	using System.Drawing;

	public class MergeTableRowColorer: IFieldsColorer
	{
        protected Color EqualsColor = Color.DarkGreen;
        protected Color ConflictColor = Color.FromArgb(255, 0, 0);
        protected Color ReadOnlyColor = Color.FromArgb(125, 125, 125);
        protected Color DefaultColor = Color.FromArgb(255, 255, 255);

        public Color NameColor(FieldValues row)
        {
            return Color.FromArgb(236, 233, 216);
        }

        public virtual Color OldColor(FieldValues row)
        {
            // Old and new cells share one rule: both turn red when the two values compare unequal
            // with the != operator, as with old A and new B.
            if (row.New != row.Old)
            {
                return ConflictColor;
            }

            return Color.FromArgb(0, 0, 0);
        }

        public virtual Color NewColor(FieldValues row)
        {
            if (row.New != row.Old)
            {
                return ConflictColor;
            }

            return Color.FromArgb(0, 0, 0);
        }

        public virtual Color MergedColor(FieldValues row)
        {
            // Merged is red only when it is non-null and equal to neither side; a null merged
            // value stays green.
            if (row.Merged != row.New && row.Merged != row.Old && row.Merged != null)
            {
                return ConflictColor;
            }

            return EqualsColor;
        }

        public virtual Color PointerColor(FieldValues row)
        {
            // Unlike MergedColor, this rule counts a null merged value: with old A, new B and
            // merged null, the pointer turns red while the merged cell stays green.
            if (row.Old != row.Merged && row.New != row.Merged)
            {
                return ConflictColor;
            }

            return EqualsColor;
        }
	}

	public class ColorForKeyFieldsWithoutEdit: MergeTableRowColorer
	{
        public override Color OldColor(FieldValues row)
        {
            if (row.IsKeyField())
            {
                return Color.FromArgb(0, 0, 0);
            }

            return base.OldColor(row);
        }

        public override Color NewColor(FieldValues row)
        {
            if (row.IsKeyField())
            {
                return Color.FromArgb(0, 0, 0);
            }

            return base.NewColor(row);
        }

        public override Color MergedColor(FieldValues row)
        {
            if (row.IsKeyField())
            {
                return Color.FromArgb(0, 0, 0);
            }

            return base.MergedColor(row);
        }

        public override Color PointerColor(FieldValues row)
        {
            if (row.IsKeyField())
            {
                return ReadOnlyColor;
            }

            return base.PointerColor(row);
        }
	}
}
