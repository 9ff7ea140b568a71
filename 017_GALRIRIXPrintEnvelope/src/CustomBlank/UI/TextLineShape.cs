/*
 * Draws one text line of a blank field in the editor and turns mouse drags into moves or length
 * changes, working in millimetres from view.TransformPoint. X, Y and Length read and write the
 * underlying ITextLineLocation and then call view.Invalidate. A drag needs UpdateStartPoint on
 * mouse-down, with the caller setting Moving or Resizing, and then Update on each move. A
 * TextLineLocation's Select request is passed on to view.Select.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Линия поля в редакторе бланка: рисуется рамкой высотой в шрифт поля, двигается мышью,
	/// за правый край (узел) меняет длину. Координаты в миллиметрах.
	/// </summary>
	public class TextLineShape
	{
		/// <summary>
		/// Полуширина узла изменения длины, мм
		/// </summary>
		private const float NodeSize = 1.5f;

		private readonly View view;
		private readonly string caption;
		private readonly IFieldSpecification specification;
		private readonly ITextLineLocation textLocation;
		/// <summary>
		/// Position and geometry at drag start; each Update offsets from these, not from the
		/// previous move.
		/// </summary>
		private PointF startPoint;
		private PointF startLocation;
		private float startLength;

		public bool Moving;
		public bool Resizing;

		public TextLineShape(View view, string caption, IFieldSpecification specification, ITextLineLocation textLocation)
		{
			this.view = view;
			this.caption = caption;
			this.specification = specification;
			this.textLocation = textLocation;
			TextLineLocation selectable = textLocation as TextLineLocation;
			if (selectable != null)
				selectable.OnSelect += delegate { view.Select(this, false); };
		}

		public IFieldSpecification Specification { get { return specification; } }

		public ITextLineLocation TextLocation { get { return textLocation; } }

		public float X { get { return textLocation.X; } set { textLocation.X = value; view.Invalidate(); } }

		public float Y { get { return textLocation.Y; } set { textLocation.Y = value; view.Invalidate(); } }

		public float Length { get { return textLocation.Length; } set { textLocation.Length = value; view.Invalidate(); } }

		/// <summary>
		/// The frame height is the field's MaxFontHeight, so the hit area matches the drawn
		/// rectangle.
		/// </summary>
		private RectangleF Bounds { get { return new RectangleF(X, Y, Length, specification.MaxFontHeight); } }

		public bool Hit(Point p, PointF scale)
		{
			return Bounds.Contains(view.TransformPoint(p, scale));
		}

		public bool HitNode(Point p, PointF scale)
		{
			PointF mm = view.TransformPoint(p, scale);
			// With X=10 and Length=50, the pointer hits the node when its x lies between 58.5 and
			// 61.5 mm, anywhere over the frame height.
			return Math.Abs(mm.X - (X + Length)) <= NodeSize && mm.Y >= Y && mm.Y <= Y + specification.MaxFontHeight;
		}

		public void UpdateStartPoint(Point p, PointF scale)
		{
			startPoint = view.TransformPoint(p, scale);
			startLocation = new PointF(X, Y);
			startLength = Length;
		}

		public void Update(Point p, PointF scale)
		{
			PointF mm = view.TransformPoint(p, scale);
			if (Resizing)
				Length = Math.Max(NodeSize, startLength + mm.X - startPoint.X);
			else if (Moving)
			{
				X = startLocation.X + mm.X - startPoint.X;
				Y = startLocation.Y + mm.Y - startPoint.Y;
			}
		}

		public void Paint(Graphics g)
		{
			if (!textLocation.Enabled) return;
			Color color = specification.Enabled ? specification.Color : Color.Gray;
			using (Pen pen = new Pen(color, view.IsSelect(this) ? 0.4f : 0.2f))
				g.DrawRectangle(pen, X, Y, Length, specification.MaxFontHeight);
			// The caption font is 60% of the frame height. Far alignment at X,Y makes the text end
			// at the frame's left edge.
			using (Font font = new Font(specification.FontName, specification.MaxFontHeight * 0.6f, GraphicsUnit.Millimeter))
			using (Brush brush = new SolidBrush(color))
			using (StringFormat format = new StringFormat())
			{
				format.Alignment = StringAlignment.Far;
				g.DrawString(caption, font, brush, X, Y, format);
			}
			if (view.IsSelect(this))
				using (Brush node = new SolidBrush(color))
					g.FillRectangle(node, X + Length - NodeSize / 2, Y + specification.MaxFontHeight / 2 - NodeSize / 2, NodeSize, NodeSize);
		}

		/// <summary>
		/// Размер в миллиметрах при масштабе scale -- в пикселах экрана control
		/// </summary>
		public static Size TransformPointToPixel(Control control, SizeF size, PointF scale)
		{
			// Pixels are mm × scale × dpi / 25.4, so 25.4 mm at scale 1 and 96 dpi gives 96 px;
			// the int cast truncates.
			using (Graphics g = Graphics.FromHwnd(control.Handle))
				return new Size((int)(size.Width * scale.X * g.DpiX / 25.4f), (int)(size.Height * scale.Y * g.DpiY / 25.4f));
		}
	}
}
