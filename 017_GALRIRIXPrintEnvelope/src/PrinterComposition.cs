/*
 * Combines one parameter driver with any number of output drivers. Size, measurement and paper
 * queries go to the single IPrinterParams given to the constructor or SetParams. Every drawing,
 * transform and clip call is repeated on each element of the public outputs list, in list order.
 * Callers add and remove outputs directly, so one page can be drawn to several targets at once.
 * With an empty list the drawing calls do nothing. After the default constructor, the parameter
 * members throw NullReferenceException until SetParams runs.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Collections;
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary> Драйвер принтера, составленный из нескольких драйверов </summary>
	public class PrinterComposition : IPrinter, IPrinterParams, IPrinterOutput
	{
		/// <summary>
		/// Shared by all instances; used here only to log a failed image brightening in DrawImage.
		/// </summary>
		protected static ILog log = LogManager.GetLogger(typeof(PrinterComposition));
				
		public PrinterComposition() { }
		public PrinterComposition(IPrinterParams pp) { SetParams(pp); }

		#region Методы доступа (открытые)

		/// <summary> Установить параметрический драйвер принтера </summary>
		public void SetParams(IPrinterParams pp) { this.pp = pp; }

		#endregion

		#region Реализация интерфейса IPrinterParams

		public bool IsRealPrinter { get { return pp.IsRealPrinter; }}
		public IEnumerable PaperSizes { get { return pp.PaperSizes; }}
		public PaperSize PaperSize { get { return pp.PaperSize; }}
		public RectangleF PrintableArea { get { return pp.PrintableArea; }}
		public SizeF MeasureString(string text, Font font) { return pp.MeasureString(text, font); }
		public float GetHeight(Font font){ return pp.GetHeight(font); }
		#endregion

		#region Реализация интерфейса IPrinterOutput

		public  Point RenderingOrigin { set { foreach(IPrinterOutput opp in outputs) opp.RenderingOrigin = value; }}

		public void ResetTransform() { foreach(IPrinterOutput opp in outputs) opp.ResetTransform(); }
		public object SaveGraphicState() 
		{
			object[] x = new object[outputs.Count];
			int i = 0;
			// Stores one saved state per output, at that output's position in the list.
			// RestoreGraphicState matches states by the same position, so the list must not change
			// between save and restore.
			foreach(IPrinterOutput opp in outputs) x[i++] = opp.SaveGraphicState();
			return x;
		}
		public void RestoreGraphicState(object ostate) 
		{
			object[] x = (object[])ostate;
			int i = 0;
			foreach(IPrinterOutput opp in outputs) opp.RestoreGraphicState(x[i++]);
		}

		public void DrawLine(Pen pen, float x1, float y1, float x2, float y2)
		{
			foreach(IPrinterOutput opp in outputs) opp.DrawLine(pen, x1, y1, x2, y2);
		}

		public void DrawLine(Pen pen, PointF pt1, PointF pt2)
		{
			foreach(IPrinterOutput opp in outputs) opp.DrawLine(pen, pt1, pt2);
		}

		public void DrawString(String s, Font font, Brush brush, float x, float y, StringFormat format)
		{
			foreach(IPrinterOutput opp in outputs) opp.DrawString(s, font, brush, x, y, format);
		}

		public void DrawString(String s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format)
		{
			foreach(IPrinterOutput opp in outputs) opp.DrawString(s, font, brush, layoutRectangle, format);
		}

		public void DrawRectangle(Pen pen, float x, float y, float width, float height)
		{
			foreach(IPrinterOutput opp in outputs) opp.DrawRectangle(pen, x, y, width, height);
		}

		public void FillRectangle(Brush brush, float x, float y, float width, float height)
		{
			foreach(IPrinterOutput opp in outputs) opp.FillRectangle(brush, x, y, width, height);
		}

		public void FillEllipse(Brush brush, float x, float y, float width, float height)
		{
			foreach(IPrinterOutput opp in outputs) opp.FillEllipse(brush, x, y, width, height);
		}

		public void DrawImage(System.Drawing.Image image, float x, float y, float width, float height, bool Clarified)
		{
			if(Clarified)
			{
				try
				{
					// Changes the caller's image in place with gamma 0.25 before drawing; on
					// failure the image is drawn as it is.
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
			// Passing false keeps each output from applying the gamma again to the image already
			// brightened above.
			foreach(IPrinterOutput opp in outputs) opp.DrawImage(image, x, y, width, height, false);
		}

		public void TranslateTransform(float dx, float dy) { foreach(IPrinterOutput opp in outputs) opp.TranslateTransform(dx,dy); }
		public void ScaleTransform(float sx, float sy) { foreach(IPrinterOutput opp in outputs) opp.ScaleTransform(sx,sy); }
		/// <summary>
		/// These stay separate calls because in GraphicsPrinterOutput RotateTransform appends the
		/// rotation after the current transform, while RotateTransformNotAppend prepends it.
		/// </summary>
		public void RotateTransform(float angle) { foreach(IPrinterOutput opp in outputs) opp.RotateTransform(angle); }
		public void RotateTransformNotAppend(float angle) { foreach(IPrinterOutput opp in outputs) opp.RotateTransformNotAppend(angle); }

		public void Echo(string txt) { foreach(IPrinterOutput opp in outputs) opp.Echo(txt); }

		public void DrawPolygon(Pen pen,PointF[] points) { foreach(IPrinterOutput opp in outputs) opp.DrawPolygon(pen,points); }

		public Region Clip {set{ foreach(IPrinterOutput opp in outputs) opp.Clip = value; }
			// Returns the clip of the first GraphicsPrinterOutput in the list, which includes
			// PrinterOutToImage, or null when there is none; the setter instead assigns the clip
			// to every output.
			get {
				foreach(IPrinterOutput opp in outputs) if(opp is GraphicsPrinterOutput)
				return opp.Clip;
				return null;
			}
		}
		public void ResetClip() {foreach(IPrinterOutput opp in outputs) opp.ResetClip(); }

		#endregion

		#region Данные
		/// <summary> Драйвер параметров принтера связанного с этим драйвером </summary>
		private IPrinterParams pp = null;
		/// <summary>
		/// The foreach loops cast each element to IPrinterOutput, so any other object in the list
		/// makes those calls throw InvalidCastException.
		/// </summary>
		public ArrayList outputs = new ArrayList();
		#endregion
	}
}
