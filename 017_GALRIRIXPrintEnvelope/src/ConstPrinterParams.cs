/*
 * Holds a fixed snapshot of printer parameters: the real-printer flag, the paper sizes, the
 * current paper size, the printable area and per-font metrics. It answers the printer-parameter
 * queries from that snapshot instead of from a live device. SaveToText writes the snapshot as
 * "name=value" lines in blocks separated by blank lines, and LoadFromFile parses that same layout
 * back, so the writer and the reader must change together. Font metrics are found by comparing a
 * font with each stored entry's name. When nothing was stored, MeasureString and GetHeight fall
 * back to a rough size or to the font's own height.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;

/* ---------------
 * Константные параметры принтера
 * ---------------
 *
 */
using System.IO;
using System.Text;

namespace GALRIRIX.PrintEnvelope {
	public class ConstPrinterParams : IPrinterParams {
		protected bool _IsRealPrinter;
		/// <summary>
		/// Holds PaperSize objects; SaveToText's loop casts each element to PaperSize.
		/// </summary>
		protected ArrayList _PaperSizes = new ArrayList();
		protected PaperSize _PaperSize;
		protected RectangleF _PrintableArea;
		/// <summary>
		/// One FontMetrics per font; GetFontMetrics returns the first entry whose name matches, so
		/// a later duplicate is never reached.
		/// </summary>
		protected ArrayList FontsMetrics = new ArrayList();

		/// <summary>
		/// Linear search using FontMetrics.CompareFont against each stored name; returns null when
		/// nothing matches, and callers then use their fallbacks.
		/// </summary>
		internal FontMetrics GetFontMetrics(Font font) {
			foreach (FontMetrics fm in this.FontsMetrics)
				if (FontMetrics.CompareFont(font, fm.fontName)) return fm;
			return null;
		}

		/// <summary>
		/// Resets paper sizes, the current paper size and the font metrics, but leaves
		/// _IsRealPrinter and _PrintableArea as they were.
		/// </summary>
		public void Clear() {
			this._PaperSizes.Clear();
			this._PaperSize = null;
			this.FontsMetrics.Clear();
		}

		public virtual bool IsRealPrinter {
			get { return this._IsRealPrinter; }
		}

		public virtual IEnumerable PaperSizes {
			get { return this._PaperSizes; }
		}

		public virtual PaperSize PaperSize {
			get { return this._PaperSize; }
		}

		public virtual RectangleF PrintableArea {
			get { return this._PrintableArea; }
		}

		public virtual SizeF MeasureString(string text, Font font) {
			FontMetrics metrics = GetFontMetrics(font);
			if (metrics != null) {
				// Sizes are keyed by the exact text, so another string, even a prefix of a
				// recorded one, misses.
				object ob = metrics.measuredString[text];
				if (ob != null) {
					return (SizeF) ob;
				}
			}
			// Rough guess when nothing was recorded: two units per character wide and 10 high,
			// e.g. "ABCDE" gives 10 x 10.
			return new SizeF(text.Length*2, 10);
		}

		public virtual float GetHeight(Font font) {
			FontMetrics metrics = GetFontMetrics(font);
			if (metrics != null) return metrics.height;
			return font.GetHeight();
		}

		/// <summary>
		/// For a null size all three values are "paper_size_null", which LoadFromFile skips for the
		/// "PaperSize" prefix.
		/// </summary>
		private void SavePaperSize(TextWriter writer, string prefix, PaperSize ps) {
			if (ps == null) {
				writer.WriteLine("{0}.PaperName={1}", prefix, "paper_size_null");
				writer.WriteLine("{0}.Width={1}", prefix, "paper_size_null");
				writer.WriteLine("{0}.Height={1}", prefix, "paper_size_null");
			}
			else {
				writer.WriteLine("{0}.PaperName={1}", prefix, ps.PaperName);
				writer.WriteLine("{0}.Width={1}", prefix, ps.Width);
				writer.WriteLine("{0}.Height={1}", prefix, ps.Height);
			}
		}

		/// <summary>
		/// Layout is the flag, the four printable-area edges, the current paper size, then each
		/// variant after a "--" line, then each font block, with a blank line after each block; the
		/// blank line after a variant is what ends LoadPaperSize's loop.
		/// </summary>
		public void SaveToText(TextWriter writer) {
			writer.WriteLine("IsRealPrinter={0}", this._IsRealPrinter);

			writer.WriteLine("");
			writer.WriteLine("PrintableArea.Left={0}", this._PrintableArea.Left);
			writer.WriteLine("PrintableArea.Top={0}", this._PrintableArea.Top);
			writer.WriteLine("PrintableArea.Right={0}", this._PrintableArea.Right);
			writer.WriteLine("PrintableArea.Bottom={0}", this._PrintableArea.Bottom);
			writer.WriteLine("");

			this.SavePaperSize(writer, "PaperSize", this._PaperSize);
			writer.WriteLine("");
			foreach (PaperSize ps in this._PaperSizes) {
				writer.WriteLine("--");
				this.SavePaperSize(writer, "PaperSizeVariant", ps);
				writer.WriteLine("");
			}
			foreach (FontMetrics fm in this.FontsMetrics) {
				fm.SaveToText(writer);
				writer.WriteLine("");
			}
		}

		public void SaveToFile(string filename) {
			// Overwrites any existing file and uses the system default encoding, matching what
			// LoadFromFile reads with.
			using (StreamWriter writer = new StreamWriter(filename, false, Encoding.Default)) {
				this.SaveToText(writer);
			}
		}

		/// <summary>
		/// Splits at the first '=', so the value may itself contain '='; e.g. "PaperSize.Width=827"
		/// gives "PaperSize.Width" and "827". Without '=' it returns false and leaves both ref
		/// strings unchanged.
		/// </summary>
		internal static bool SeparateParam(string line, ref string par_name, ref string par_value) {
			int pos = line.IndexOf("=");
			if (pos == -1) return false;
			par_name = line.Substring(0, pos);
			par_value = line.Substring(pos + 1);
			return true;
		}

		private void LoadFontmetrics(string name, StreamReader reader) {
			// FontMetrics.Load reads the following lines from the same reader, so LoadFromFile's
			// loop resumes after the font block.
			FontMetrics fm = FontMetrics.Load(name, reader);
			this.FontsMetrics.Add(fm);
		}

		/// <summary>
		/// Reads one variant after a "--" marker; a missing key leaves the name "" and the width or
		/// height 0, and int.Parse throws on a non-numeric value.
		/// </summary>
		private PaperSize LoadPaperSize(StreamReader reader) {
			string line;
			string par_name = "";
			string par_value = "";
			string paperName = "";
			int width = 0;
			int height = 0;
			// Stops at the first blank line so that the next "--" or font block is handled by
			// LoadFromFile's loop.
			while (((line = reader.ReadLine()) != null) && (line.Trim() != "")) {
				if (SeparateParam(line, ref par_name, ref par_value)) {
					switch (par_name) {
						case "PaperSizeVariant.PaperName":
							paperName = par_value;
							break;
						case "PaperSizeVariant.Width":
							width = int.Parse(par_value);
							break;
						case "PaperSizeVariant.Height":
							height = int.Parse(par_value);
							break;
					}
				}
			}
			return new PaperSize(paperName, width, height);
		}

		/// <summary>
		/// Unknown keys are ignored and a repeated key overrides the earlier one; a line without
		/// '=' matters only when it is exactly "--".
		/// </summary>
		public void LoadFromFile(string filename) {
			using (StreamReader reader = new StreamReader(filename, System.Text.Encoding.Default)) {
				String line;
				string par_name = "";
				string par_value = "";
				float left = 0, right = 0, top = 0, bottom = 0;
				string paperName = "";
				int width = 0;
				int height = 0;
				while ((line = reader.ReadLine()) != null) {
					if (line.Trim() == "") continue;
					if (SeparateParam(line, ref par_name, ref par_value)) {
						switch (par_name) {
							case "IsRealPrinter":
								// Only the exact text "True", as bool formatting writes it, sets
								// the flag.
								this._IsRealPrinter = (par_value == "True");
								break;
							case "PrintableArea.Left":
								left = float.Parse(par_value);
								break;
							case "PrintableArea.Top":
								top = float.Parse(par_value);
								break;
							case "PrintableArea.Right":
								right = float.Parse(par_value);
								break;
							case "PrintableArea.Bottom":
								bottom = float.Parse(par_value);
								break;
							case "PaperSize.PaperName":
								paperName = par_value;
								break;
							case "PaperSize.Width":
								// Skipping "paper_size_null" keeps the width at 0 instead of
								// failing in int.Parse.
								if (par_value != "paper_size_null") width = int.Parse(par_value);
								break;
							case "PaperSize.Height":
								if (par_value != "paper_size_null") height = int.Parse(par_value);
								break;
							case "Font.Name":
								LoadFontmetrics(par_value, reader);
								break;
						}
					}
					else {
						if (line == "--") {
							this._PaperSizes.Add(LoadPaperSize(reader));
						}
					}
				}
				// Converts the saved edges back to a size, e.g. Left 0.25 and Right 8.25 give a
				// width of 8.
				this._PrintableArea = new RectangleF(left, top, right - left, bottom - top);

				// An empty name or a saved null paper size ("paper_size_null") leaves _PaperSize
				// unset.
				if (paperName != "" && paperName != "paper_size_null") {
					this._PaperSize = new PaperSize(paperName, width, height);
				}
			}
		}
	}
}
