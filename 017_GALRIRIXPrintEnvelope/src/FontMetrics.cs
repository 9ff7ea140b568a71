/*
 * Thin wrapper that exposes a FontAndMetrics under other member names: the font, the table of
 * measured strings and the height each read, and for height also write, straight through to the
 * wrapped object. Loading, saving to text and font comparison are delegated to FontAndMetrics.
 */
using System.Collections;
using System.Drawing;
using System.IO;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Размеры строк одного шрифта, снятые с принтера; хранит их FontAndMetrics
	/// </summary>
	internal class FontMetrics
	{
		private FontAndMetrics metrics;

		internal FontMetrics(Font font) : this(new FontAndMetrics(font)) { }

		private FontMetrics(FontAndMetrics metrics) { this.metrics = metrics; }

		internal Font fontName { get { return metrics.Font; } }

		internal Hashtable measuredString { get { return metrics.Values; } }

		internal float height { get { return metrics.Height; } set { metrics.Height = value; } }

		internal static bool CompareFont(Font f1, Font f2) { return FontAndMetrics.Equal(f1, f2); }

		internal void SaveToText(TextWriter writer) { metrics.Write(writer); }

		internal static FontMetrics Load(string name, StreamReader reader)
		{
			return new FontMetrics(FontAndMetrics.Read(name, reader));
		}
	}
}
