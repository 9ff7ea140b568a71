/*
 * PrinterParamsSniffer wraps another IPrinterParams, forwards each query to it and copies every
 * answer into the inherited ConstPrinterParams fields, so the answers can be saved with
 * SaveToText. RealGraphicPrinter builds a composition that outputs through a
 * GraphicsPrinterOutput. When log.IsDebugEnabled or Debug is set, it puts the sniffer between the
 * composition and the GraphicsPrinterParams and adds a PrinterOutLogger as a second output.
 * SetGraphics binds a Graphics to both the output and the parameters, and SaveLog writes the
 * recorded parameters followed by the logged drawing calls.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;

namespace GALRIRIX.PrintEnvelope {
	public class PrinterParamsSniffer : ConstPrinterParams {
		private IPrinterParams printerParams;
		public PrinterParamsSniffer(IPrinterParams o) {
			this.printerParams = o;
		}

		public override bool IsRealPrinter {
			get {
				bool h = this.printerParams.IsRealPrinter;
				this._IsRealPrinter = h;
				return h;
			}
		}

		/// <summary>
		/// Replaces the recorded list with the current contents but returns the wrapped collection
		/// itself, not the copy.
		/// </summary>
		public override IEnumerable PaperSizes {
			get {
				IEnumerable coll = this.printerParams.PaperSizes;
				this._PaperSizes.Clear();
				if (coll != null) {
					foreach (PaperSize ps in coll) {
						this._PaperSizes.Add(ps);
					}
				}
				return coll;
			}
		}

		public override PaperSize PaperSize {
			get {
				PaperSize ps = this.printerParams.PaperSize;
				this._PaperSize = ps;
				return ps;
			}
		}

		public override RectangleF PrintableArea {
			get {
				RectangleF r = this.printerParams.PrintableArea;
				this._PrintableArea = r;
				return r;
			}
		}

		/// <summary>
		/// Hides the base lookup and adds an empty entry on the first query for a font, so each
		/// queried font gets a block to record into.
		/// </summary>
		internal new FontMetrics GetFontMetrics(Font font) {
			FontMetrics fm = base.GetFontMetrics(font);
			if (fm == null) {
				fm = new FontMetrics(font);
				this.FontsMetrics.Add(fm);
			}
			return fm;
		}

		public override SizeF MeasureString(string text, Font font) {
			SizeF r = this.printerParams.MeasureString(text, font);
			FontMetrics fm = this.GetFontMetrics(font);
			// A second measurement of the same text overwrites the earlier one.
			fm.measuredString[text] = r;
			return r;
		}

		public override float GetHeight(Font font) {
			float h = this.printerParams.GetHeight(font);
			FontMetrics fm = this.GetFontMetrics(font);
			fm.height = h;
			return h;
		}
	}

	public class RealGraphicPrinter : PrinterComposition {
		public IPrinterParams printerParams;
		public PrinterParamsSniffer Sniffer;

		public GraphicsPrinterOutput PrinterOutput = new GraphicsPrinterOutput();
		public GraphicsPrinterParams PrinterParams = new GraphicsPrinterParams();
		public PrinterOutLogger PrinterLogger = new PrinterOutLogger();
		public static bool Debug;
		public static bool PrintLogIsEnabled {
			get { return log.IsDebugEnabled || Debug; }
		}

		public RealGraphicPrinter() {
			// Without logging the composition queries GraphicsPrinterParams directly; otherwise
			// Init swaps in the sniffer, which is why SetParams comes after it.
			if (PrintLogIsEnabled == false) {
				printerParams = this.PrinterParams;
			}
			else {
				this.Init();
			}
			this.SetParams(printerParams);
			this.outputs.Add(this.PrinterOutput);
		}

		private void Init() {
			// Creates the sniffer at most once, and only while logging is enabled.
			if (this.Sniffer != null) return;
			if (false == PrintLogIsEnabled) {
				return;
			}
			this.Sniffer = new PrinterParamsSniffer(this.PrinterParams);
			this.printerParams = this.Sniffer;
			this.outputs.Add(this.PrinterLogger);
		}

		public void SaveLog(TextWriter writer) {
			this.Init();
			if (this.Sniffer == null) return;
			writer.WriteLine("------------- Параметры принтера:");
			this.Sniffer.SaveToText(writer);
			writer.WriteLine("------------- Вывод на принтер:");
			this.PrinterLogger.SaveLog(writer);
		}

		public void SaveLog() {
			this.Init();
			if (this.Sniffer == null) return;

			// The log files are named after the executing assembly's local path, here with
			// ".pp.txt"; PrinterOutLogger adds ".po.txt" to the same path.
			Uri uri = new Uri(Assembly.GetExecutingAssembly().CodeBase);
			String path = uri.LocalPath;

			this.Sniffer.SaveToFile(path + ".pp.txt");
			this.PrinterLogger.SaveLog();
		}

		public void SetGraphics(Graphics g) {
			this.PrinterOutput.SetGraphics(g);
			this.PrinterParams.SetGraphics(g);
			if (Sniffer != null) {
				// Discards paper sizes and font metrics recorded against the previous Graphics, so
				// the snapshot holds only font and paper data queried after this call.
				Sniffer.Clear();
			}
		}
	}
}
