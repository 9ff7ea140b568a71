// Stand-in for the Xceed component Xceed.Chart, written from the project's callers (the report
// charts): a ChartControl holds one Chart of area, line, point, shape or pie series, and
// ImageExport.RenderToBitmap draws them into a bitmap: axes with their ticks and labels, the
// series with their fills and data labels, and the free labels of the control.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using Xceed.Chart.Core;

namespace Xceed.Chart
{
    /// <summary>The key is kept as given; nothing is checked.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public class ChartControl : System.Windows.Forms.Control
    {
        public ChartControl()
        {
            Charts = new List<Core.Chart> { new Core.Chart() };
            ImageExport = new ImageExport(this);
        }

        public Background Background { get; } = new Background();
        public ChartSettings Settings { get; } = new ChartSettings();
        public List<Core.Chart> Charts { get; }
        public LegendCollection Legends { get; } = new LegendCollection();
        public List<ChartLabel> Labels { get; } = new List<ChartLabel>();
        public ImageExport ImageExport { get; }
    }

    public class ImageExport
    {
        private readonly ChartControl m_control;

        internal ImageExport(ChartControl control) { m_control = control; }

        /// <summary>Draws the whole chart into the bitmap, scaled to its size.</summary>
        public void RenderToBitmap(Bitmap bitmap)
        {
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.SmoothingMode = m_control.Settings.EnableAntialiasing ? SmoothingMode.AntiAlias : SmoothingMode.None;
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                var all = new Rectangle(0, 0, bitmap.Width, bitmap.Height);
                m_control.Background.FillEffect.Fill(g, all);
                foreach (Core.Chart chart in m_control.Charts) if (chart.Visible) ChartPainter.Paint(g, chart, all);
                foreach (ChartLabel label in m_control.Labels) label.Paint(g, all);
            }
        }
    }
}

namespace Xceed.Chart.Core
{
    public enum MarginMode { Percent }
    public enum StandardAxis { PrimaryY, PrimaryX, PrimaryZ }
    public enum ChartWallType { PositiveY, PositiveZ, ProjectedNegativeZ }
    public enum PredefinedTextLayout { NoAutoRotation }
    public enum PredefinedProjection { Projection2D }
    public enum SeriesType { Area, Line, Point, Shape, Pie }
    public enum SeriesLegendMode { None }
    public enum GradientStyle { Horizontal }
    public enum GradientVariant { DefaultVariant }
    public enum DataLabelsMode { None, Every }
    public enum PointStyle { Rectangular, PlusOr }
    public enum AppearanceFillMode { Cycle }
    public enum PieLabelMode { None }
    public enum PredefinedLegendStyle { FormattedList }
    public enum LegendMode { ShowFilled }
    public enum VertAlign { Top, Middle, Bottom }
    public enum HorzAlign { Left, Center, Right }
    public enum AxisScaleMode { Linear }
    public enum MajorTickModeNumeric { Auto, LeaveAtPosition }
    public enum MultiAreaMode { Series, Stacked, LayeredIndependent }
    public enum BarStyle { Up, Down }

    /// <summary>How an area is filled: a solid colour, a gradient or a hatch, with a transparency.</summary>
    public class FillEffect
    {
        private Color m_firstColor = Color.White, m_secondColor = Color.White;
        private int m_kind; // 0 solid, 1 gradient, 2 hatch
        private HatchStyle m_hatch;
        private int m_alpha = 255;

        public FillEffect() { }
        public FillEffect(Color color) { SetSolidColor(color); }

        public void SetSolidColor(Color color) { m_kind = 0; m_firstColor = color; }
        /// <summary>
        /// This stub ignores style and variant: a gradient always runs vertically from begin to
        /// end, and a plot with no width or height gets a solid fill instead. Xceed Chart orients
        /// the gradient by the style it is given.
        /// </summary>
        public void SetGradient(GradientStyle style, GradientVariant variant, Color begin, Color end) { m_kind = 1; m_firstColor = begin; m_secondColor = end; }
        public void SetPattern(HatchStyle style, Color foreColor, Color backColor) { m_kind = 2; m_hatch = style; m_firstColor = foreColor; m_secondColor = backColor; }
        public void SetTransparencyPercent(double percent) { m_alpha = (int)Math.Round(255 * (1 - Math.Max(0, Math.Min(100, percent)) / 100)); }

        internal Color Color { get { return Color.FromArgb(m_alpha * m_firstColor.A / 255, m_firstColor); } }

        internal Brush CreateBrush(RectangleF r)
        {
            Color a = Color.FromArgb(m_alpha * m_firstColor.A / 255, m_firstColor), b = Color.FromArgb(m_alpha * m_secondColor.A / 255, m_secondColor);
            if (m_kind == 1 && r.Width > 0 && r.Height > 0) return new LinearGradientBrush(r, a, b, LinearGradientMode.Vertical);
            if (m_kind == 2) return new HatchBrush(m_hatch, a, b);
            return new SolidBrush(a);
        }

        internal void Fill(Graphics g, Rectangle r) { using (Brush b = CreateBrush(r)) g.FillRectangle(b, r); }
    }

    public class StandardFrame { public int BevelWidth { get; set; } }
    public class Background { public FillEffect FillEffect { get; } = new FillEffect(Color.White); public StandardFrame StandardFrame { get; } = new StandardFrame(); }
    public class ChartSettings { public bool EnableAntialiasing { get; set; } = true; }
    public class LineProperties { public Color Color { get; set; } = Color.Black; public float Width { get; set; } = 1; }
    public class Backplane { public bool Visible { get; set; } = true; public FillEffect FillEffect { get; } = new FillEffect(Color.White); }

    public class TextProperties
    {
        public Font Font { get; set; } = new Font("Arial", 8F);
        public VertAlign VertAlign { get; set; } = VertAlign.Middle;
        public HorzAlign HorzAlign { get; set; } = HorzAlign.Center;
        public Backplane Backplane { get; } = new Backplane();
        public bool TextOverlapsImage { get; set; }
        /// <summary>Rotation of the text in degrees, counterclockwise.</summary>
        public float Orientation { get; set; }
    }

    public class LegendData { public TextProperties TextProps { get; } = new TextProperties(); }

    public class Legend
    {
        public LegendData Data { get; } = new LegendData();
        public LegendMode Mode { get; set; }
        /// <summary>
        /// The body is empty in this stub. Legends are not drawn at all here, because
        /// RenderToBitmap paints only the background, the charts and the free labels. Xceed Chart
        /// applies the style and draws its legends.
        /// </summary>
        public void SetPredefinedLegendStyle(PredefinedLegendStyle style) { }
    }

    public class LegendCollection : List<Legend>
    {
        public new Legend Add() { var l = new Legend(); base.Add(l); return l; }
    }

    /// <summary>A text placed on the control, at margins given in percent of its size.</summary>
    public class ChartLabel
    {
        public string Text { get; set; } = string.Empty;
        public TextProperties TextProps { get; } = new TextProperties();
        public float HorizontalMargin { get; set; } = 50;
        public float VerticalMargin { get; set; } = 50;

        internal void Paint(Graphics g, Rectangle all)
        {
            var p = new PointF(all.X + all.Width * HorizontalMargin / 100f, all.Y + all.Height * VerticalMargin / 100f);
            ChartPainter.DrawText(g, Text, TextProps, p);
        }
    }

    public class Wall { public bool Visible { get; set; } = true; public float Width { get; set; } = 1; public LineProperties Border { get; } = new LineProperties(); }

    public class WallCollection
    {
        private readonly Dictionary<ChartWallType, Wall> m_walls = new Dictionary<ChartWallType, Wall>();
        public Wall GetWall(ChartWallType type) { Wall w; if (!m_walls.TryGetValue(type, out w)) m_walls[type] = w = new Wall(); return w; }
    }

    /// <summary>
    /// The body is empty in this stub, so every chart is drawn flat in two dimensions. Xceed Chart
    /// sets the view's projection from the predefined value.
    /// </summary>
    public class ChartView { public void SetPredefinedProjection(PredefinedProjection projection) { } }

    public class AxisScale
    {
        public bool AutoLabels { get; set; } = true;
        public bool DisplayDataPointsBetweenTicks { get; set; } = true;
    }

    public class NumericScale : AxisScale { public MajorTickModeNumeric MajorTickMode { get; set; } }

    public class Axis
    {
        private readonly NumericScale m_scale = new NumericScale();
        public TextProperties Text { get; } = new TextProperties();
        public bool Visible { get; set; } = true;
        public AxisScale DimensionScale { get { return m_scale; } }
        public NumericScale NumericScale { get { return m_scale; } }
        public List<string> Labels { get; } = new List<string>();
        public List<double> MajorTicks { get; } = new List<double>();
        public AxisScaleMode ScaleMode { get; set; }
        internal bool GridAtWall { get; private set; }
        /// <summary>
        /// This stub ignores the wall and only records the flag. The painter never reads
        /// GridAtWall, so grid lines are drawn whatever is passed. In Xceed Chart the call turns
        /// major grid lines on that wall on or off.
        /// </summary>
        public void SetMajorShowAtWall(ChartWallType wall, bool show) { GridAtWall = show; }
        public void SetPredefinedTextLayout(PredefinedTextLayout layout) { }
    }

    public class Chart
    {
        private readonly Dictionary<StandardAxis, Axis> m_axes = new Dictionary<StandardAxis, Axis>();
        public MarginMode MarginMode { get; set; }
        /// <summary>The plot area in percent of the control: left, top, width, height.</summary>
        public RectangleF Margins { get; set; } = new RectangleF(10, 10, 80, 80);
        public bool Visible { get; set; } = true;
        public WallCollection Walls { get; } = new WallCollection();
        public ChartView View { get; } = new ChartView();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public Axis Axis(StandardAxis axis) { Axis a; if (!m_axes.TryGetValue(axis, out a)) m_axes[axis] = a = new Axis(); return a; }
    }

    public class SeriesCollection : List<SeriesBase>
    {
        public SeriesBase Add(SeriesType type)
        {
            SeriesBase s;
            switch (type)
            {
                case SeriesType.Area: s = new AreaSeries(); break;
                case SeriesType.Line: s = new LineSeries(); break;
                case SeriesType.Point: s = new PointSeries(); break;
                case SeriesType.Shape: s = new ShapeSeries(); break;
                default: s = new PieSeries(); break;
            }
            base.Add(s);
            return s;
        }
    }

    public class SeriesLegend { public SeriesLegendMode Mode { get; set; } public string Format { get; set; } }
    public class SeriesAppearance { public AppearanceFillMode FillMode { get; set; } }

    public class DataLabels
    {
        public DataLabelsMode Mode { get; set; } = DataLabelsMode.Every;
        public string Format { get; set; } = "<value>";
        public TextProperties Text { get; } = new TextProperties();
        public float ArrowLength { get; set; }
        public float ArrowPointerLength { get; set; }
        public int DrawEvery { get; set; } = 1;
    }

    public class Markers
    {
        public bool Visible { get; set; }
        public PointStyle Style { get; set; }
        public float Width { get; set; } = 1;
        public float Height { get; set; } = 1;
        public FillEffect FillEffect { get; } = new FillEffect(Color.Gray);
    }

    /// <summary>One data point: the value (vertical), its X position, a label, and shape sizes.</summary>
    internal struct DataPoint
    {
        public double Value, X, SizeX, SizeY;
        public string Label;
        public FillEffect Fill;
    }

    public abstract class SeriesBase
    {
        internal readonly List<DataPoint> Points = new List<DataPoint>();
        public SeriesLegend Legend { get; } = new SeriesLegend();
        public DataLabels DataLabels { get; } = new DataLabels();
        public SeriesAppearance Appearance { get; } = new SeriesAppearance();
        public bool UseXValues { get; set; }

        public void Add(double value) { Points.Add(new DataPoint { Value = value, X = Points.Count }); }
        public void AddXY(double value, double x) { Points.Add(new DataPoint { Value = value, X = x }); }
        /// <summary>
        /// This stub drops the z value, since nothing here has depth. Xceed Chart keeps it as the
        /// point's Z coordinate.
        /// </summary>
        public void AddXYZ(double value, double x, double z) { AddXY(value, x); }

        internal double XOf(int i) { return UseXValues ? Points[i].X : i; }
    }

    public class AreaSeries : SeriesBase
    {
        public FillEffect AreaFillEffect { get; } = new FillEffect(Color.LightGray);
        public LineProperties AreaBorder { get; } = new LineProperties();
        public Markers Markers { get; } = new Markers();
        public MultiAreaMode MultiAreaMode { get; set; }
    }

    public class LineSeries : SeriesBase { public LineProperties LineBorder { get; } = new LineProperties(); }

    public class PointSeries : SeriesBase
    {
        public PointStyle PointStyle { get; set; }
        public FillEffect PointFillEffect { get; } = new FillEffect(Color.Black);
        /// <summary>The size of the point in percent of the plot's smaller side.</summary>
        public float Size { get; set; } = 2;
        public void AddPoint(double value, double x, double z, string label) { Points.Add(new DataPoint { Value = value, X = x, Label = label }); }
    }

    public class ShapeSeries : SeriesBase
    {
        public BarStyle ShapeStyle { get; set; }
        public FillEffect ShapeFillEffect { get; } = new FillEffect(Color.Black);
        public void AddShape(double value, double x, double z, double sizeX, double sizeY, double sizeZ)
        {
            Points.Add(new DataPoint { Value = value, X = x, SizeX = sizeX, SizeY = sizeY });
        }
    }

    public class PieSeries : SeriesBase
    {
        public LineProperties PieBorder { get; } = new LineProperties();
        public float BeginAngle { get; set; }
        public PieLabelMode LabelMode { get; set; }
        /// <summary>
        /// This stub ignores detachment, so every slice stays at the centre. In Xceed Chart
        /// detachment pulls the slice out from the pie.
        /// </summary>
        public void AddPie(double value, double detachment, string label, FillEffect fill) { Points.Add(new DataPoint { Value = value, Label = label, Fill = fill }); }
    }

    /// <summary>Draws a chart into a graphics.</summary>
    internal static class ChartPainter
    {
        internal static void DrawText(Graphics g, string text, TextProperties props, PointF at)
        {
            if (string.IsNullOrEmpty(text)) return;
            SizeF size = g.MeasureString(text, props.Font);
            float dx = props.HorzAlign == HorzAlign.Left ? 0 : props.HorzAlign == HorzAlign.Center ? -size.Width / 2 : -size.Width;
            float dy = props.VertAlign == VertAlign.Top ? 0 : props.VertAlign == VertAlign.Middle ? -size.Height / 2 : -size.Height;
            GraphicsState state = g.Save();
            g.TranslateTransform(at.X, at.Y);
            if (props.Orientation != 0) g.RotateTransform(-props.Orientation);
            var box = new RectangleF(dx, dy, size.Width, size.Height);
            if (props.Backplane.Visible) using (Brush b = props.Backplane.FillEffect.CreateBrush(box)) { g.FillRectangle(b, box); g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height); }
            g.DrawString(text, props.Font, Brushes.Black, box.Location);
            g.Restore(state);
        }

        private static string Format(string format, double value, double percent, string label)
        {
            return (format ?? string.Empty).Replace("<value>", value.ToString("#,##0.##", CultureInfo.CurrentCulture))
                .Replace("<percent>", percent.ToString("0.#", CultureInfo.CurrentCulture) + "%").Replace("<label>", label ?? string.Empty);
        }

        internal static void Paint(Graphics g, Chart chart, Rectangle all)
        {
            RectangleF m = chart.Margins;
            var plot = new RectangleF(all.X + all.Width * m.X / 100f, all.Y + all.Height * m.Y / 100f, all.Width * m.Width / 100f, all.Height * m.Height / 100f);
            PieSeries pie = chart.Series.OfType<PieSeries>().FirstOrDefault();
            if (pie != null) { PaintPie(g, pie, plot); return; }
            var cart = chart.Series.Where(s => s.Points.Count > 0 && !(s is PieSeries)).ToList();
            if (cart.Count == 0) return;
            Axis ax = chart.Axis(StandardAxis.PrimaryX), ay = chart.Axis(StandardAxis.PrimaryY);
            double xmin = double.MaxValue, xmax = double.MinValue, ymin = 0, ymax = double.MinValue;
            foreach (SeriesBase s in cart)
                for (int i = 0; i < s.Points.Count; i++)
                {
                    xmin = Math.Min(xmin, s.XOf(i)); xmax = Math.Max(xmax, s.XOf(i));
                    ymin = Math.Min(ymin, s.Points[i].Value); ymax = Math.Max(ymax, s.Points[i].Value);
                }
            if (ax.NumericScale.MajorTickMode == MajorTickModeNumeric.LeaveAtPosition && ax.MajorTicks.Count > 0) { xmin = Math.Min(xmin, 0); xmax = Math.Max(xmax, ax.MajorTicks.Max()); }
            if (ay.NumericScale.MajorTickMode == MajorTickModeNumeric.LeaveAtPosition && ay.MajorTicks.Count > 0) ymax = Math.Max(ymax, ay.MajorTicks.Max());
            if (xmax <= xmin) xmax = xmin + 1;
            if (ymax <= ymin) ymax = ymin + 1;
            Func<double, float> X = x => plot.X + (float)((x - xmin) / (xmax - xmin)) * plot.Width;
            Func<double, float> Y = y => plot.Bottom - (float)((y - ymin) / (ymax - ymin)) * plot.Height;

            // Axes, grid lines and tick labels.
            List<double> yTicks = ay.NumericScale.MajorTickMode == MajorTickModeNumeric.LeaveAtPosition && ay.MajorTicks.Count > 0 ? ay.MajorTicks : Enumerable.Range(0, 6).Select(k => ymin + (ymax - ymin) * k / 5).ToList();
            using (var grid = new Pen(Color.FromArgb(60, Color.Black)))
                foreach (double t in yTicks)
                {
                    g.DrawLine(grid, plot.Left, Y(t), plot.Right, Y(t));
                    var tp = new TextProperties { Font = ay.Text.Font, HorzAlign = HorzAlign.Right };
                    tp.Backplane.Visible = false;
                    DrawText(g, t.ToString("#,##0.##", CultureInfo.CurrentCulture), tp, new PointF(plot.Left - 3, Y(t)));
                }
            if (ax.Labels.Count > 0)
                for (int i = 0; i < ax.Labels.Count; i++)
                {
                    var tp = new TextProperties { Font = ax.Text.Font, VertAlign = VertAlign.Top };
                    tp.Backplane.Visible = false;
                    DrawText(g, ax.Labels[i], tp, new PointF(X(i), plot.Bottom + 3));
                }
            else
            {
                List<double> xTicks = ax.NumericScale.MajorTickMode == MajorTickModeNumeric.LeaveAtPosition && ax.MajorTicks.Count > 0 ? ax.MajorTicks : Enumerable.Range(0, 6).Select(k => xmin + (xmax - xmin) * k / 5).ToList();
                using (var grid = new Pen(Color.FromArgb(60, Color.Black)))
                    foreach (double t in xTicks)
                    {
                        g.DrawLine(grid, X(t), plot.Top, X(t), plot.Bottom);
                        var tp = new TextProperties { Font = ax.Text.Font, VertAlign = VertAlign.Top };
                        tp.Backplane.Visible = false;
                        DrawText(g, t.ToString("#,##0.##", CultureInfo.CurrentCulture), tp, new PointF(X(t), plot.Bottom + 3));
                    }
            }
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
            g.DrawLine(Pens.Black, plot.Left, Y(Math.Max(0, ymin)), plot.Right, Y(Math.Max(0, ymin)));

            // Series, in the order added; a stacked area is the base the next layer sits on.
            foreach (SeriesBase s in cart)
            {
                var pts = Enumerable.Range(0, s.Points.Count).Select(i => new PointF(X(s.XOf(i)), Y(s.Points[i].Value))).ToArray();
                var area = s as AreaSeries;
                if (area != null)
                {
                    var poly = new List<PointF> { new PointF(pts[0].X, Y(Math.Max(0, ymin))) };
                    poly.AddRange(pts);
                    poly.Add(new PointF(pts[pts.Length - 1].X, Y(Math.Max(0, ymin))));
                    using (Brush b = area.AreaFillEffect.CreateBrush(plot)) g.FillPolygon(b, poly.ToArray());
                    if (area.AreaBorder.Width > 0 && area.AreaFillEffect.Color.A > 0 && pts.Length > 1)
                        using (var pen = new Pen(area.AreaBorder.Color, area.AreaBorder.Width)) g.DrawLines(pen, pts);
                    if (area.Markers.Visible)
                        using (Brush b = area.Markers.FillEffect.CreateBrush(plot))
                            foreach (PointF p in pts) { float w = Math.Max(3, plot.Width * area.Markers.Width / 100), h = Math.Max(3, plot.Height * area.Markers.Height / 100); g.FillRectangle(b, p.X - w / 2, p.Y - h / 2, w, h); }
                }
                else if (s is LineSeries && pts.Length > 1) g.DrawLines(Pens.Black, pts);
                else if (s is PointSeries)
                {
                    var ps = (PointSeries)s;
                    float r = Math.Min(plot.Width, plot.Height) * ps.Size / 200f;
                    if (r > 0)
                        using (var pen = new Pen(ps.PointFillEffect.Color))
                            foreach (PointF p in pts)
                            {
                                if (ps.PointStyle == PointStyle.PlusOr) { g.DrawLine(pen, p.X - r, p.Y, p.X + r, p.Y); g.DrawLine(pen, p.X, p.Y - r, p.X, p.Y + r); }
                                else using (Brush b = ps.PointFillEffect.CreateBrush(plot)) g.FillRectangle(b, p.X - r, p.Y - r, 2 * r, 2 * r);
                            }
                }
                else if (s is ShapeSeries)
                {
                    var ss = (ShapeSeries)s;
                    using (Brush b = ss.ShapeFillEffect.CreateBrush(plot))
                        for (int i = 0; i < pts.Length; i++)
                        {
                            float hw = Math.Abs(X(s.XOf(i) + s.Points[i].SizeX / 2) - X(s.XOf(i))), hh = Math.Abs(Y(s.Points[i].Value + s.Points[i].SizeY / 2) - Y(s.Points[i].Value));
                            PointF p = pts[i];
                            PointF[] tri = ss.ShapeStyle == BarStyle.Up
                                ? new[] { new PointF(p.X - hw, p.Y + hh), new PointF(p.X + hw, p.Y + hh), new PointF(p.X, p.Y - hh) }
                                : new[] { new PointF(p.X - hw, p.Y - hh), new PointF(p.X + hw, p.Y - hh), new PointF(p.X, p.Y + hh) };
                            g.FillPolygon(b, tri);
                        }
                }
                if (s.DataLabels.Mode == DataLabelsMode.Every && !string.IsNullOrEmpty(s.DataLabels.Format))
                    for (int i = 0; i < pts.Length; i += Math.Max(1, s.DataLabels.DrawEvery))
                        DrawText(g, Format(s.DataLabels.Format, s.Points[i].Value, 0, s.Points[i].Label), s.DataLabels.Text, new PointF(pts[i].X, pts[i].Y - s.DataLabels.ArrowLength * plot.Height / 100f - 2));
            }
        }

        private static readonly Color[] s_cycle = { Color.SteelBlue, Color.Orange, Color.SeaGreen, Color.IndianRed, Color.MediumPurple, Color.Goldenrod };

        private static void PaintPie(Graphics g, PieSeries pie, RectangleF plot)
        {
            double total = pie.Points.Sum(p => Math.Max(0, p.Value));
            if (total <= 0) return;
            float d = Math.Min(plot.Width, plot.Height);
            var circle = new RectangleF(plot.X + (plot.Width - d) / 2, plot.Y + (plot.Height - d) / 2, d, d);
            float angle = -pie.BeginAngle;
            for (int i = 0; i < pie.Points.Count; i++)
            {
                DataPoint p = pie.Points[i];
                float sweep = (float)(360 * Math.Max(0, p.Value) / total);
                using (Brush b = p.Fill != null ? p.Fill.CreateBrush(circle) : new SolidBrush(s_cycle[i % s_cycle.Length])) g.FillPie(b, circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                using (var pen = new Pen(pie.PieBorder.Color, pie.PieBorder.Width)) g.DrawPie(pen, circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                if (pie.DataLabels.Mode == DataLabelsMode.Every && !string.IsNullOrEmpty(pie.DataLabels.Format))
                {
                    double mid = (angle + sweep / 2) * Math.PI / 180;
                    float r = d / 2 + 4 + pie.DataLabels.ArrowLength * d / 100f;
                    var at = new PointF(circle.X + d / 2 + (float)(Math.Cos(mid) * r), circle.Y + d / 2 + (float)(Math.Sin(mid) * r));
                    var tp = new TextProperties { Font = pie.DataLabels.Text.Font, HorzAlign = Math.Cos(mid) >= 0 ? HorzAlign.Left : HorzAlign.Right };
                    tp.Backplane.Visible = pie.DataLabels.Text.Backplane.Visible;
                    DrawText(g, Format(pie.DataLabels.Format, p.Value, 100 * Math.Max(0, p.Value) / total, p.Label), tp, at);
                }
                angle += sweep;
            }
        }
    }
}
