// Stand-in for the Xceed component Xceed.UI (visual styles and column-header theme),
// written from the project's callers: only the members they use.
using System.Drawing;

namespace Xceed.UI
{
    public enum UIStyle { Standard, VisualStudio2008 }

    /// <summary>State flags of a column header, combined with Or.</summary>
    public struct ColumnHeaderUIState
    {
        public const int First = 1, Last = 2, Alone = 4, SortAscending = 8, SortDescending = 16,
            TextLeft = 32, TextRight = 64, Down = 128, Hot = 256;

        private readonly int m_state;

        public ColumnHeaderUIState(int state) { m_state = state; }

        public bool IsSortAscending { get { return (m_state & SortAscending) != 0; } }
        public bool IsSortDescending { get { return (m_state & SortDescending) != 0; } }
    }

    /// <summary>Lays out column headers: the text on one side, the sort image on the other.</summary>
    public class Theme
    {
        public void CalculateColumnHeaderRectangles(Rectangle bounds, ColumnHeaderUIState state, bool rightToLeft,
            int imageWidth, out Rectangle textRectangle, out Rectangle imageRectangle)
        {
            const int pad = 3;
            bool sorted = state.IsSortAscending || state.IsSortDescending;
            int imgW = sorted ? imageWidth : 0;
            textRectangle = new Rectangle(bounds.X + pad, bounds.Y, System.Math.Max(0, bounds.Width - 2 * pad - imgW), bounds.Height);
            imageRectangle = new Rectangle(bounds.Right - pad - imgW, bounds.Y + (bounds.Height - imgW) / 2, imgW, imgW);
            if (rightToLeft)
            {
                textRectangle.X = bounds.Right - pad - textRectangle.Width;
                imageRectangle.X = bounds.X + pad;
            }
        }
    }
}
