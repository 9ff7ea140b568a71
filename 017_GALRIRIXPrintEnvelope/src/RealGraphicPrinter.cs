using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Collections;
using System.Drawing.Imaging;
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Для печати через объект System.Drawing.Graphics
	/// </summary>
	public class GraphicsPrinterOutput: IPrinterOutput
	{
		#region Данные

		protected static ILog log = LogManager.GetLogger(typeof(GraphicsPrinterOutput));
		/// <summary> Графический контекст принтера </summary>
		protected Graphics graphics = null;
		#endregion

		public void SetGraphics(Graphics g)
		{
			graphics = g;
			// All drawing coordinates on this output are in millimetres.
			g.PageUnit = GraphicsUnit.Millimeter;
		}

		public object SaveGraphicState() 
		{
			return graphics.Save();
		}
		public void RestoreGraphicState(object ostate) 
		{
			graphics.Restore((GraphicsState)ostate); 
		}

		public void TranslateTransform(float dx, float dy) 
		{
			graphics.TranslateTransform(dx,dy); 
		}
		public void ScaleTransform(float sx, float sy) 
		{
			graphics.ScaleTransform(sx,sy); 
		}

		public void RotateTransformNotAppend(float angle) { graphics.RotateTransform(angle); }
		public void RotateTransform(float angle) 
		{
			// Append applies the rotation after the existing transform; RotateTransformNotAppend
			// uses the default Prepend order.
			graphics.RotateTransform(angle,System.Drawing.Drawing2D.MatrixOrder.Append); 
		}

		public void ResetTransform() { graphics.ResetTransform(); }

		public  Point RenderingOrigin { set { graphics.RenderingOrigin = value; }}

		public void DrawLine(Pen pen, float x1, float y1, float x2, float y2)
		{
			this.graphics.DrawLine(pen, x1, y1, x2, y2);
		}

		public void DrawLine(Pen pen, PointF pt1, PointF pt2)
		{
			this.graphics.DrawLine(pen, pt1, pt2);
		}

		public void DrawString(String s, Font font, Brush brush, float x, float y, StringFormat format)
		{
			this.graphics.DrawString(s, font, brush, x, y, format);
		}

		public void DrawString(String s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format)
		{
			this.graphics.DrawString(s, font, brush, layoutRectangle, format);
		}

		public void DrawRectangle(Pen pen, float x, float y, float width, float height)
		{
			this.graphics.DrawRectangle(pen, x, y, width, height);
		}
		public void FillRectangle(Brush pen, float x, float y, float width, float height)
		{
			this.graphics.FillRectangle(pen, x, y, width, height);
		}


		public void FillEllipse(Brush pen, float x, float y, float width, float height)
		{
			this.graphics.FillEllipse(pen, x, y, width, height);
		}
		public void DrawImage(System.Drawing.Image image, float x, float y, float width, float height, bool Clarified)
		{
			if(Clarified)
			{
				try
				{
					Graphics imgGraphic = Graphics.FromImage(image);
					System.Drawing.Imaging.ImageAttributes _imageAttr = new System.Drawing.Imaging.ImageAttributes();					
					_imageAttr.SetGamma(0.25F);
					imgGraphic.DrawImage(image, new Rectangle(Point.Empty, image.Size), 0,0,image.Width,image.Height, GraphicsUnit.Pixel, _imageAttr);
				}
				catch(Exception exc)
				{
					log.Error(exc);
				}
			}
			this.graphics.DrawImage(image, x, y, width, height);
		}
		public void Echo(string txt) { }

		public void DrawPolygon(Pen pen,PointF[] points) { graphics.DrawPolygon(pen,points); }
		
		public Region Clip {set{graphics.Clip = value;} get{return graphics.Clip;}}
		public void ResetClip() {graphics.ResetClip();}

	}//class GraphicsPrinterOutput

	/// <summary>
	/// Параметры принтера для печати с использованием объекта Graphics
	/// </summary>
	public class GraphicsPrinterParams : IPrinterParams
	{
		#region Данные
		/// <summary> Графический контекст принтера </summary>
		protected Graphics graphics = null;
		private bool _IsRealPrinter = true;
		ArrayList _PaperSizes = new ArrayList();
		PaperSize _PaperSize = null;
		#endregion

		public void SetGraphics(Graphics g) { graphics = g; }

		public bool IsRealPrinter { set { _IsRealPrinter = value; } get { return _IsRealPrinter; }}
		/// <summary>
		/// The setter adds to the list and never clears it, so every assignment accumulates
		/// entries.
		/// </summary>
		public IEnumerable PaperSizes { set { foreach(PaperSize e in value) _PaperSizes.Add(e);} get { return _PaperSizes; }}
		public PaperSize PaperSize { set { _PaperSize = value;} get { return _PaperSize; }}
		public RectangleF PrintableArea { get { return PrintHelperInAdd.GetPrintableArea(graphics); } }
		public float GetHeight(Font font) { return (float)(font.GetHeight(graphics)); }
		public SizeF MeasureString(String text, Font font) { return graphics.MeasureString(text, font); }
	}//class GraphicsPrinterParams


	/// <summary>
	/// Вывод изображения в файл Jpg или Emf
	/// </summary>
	public class PrinterOutToImage : GraphicsPrinterOutput, IDisposable
	{
		#region Константы
		/// <summary>
		/// Коэффициент для перевода миллиметров в пиксели на 100dpi
		/// </summary>
		public const double PixelOnMillimetr = 3.8;
		#endregion
		
		#region Импорт
		[System.Runtime.InteropServices.DllImport("gdi32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
		public static extern IntPtr DeleteObject(IntPtr hObject);
		#endregion

		#region Открытые методы

		/// <summary>
		/// Привести сотые доли дюйма логического разрешения драйвера к доле миллиметра
		/// </summary>
		/// <param name="hundredths_of_an_inch">
		/// Долей дюйма (нормально не бывает больше 12)
		/// </param>
		/// <returns>1 дюйм = 25.4 мм</returns>
		static public float HundredthsOfAnInchToMillimetr(double hundredths_of_an_inch)
		{			
			// One hundredth of an inch is 0.254 mm, for example 827 gives about 210 mm.
			return (float)(hundredths_of_an_inch*0.254);
		}

		/// <summary>
		/// Привести миллиметры к сотым долям дюйма логического разрешения
		/// </summary>
		/// <param name="millimeters">Миллиметры</param>
		/// <returns>1 дюйм = 25.4 мм</returns>
		static double MillimetersToHundredthsOfAnInch(double millimeters)
		{
			return millimeters/0.254;
		}

		/// <summary>Привести дюймы к миллиметрам</summary>
		/// <param name="inch">Дюймы</param>
		/// <returns>1 дюйм = 25.4 мм</returns>
		static public double InchToMillimetr(double inch)
		{
			return inch*25.4;
		}
		#endregion

		/// <summary>
		/// Привести сотые доли дюйма логического разрешения к пикселам
		/// </summary>
		/// <param name="hundredths_of_an_inch">Сотые доли дюйма</param>
		/// <returns> PixelOnMillimetr пиксел = 1 мм</returns>
		int HundredthsOfAnInchToPixels(double hundredths_of_an_inch)
		{
			return (int)(hundredths_of_an_inch*0.254*PixelOnMillimetr);
		}

		/// <summary>
		/// Привести дюймы логического разрешения к пикселам для
		/// дисплея при 100%
		/// </summary>
		/// <param name="inch">Дюймы</param>
		/// <returns> PixelOnMillimetr пиксел = 1 мм</returns>
		int InchToPixels(double inch)
		{
			return (int) (inch*25.4*PixelOnMillimetr);
		}

		private Image img;
		string _FILENAME;
		IPrinterParams _pp;
		/// <summary>
		/// Конструктор
		/// </summary>
		/// <param name="p">Параметры драйвера</param>
		public PrinterOutToImage(IPrinterParams p, string fname): base() 
		{
			_pp = p;
			_FILENAME = fname;
			PaperSize ps = p.PaperSize;
			RectangleF pa = _pp.PrintableArea;
			// The printable area is treated as inches here; for example 5.83 x 8.27 gives 563 x
			// 798 pixels.
			int w = InchToPixels(pa.Width);
			int h = InchToPixels(pa.Height);
			using(Bitmap bmp = new Bitmap(w,h))
			{
				// Copied through an HBITMAP and freed at once so the image no longer depends on
				// the temporary Bitmap.
				IntPtr hbmp = bmp.GetHbitmap();
				try
				{
					img = Image.FromHbitmap(hbmp);
				}
				finally
				{
					DeleteObject(hbmp);
				}
			}
			graphics = Graphics.FromImage(img);
			graphics.PageUnit = GraphicsUnit.Millimeter;
			// Cleared to white so the parts of the page left undrawn appear blank in the saved
			// picture.
			graphics.Clear(Color.FromArgb(0xFF, 0xFF, 0xFF));
		}

		static public PaperSize GetNearestStandardPaper(PaperSize ps)
		{
			double w = HundredthsOfAnInchToMillimetr(ps.Width);
			double h = HundredthsOfAnInchToMillimetr(ps.Height);
			double bw, bh;
			// Height and width are passed swapped, so the matched page is in the other
			// orientation.
			GetSizeOfPageForPrintableArea(h, w, out bw, out bh);
			double w1 = bw / PixelOnMillimetr; // миллиметры
			double h1 = bh / PixelOnMillimetr; // миллиметры
			int x = (int)MillimetersToHundredthsOfAnInch(w1);
			int y = (int)MillimetersToHundredthsOfAnInch(h1);
			return new PaperSize("AX", x, y);
		}

		/// <summary>
		/// получить размер принтуемой области в миллиметрах и 
		/// что бы внутрь помещался оригинал
		/// </summary>
		/// <param name="width"> ширина принтуемой области из драйвера принтера</param>
		/// <param name="height"> высота принтуемойобласти из драйвера принтера</param>
		/// <param name="iwidth"> ширина принтуемой области для картинки</param>
		/// <param name="iheight"> высота принтуемой области для картинки</param>
		static public void GetSizeOfPageForPrintableArea(double width, double height, out double iwidth, out double iheight)
		{
            // Starts at 148 x 210 mm and grows one paper size per step by swapping sides and
            // doubling, for example 148x210, 210x296, 296x420, for at most six steps until both
            // sides exceed the area.
            iwidth = 148;
			iheight = 210;
            for(int i = 0; i < 6; i++)
			{
				if((iwidth > height) && (iheight > width))
					break;
				double b = iwidth;
				iwidth = iheight;
				iheight = b*2;
			}
			// The result is in pixels rather than millimetres, and is truncated to whole pixels.
			iwidth = (int)(iwidth*PixelOnMillimetr);
			iheight = (int)(iheight*PixelOnMillimetr);
		}

		/// <summary>
		/// сохраняем во временном каталоге и рисуем в выбранном порядке
		/// </summary>
		public void Dispose()
		{
			log.Debug("PrinterOutToImage.Dispose {");

			Settings s = Settings.GetInstance();
			EnvelopeMetrics m = Factory.Metrics(s.AEnvelopeSize);
			PaperSize ps = m.PaperSize;
			RectangleF pa = _pp.PrintableArea;
			float x = (float)InchToMillimetr(pa.Left);
			float y = (float)InchToMillimetr(pa.Top);
			float w = (float)InchToMillimetr(pa.Width);
			float h = (float)InchToMillimetr(pa.Height);
			double psw = HundredthsOfAnInchToMillimetr(ps.Width);
			double psh = HundredthsOfAnInchToMillimetr(ps.Height);
			// размеры прямоугольника для записи
			double w1, h1;
			// If the printable area fits the form's paper turned sideways, the picture uses the
			// paper size; otherwise a larger paper size is picked and the outer frame is drawn in
			// red.
			if((w < psh) && (h < psw))
			{
				w1 = HundredthsOfAnInchToPixels(ps.Height);
				h1 = HundredthsOfAnInchToPixels(ps.Width);
			}
			else
			{
				// Out arguments are swapped so the height comes into h1 and the width into w1.
				GetSizeOfPageForPrintableArea(w, h, out h1, out w1);
				using(Pen p = new Pen(System.Drawing.Brushes.Red, (float)0.1))
				{
					graphics.DrawRectangle(p, 0, 0, (float)psh, (float)psw); // внешняя рамка
				}
			}
			graphics.Dispose();
			log.Debug("PrinterOutToImage.Dispose 0");

			using(Bitmap rebmp = new Bitmap((int) w1, (int)h1))
			{
				IntPtr ptr = rebmp.GetHbitmap();
				try
				{
					using(Image img = Image.FromHbitmap(ptr))
					{
						log.Debug("PrinterOutToImage.Dispose 1");
						// перенос на изображение для записи на диск
						using(Graphics g = Graphics.FromImage(img))
						{
							log.Debug("PrinterOutToImage.Dispose 2");
							g.PageUnit = GraphicsUnit.Millimeter;
							// Grey background shows where the printable area lies on the page.
							g.Clear(Color.FromArgb(0xE6, 0xE6, 0xE6));
							g.DrawImage(this.img, x, y, w, h);
							this.img.Dispose();
							log.Debug("PrinterOutToImage.Dispose 3");
						}
						log.Debug(string.Format("PrinterOutToImage.Dispose 4 \"{0}\"", _FILENAME));
						img.Save(_FILENAME, ImageFormat.Png);
						log.Debug("PrinterOutToImage.Dispose 5");
					}
				}
				finally
				{
					DeleteObject(ptr);
				}
			}
			log.Debug("PrinterOutToImage.Dispose }");
			// Disposes objects that are already disposed above; Dispose also writes the file, so
			// it must be called exactly once.
			this.img.Dispose();
			graphics.Dispose();
		}
	}//class PrinterOutToImage

	/// <summary>
	/// Реализация параметрического драйвера принтера для печати на одном принтере.
	/// </summary>
	public class HardCodePrinterParams : IPrinterParams
	{
		protected PaperSize paperSize;
		protected bool _IsRealPrinter = true;
		public HardCodePrinterParams() { }

		public void SetRealPrinter(bool rp) { _IsRealPrinter = rp; }
		public void SetPaperSize(PaperSize ps) { paperSize = ps; }

		#region Реализация IPrinterParams
		public bool IsRealPrinter { get { return _IsRealPrinter; }}
		public IEnumerable PaperSizes { get { return (new PrintDocument()).PrinterSettings.PaperSizes; }}
		public PaperSize PaperSize { get { return paperSize; }}
		public RectangleF PrintableArea { get { return new RectangleF(0,0,10,10); }}
		public SizeF MeasureString(string text, Font font) { return new SizeF(text.Length*2,10); }
		public float GetHeight(Font font){ return font.GetHeight(); }
		#endregion
	}//class HardCodePrinterParams
}//namespace GALRIRIX.PrintEnvelope
