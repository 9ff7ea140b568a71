/*
 * Implements the printer output interface by writing each drawing call as a readable text record
 * instead of drawing it. PrinterOutToText formats the records into a writer supplied by its
 * subclasses. PrinterOutToTextFile streams them to a file that Dispose closes, while
 * PrinterOutLogger buffers them in memory and empties the buffer each time it saves. Clipping and
 * the rendering origin are accepted but not recorded, and saved graphic state is returned as null.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text;

namespace GALRIRIX.PrintEnvelope {
	/// <summary>
	/// Вывод в текстовый файл
	/// </summary>
	public abstract class PrinterOutToText : IPrinterOutput {
		/// <summary>
		/// Each subclass assigns this in its constructor; the drawing methods write to it, so it
		/// must be set before any call.
		/// </summary>
		protected TextWriter writer;
		public Point RenderingOrigin {
			set { }
		}
		/// <summary>
		/// The returned null is the state token; RestoreGraphicState ignores its argument and only
		/// records the call.
		/// </summary>
		public object SaveGraphicState() {
			writer.Write("SaveGraphicState\r\n");
			return null;
		}
		public void RestoreGraphicState(object state) {
			writer.Write("RestoreGraphicState\r\n");
		}
		public void ResetTransform() {
			writer.Write("ResetTransform\r\n");
		}
		/// <summary>
		/// Argument {6} is a four-space indent; each coordinate gets its own line, with ',' inside
		/// a point and ';' after it.
		/// </summary>
		public void DrawLine(Pen pen, float x1, float y1, float x2, float y2) {
			writer.Write(string.Format(
				"Линия\r\n  Координаты:\r\n{6}{0},\r\n{6}{1};\r\n{6}{2},\r\n{6}{3};\r\n  Цвет: {4}\r\n  Ширина: {5}\r\n",
				x1, y1, x2, y2, pen.Color.Name, pen.Width, "    "));
		}
		public void DrawLine(Pen pen, PointF pt1, PointF pt2) {
			writer.Write(string.Format(
				"Линия\r\n  Координаты:\r\n{6}{0},\r\n{6}{1};\r\n{6}{2},\r\n{6}{3};\r\n  Цвет: {4}\r\n  Ширина: {5}\r\n",
				pt1.X, pt1.Y, pt2.X, pt2.Y, pen.Color.Name, pen.Width, "    "));
		}
		/// <summary>
		/// Brush and format are not recorded, only the position, text, font size and font name.
		/// </summary>
		public void DrawString(string s, System.Drawing.Font font, System.Drawing.Brush brush, float x, float y, StringFormat format) {
			writer.Write(string.Format(
				"Строка\r\n  Координаты:\r\n{3}{0},\r\n{3}{1}\r\n  Текст: {2}\r\n  Размер шрифта:{4}\r\n  Имя шрифта:{5}\r\n",
				x, y, s, "    ", font.Size, font.Name));
		}
		/// <summary>
		/// Only the top-left corner of the layout rectangle is recorded, not its size.
		/// </summary>
		public void DrawString(string s, System.Drawing.Font font, System.Drawing.Brush brush, System.Drawing.RectangleF layoutRectangle, System.Drawing.StringFormat format) {
			writer.Write(string.Format(
				"Строка\r\n  Координаты:\r\n{3}{0},\r\n{3}{1}\r\n  Текст: {2}\r\n  Размер шрифта:{4}\r\n  Имя шрифта:{5}\r\n",
				layoutRectangle.X, layoutRectangle.Y, s, "    ", font.Size, font.Name));
		}
		public void DrawRectangle(System.Drawing.Pen pen, float x, float y, float width, float height) {
			writer.Write(string.Format(
				"Прямоугольник\r\n  Координаты:\r\n{5}{0},\r\n{5}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n  Толщина линии: {4}\r\n",
				x, y, width, height, pen.Width, "    "));
		}
		public void FillRectangle(Brush brush, float x, float y, float width, float height) {
			writer.Write(string.Format(
				"ЗалитыйПрямоугольник\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n",
				x, y, width, height, "    "));
		}
		public void FillEllipse(Brush brush, float x, float y, float width, float height) {
			writer.Write(string.Format(
				"ЗалитыйЭлипс\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n",
				x, y, width, height, "    "));
		}
		/// <summary>
		/// Only the placement is recorded; the image content and the Clarified flag are not.
		/// </summary>
		public void DrawImage(Image image, float x, float y, float width, float height, bool Clarified) {
			writer.Write(string.Format(
				"Изображение\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n",
				x, y, width, height, "    "));
		}
		public void TranslateTransform(float dx, float dy) {
			writer.Write(string.Format("TranslateTransform {0}, {1}\r\n", dx, dy));
		}
		public void ScaleTransform(float sx, float sy) {
			writer.Write(string.Format("ScaleTransform {0}, {1}\r\n", sx, sy));
		}
		public void RotateTransform(float angle) {
			writer.Write(string.Format("RotateTransform {0}\r\n", angle));
		}
		public void RotateTransformNotAppend(float angle) {
			writer.Write(string.Format("RotateTransformNotAppend {0}\r\n", angle));
		}
		public void Echo(string txt) {
			writer.Write(string.Format("{0}\r\n", txt));
		}
		public void DrawPolygon(Pen pen, PointF[] points) {
			writer.Write(string.Format("Полигон\r\n  Координаты\r\n"));
			// Each point is written on its own line as X and Y separated by a space.
			foreach (PointF p in points) {
				writer.Write(string.Format("    {0} {1}\r\n", p.X, p.Y));
			}
			writer.Write(string.Format("  Цвет: {0}\r\n  Ширина: {1}\r\n", pen.Color.Name, pen.Width));
		}
		/// <summary>
		/// The getter returns null and the setter discards its value, so clipping never reaches the
		/// log.
		/// </summary>
		public Region Clip {
			get {
				return null;
			}
			set {
			}
		}
		public void ResetClip() {
		}
	}

	public class PrinterOutToTextFile : PrinterOutToText, IDisposable {
		/// <summary>
		/// The cast holds because SetFileName, the only assignment in this class, creates a
		/// StreamWriter.
		/// </summary>
		public void Dispose() {
			if (this.writer != null) {
				StreamWriter sw = (StreamWriter) this.writer;
				sw.Close();
			}
		}

		public PrinterOutToTextFile(string fileName) {
			this.SetFileName(fileName);
		}

		private void SetFileName(string fileName) {
			// Replaces any existing file and writes in the system default encoding.
			this.writer = new StreamWriter(fileName, false, System.Text.Encoding.Default);
		}
	}

	public class PrinterOutLogger : PrinterOutToText {
		public PrinterOutLogger() {
			this.writer = new StringWriter();
		}

		/// <summary>
		/// Copies the buffered text out and then truncates the StringBuilder, so each call appears
		/// in only one saved log and the next save holds only later calls.
		/// </summary>
		public void SaveLog(TextWriter awriter) {
			this.writer.Flush();
			awriter.Write(this.writer.ToString());
			StringWriter sw = (StringWriter) this.writer;
			sw.GetStringBuilder().Length = 0;
		}

		public void SaveLog() {
			if (this.writer != null) {
				Uri uri = new Uri(Assembly.GetExecutingAssembly().CodeBase);
				String path = uri.LocalPath;

				// The file sits beside the executing assembly as its path plus ".po.txt" and is
				// replaced on each save.
				using (StreamWriter fw = new StreamWriter(path + ".po.txt", false, System.Text.Encoding.Default)) {
					this.SaveLog(fw);
				}
			}
		}
	}
}
