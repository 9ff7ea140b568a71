// Stand-in for the PaperTools library (not served): finds among a printer's papers one of a
// given kind, or the one nearest in size to a given paper. Caller: 017 UCCommons.BuildEnvelopeString.
using System;
using System.Collections;
using System.Drawing.Printing;

namespace PaperTools
{
    public static class PaperSizeFinder
    {
        /// <summary>How far (in hundredths of an inch, about 1 mm) a side may differ and still count as the same size.</summary>
        private const int Tolerance = 4;

        /// <summary>The first paper of that kind, or null.</summary>
        public static PaperSize FindByKind(PaperKind kind, IEnumerable papers)
        {
            if (papers == null) return null;
            foreach (PaperSize paper in papers)
                if (paper.Kind == kind) return paper;
            return null;
        }

        /// <summary>
        /// The paper whose width and height each lie within about 1 mm of the given one, the
        /// nearest if several do; null if none does. Drivers round millimetre sizes differently.
        /// </summary>
        public static PaperSize FindSimilar(PaperSize paper, IEnumerable papers)
        {
            if (paper == null || papers == null) return null;
            PaperSize nearest = null;
            int nearestDistance = int.MaxValue;
            foreach (PaperSize candidate in papers)
            {
                int dw = Math.Abs(candidate.Width - paper.Width), dh = Math.Abs(candidate.Height - paper.Height);
                if (dw > Tolerance || dh > Tolerance || dw + dh >= nearestDistance) continue;
                nearest = candidate;
                nearestDistance = dw + dh;
            }
            return nearest;
        }
    }
}
