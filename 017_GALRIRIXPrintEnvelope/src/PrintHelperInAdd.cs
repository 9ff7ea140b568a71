/*
 * Static helpers for printer device contexts and paper sizes. Two methods read device capabilities
 * from the Graphics' HDC through GDI's GetDeviceCaps and divide by the LOGPIXELS values, turning
 * device pixels into inches. The HDC is released before each result is built. The Find methods
 * return the first paper size in a collection whose width and height match, either exactly or
 * within one unit.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;

namespace GALRIRIX.PrintEnvelope {
	internal sealed class PrintHelperInAdd {
		[DllImport("GDI32.DLL")]
		public static extern int GetDeviceCaps(
			IntPtr hdc,	// handle to DC
			int nIndex 	// index of capability
			);
		public enum DeviceCap {
			HORZRES = 8,
			VERTRES = 10,
			HORZSIZE = 4,
			VERTSIZE = 6,
			LOGPIXELSX = 88,
			LOGPIXELSY = 90,
			PHYSICALOFFSETX = 112,
			PHYSICALOFFSETY = 113,
			PHYSICALHEIGHT = 111,
			PHYSICALWIDTH = 110,
			TECHNOLOGY = 2
		}
		/// <summary>
		/// The numerators are the PHYSICALOFFSET values despite their names, so the result is the
		/// offset in inches, e.g. 50 pixels at 600 per inch gives about 0.083.
		/// </summary>
		public static PointF GetLogPixelsXYToPrint(Graphics g) {
			IntPtr hdc = g.GetHdc();
			int displayResolutionX = GetDeviceCaps(hdc, (int) DeviceCap.PHYSICALOFFSETX);
			int displayResolutionY = GetDeviceCaps(hdc, (int) DeviceCap.PHYSICALOFFSETY);
			int printResolutionX = GetDeviceCaps(hdc, (int) DeviceCap.LOGPIXELSX);
			int printResolutionY = GetDeviceCaps(hdc, (int) DeviceCap.LOGPIXELSY);
			g.ReleaseHdc(hdc);
			PointF scaleFactor = new PointF(Convert.ToSingle(displayResolutionX) / printResolutionX,
				Convert.ToSingle(displayResolutionY) / printResolutionY);
			return scaleFactor;
		}
		/// <summary>
		/// The origin is the physical offset and the size is HORZRES by VERTRES divided by the
		/// resolution, e.g. 4800 pixels at 600 per inch gives 8 inches wide.
		/// </summary>
		public static RectangleF GetPrintableArea(Graphics g) {
			IntPtr hdc = g.GetHdc();
			int displayResolutionX = GetDeviceCaps(hdc, (int) DeviceCap.PHYSICALOFFSETX);
			int displayResolutionY = GetDeviceCaps(hdc, (int) DeviceCap.PHYSICALOFFSETY);
			int printResolutionX = GetDeviceCaps(hdc, (int) DeviceCap.LOGPIXELSX);
			int printResolutionY = GetDeviceCaps(hdc, (int) DeviceCap.LOGPIXELSY);
			int width = GetDeviceCaps(hdc, (int) DeviceCap.HORZRES);
			int height = GetDeviceCaps(hdc, (int) DeviceCap.VERTRES);
			g.ReleaseHdc(hdc);
			RectangleF bounds = new RectangleF(Convert.ToSingle(displayResolutionX) / printResolutionX,
				Convert.ToSingle(displayResolutionY) / printResolutionY,
				Convert.ToSingle(width) / printResolutionX,
				Convert.ToSingle(height) / printResolutionY);
			return bounds;
		}
		/// <summary>
		/// Returns null both when papers is null and when nothing matches; the first match wins.
		/// </summary>
		public static PaperSize FindPaperSize(PaperSize paper, IEnumerable papers) {
			if (papers != null)
				foreach (PaperSize ps in papers)
					if (ComparePaperSize(ps, paper))
						return ps;
			return null;
		}
		/// <summary>
		/// Only width and height count; name and Kind are ignored.
		/// </summary>
		public static bool ComparePaperSize(PaperSize ps1, PaperSize ps2) {
			return (ps1.Width == ps2.Width && ps1.Height == ps2.Height);
		}
		public static PaperSize FindPaperSizeWithTolerance(PaperSize paper, IEnumerable papers) {
			if (papers != null)
				foreach (PaperSize ps in papers)
					if (ComparePaperSizeWithTolerance(ps, paper))
						return ps;
			return null;
		}
		/// <summary>
		/// A difference of at most one unit per side still matches, e.g. 827x1169 matches 826x1170
		/// but not 825x1169.
		/// </summary>
		public static bool ComparePaperSizeWithTolerance(PaperSize ps1, PaperSize ps2) {
			return (Math.Abs(ps1.Width - ps2.Width) <= 1 && Math.Abs(ps1.Height - ps2.Height) <= 1);
		}
		/// <summary>
		/// Unlike the Find methods there is no null check on papers here.
		/// </summary>
		public static PaperSize GetPaperSizeByKind(PaperKind kind, IEnumerable papers) {
			foreach (PaperSize ps in papers) {
				if (ps.Kind == kind)
					return ps;
			}
			return null;
		}
		/// <summary>
		/// Compares the page bounds width with the width of the Graphics' visible clip, so the
		/// result depends on the unit and transform in effect when it is called.
		/// </summary>
		public static bool IsLandscape(PrintPageEventArgs ev) {
			return ev.PageBounds.Width > ev.Graphics.VisibleClipBounds.Width;
		}
	}
}
