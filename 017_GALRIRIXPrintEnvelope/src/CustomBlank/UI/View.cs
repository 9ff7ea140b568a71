/*
 * Draws one page of a blank at a chosen zoom and lets the user select, drag, resize and nudge its
 * text lines. AttachPage turns every field of the page into TextLineShape objects, one per normal
 * line and one per extra line, kept in m_Specifications in paint order, while m_Shapes holds the
 * current selection. Painting switches the Graphics to millimetres and applies ViewScale, so
 * shapes work in blank millimetres; mouse pixels are converted through TransformPoint or passed to
 * the shapes together with the scale. A left press hit-tests from the top shape down and either
 * updates the selection or starts a rubber-band rectangle, which selects the enclosed lines on
 * release. Attach must run first, because zooming, AttachPage and the control's size all read the
 * attached blank.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class View : UserControl, IView, IFielder
    {
        #region event OnChange
        /// <summary>
        /// Backing delegates for the two events; each is null when unsubscribed, as checked before
        /// raising.
        /// </summary>
        event EventHandler m_OnChangeField;
        event EventHandler m_OnChangePage;
        public event EventHandler OnChangeField { add { m_OnChangeField += value; } remove { m_OnChangeField -= value; } }
        public event EventHandler OnChangePage { add { m_OnChangePage += value; } remove { m_OnChangePage -= value; } }
        #endregion

        #region IView Members
        public ICustomBlank CurrentBlank
        {
            get { return m_Blank; }
            // Setting the blank directly neither subscribes to its OnChange nor builds shapes;
            // Attach does both.
            set { m_Blank = value; }
        }
        public IPageSpecification CurrentPage
        {
            get { return m_Page; }
            set
            {
                // Assigning the page that is already current raises no OnChangePage.
                if (m_Page != value)
                {
                    m_Page = value;
                    RaiseChangePage();
                }
            }
        }
        public IFieldSpecification CurrentSpecification
        {
            get { return m_CurrentSpecification; }
            set
            {
                if (m_CurrentSpecification != value)
                {
                    m_CurrentSpecification = value;
                    // Taking focus lets the arrow-key nudging in OnKeyUp act on the new selection.
                    this.Focus();
                    RaiseChangeField();
                }
            }
        }
        /// <summary>
        /// More than one selected shape is a multiselection, exactly one is single, and none is
        /// neither.
        /// </summary>
        public bool IsMultiselect { get { return m_Shapes.Count > 1; } }
        public bool IsSingle { get { return m_Shapes.Count == 1; } }
        /// <summary>
        /// Zoom factor, equal on both axes; ZoomIn and ZoomOut change it in 0.1 steps, while
        /// ZoomReal and ZoomAdapt set it directly.
        /// </summary>
        System.Drawing.PointF m_Scale = new PointF(1F, 1F);
        public PointF ViewScale { get { return m_Scale; } }
        System.Drawing.Image m_Image;
        public System.Drawing.Image CurrentImage
        {
            get
            {
                return m_Image;
            }
            set
            {
                m_Image = value;
                // Invalidate forces a repaint so OnPaintBackground draws the new image.
                Invalidate();
            }
        }

        #endregion

        protected System.ComponentModel.Container components = null;
        private ICustomBlank m_Blank = null;
        private IPageSpecification m_Page = null;
        private IFieldSpecification m_CurrentSpecification = null;
        /// <summary>
        /// All shapes of the current page in paint order; hit-tests walk the array backwards so the
        /// shape painted on top wins.
        /// </summary>
        private TextLineShape[] m_Specifications = null;

        /// <summary>
        /// Bounding box of the selection: left and top are the smallest X and Y, right is the
        /// largest X+Length and bottom the largest Y+MaxFontHeight, then grown by 1 unit each way.
        /// </summary>
        private RectangleF SelectRect
        {
            get
            {
                // Example: shapes at (10,20) with length 30 and height 5, and at (50,40) with
                // length 10 and height 5, span 10,20 to 60,45, which inflates to 9,19 with size
                // 52×27; the seed values remain when the selection is empty, but the box is drawn
                // only for a multiselection.
                float XMin = int.MaxValue;
                float YMin = int.MaxValue;
                float XMax = int.MinValue;
                float YMax = int.MinValue;
                foreach (TextLineShape specification in m_Shapes)
                {
                    if (specification.X < XMin) XMin = specification.X;
                    if (specification.Y < YMin) YMin = specification.Y;
                    if (specification.X + specification.Length > XMax) XMax = specification.X + specification.Length;
                    if (specification.Y + specification.Specification.MaxFontHeight > YMax) YMax = specification.Y + specification.Specification.MaxFontHeight;
                }
                RectangleF ret = new RectangleF(XMin, YMin, XMax - XMin, YMax - YMin);
                ret.Inflate(1F, 1F);
                return ret;
            }
        }
        private RectangleF SelectRegion
        {
            get
            {
                // Point.Empty marks that no rubber-band drag is in progress.
                if (m_StartPoint == Point.Empty)
                    return RectangleF.Empty;

                // Both drag corners are converted from pixels into blank millimetres at the
                // current zoom.
                PointF p1 = TransformPoint(m_StartPoint, ViewScale);
                PointF p2 = TransformPoint(m_EndPoint, ViewScale);
                PointF pMin = PointF.Empty;
                PointF pMax = PointF.Empty;

                // The four branches order the corners so pMin is top-left and pMax bottom-right
                // whichever way the mouse moved; dragging from (30,40) to (10,50) takes the third
                // branch and gives pMin (10,40) and pMax (30,50); if the corners share an X or a
                // Y, no branch matches and the result is an empty rectangle at the origin.
                if ((p1.X > p2.X) &&
                    (p1.Y > p2.Y))
                {
                    pMin = p2;
                    pMax = p1;
                }

                if ((p1.X < p2.X) &&
                (p1.Y < p2.Y))
                {
                    pMin = p1;
                    pMax = p2;
                }

                if ((p1.X > p2.X) &&
                    (p1.Y < p2.Y))
                {
                    pMin = new PointF(p2.X, p1.Y);
                    pMax = new PointF(p1.X, p2.Y);
                }
                if ((p1.X < p2.X) &&
                    (p1.Y > p2.Y))
                {
                    pMin = new PointF(p1.X, p2.Y);
                    pMax = new PointF(p2.X, p1.Y);
                }

                RectangleF result = new RectangleF(pMin.X, pMin.Y, pMax.X - pMin.X, pMax.Y - pMin.Y);

                return result;
            }
        }
        /// <summary>
        /// Currently selected shapes; Select replaces this with a new list, and OnSelect clears or
        /// shrinks it.
        /// </summary>
        private System.Collections.ArrayList m_Shapes = new System.Collections.ArrayList();

        /// <summary>
        /// Pixel corners of the rubber-band drag; m_StartPoint is Point.Empty whenever no drag is
        /// active.
        /// </summary>
        private Point m_StartPoint = Point.Empty;
        private Point m_EndPoint = Point.Empty;

        public View()
        {
            // Double-buffered user painting with a full redraw on resize reduces flicker while
            // shapes are dragged.
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.ResizeRedraw, true); 


            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // ViewPanel
            // 
            this.BackColor = Color.White;
            this.Name = "View";
            this.Size = new Size(424, 176);
        }
        #endregion

        public void Attach(ICustomBlank blank)
        {
            // A blank with no pages is rejected before any state changes.
            if (blank.Pages.Count == 0)
                throw new Exception("В бланке не определено ни одной страницы");

            m_Blank = blank;
            // Later changes to the blank resize and repaint this view through m_Blank_OnChange.
            m_Blank.OnChange += new EventHandler(m_Blank_OnChange);

            // The first page is shown by default.
            AttachPage(0);

            RestoreView();
        }

        public void AttachPage(int numPage)
        {
            if (m_Blank == null)
                throw new Exception("Бланк не определен");
            // numPage is zero-based but the message is one-based, so asking for numPage 2 on a
            // two-page blank reports page 3.
            if (m_Blank.Pages.Count < numPage + 1)
                throw new Exception("В бланке нет страницы с номером " + (numPage + 1).ToString());

            m_Page = m_Blank.Pages[numPage] as IPageSpecification;
            ArrayList list = new ArrayList();
            foreach (IFieldSpecification specification in m_Page.Fields)
            {
                foreach (ITextLineLocation line in specification.NormalLocation.Lines)
                {
                    // Normal lines are labelled 1, 2, 3 and so on by their position.
                    TextLineShape shape = new TextLineShape(this, (specification.NormalLocation.Lines.IndexOf(line) + 1).ToString(), specification, line);
                    list.Add(shape);
                }
                foreach (ITextLineLocation line in specification.ExtraLocation.Lines)
                {
                    // Extra lines get negative labels counting up to -1, so three extra lines are
                    // labelled -3, -2 and -1.
                    TextLineShape shape = new TextLineShape(this, (-specification.ExtraLocation.Lines.Count + specification.ExtraLocation.Lines.IndexOf(line)).ToString(), specification, line);
                    list.Add(shape);
                }
            }
            // Replacing the array drops the previous page's shapes; the selection in m_Shapes is
            // not touched here.
            m_Specifications = (TextLineShape[])list.ToArray(typeof(TextLineShape));
            RaiseChangePage();

            // Select() with no arguments is Control.Select, which gives this control focus; it is
            // not the shape Select defined below.
            Select();
        }

        public void AddField(IFieldSpecification specification)
        {
            ArrayList list = new ArrayList();

            foreach (ITextLineLocation line in specification.NormalLocation.Lines)
            {
                TextLineShape shape = new TextLineShape(this, (specification.NormalLocation.Lines.IndexOf(line) + 1).ToString(), specification, line);
                list.Add(shape);
            }

            foreach (ITextLineLocation line in specification.ExtraLocation.Lines)
            {
                TextLineShape shape = new TextLineShape(this, (-specification.ExtraLocation.Lines.Count + specification.ExtraLocation.Lines.IndexOf(line)).ToString(), specification, line);
                list.Add(shape);
            }

            // The new field's shapes go first, so existing shapes are painted over them and win
            // hit-tests where they overlap.
            list.AddRange(m_Specifications);
            m_Specifications = (TextLineShape[])list.ToArray(typeof(TextLineShape));

            RaiseChangePage();

            Select();
        }

        public void RemoveField(IFieldSpecification specification)
        {
            ArrayList list = new ArrayList();
            foreach (TextLineShape shape in m_Specifications)
            {
                // Every line shape of that field is dropped by reference comparison; such shapes
                // that are still selected stay in m_Shapes.
                if (shape.Specification != specification)
                {
                    list.Add(shape);
                }
            }

            m_Specifications = (TextLineShape[])list.ToArray(typeof(TextLineShape));

            RaiseChangePage();

            Select();
        }

        public void ZoomReal()
        {
            // Scale 1 draws the blank at its real millimetre size for the screen DPI.
            m_Scale = new PointF(1.0F, 1.0F);
            RestoreView();
        }

        public void ZoomAdapt()
        {
            // Pixel size of the blank at scale 1; Parent must be set for the next steps.
            Size pPTC = TextLineShape.TransformPointToPixel(this, new SizeF(m_Blank.Width, m_Blank.Height), new PointF(1.0F, 1.0F));

            // Fits the blank into the parent with 20 pixels to spare and keeps the aspect ratio by
            // taking the smaller factor; a blank of 800×400 px in a 420×420 parent gives 0.5 and
            // 1.0, so the zoom is 0.5.
            float factorX = (Parent.Width - 20f) / pPTC.Width;
            float factorY = (Parent.Height - 20f) / pPTC.Height;
            float zoom = factorX;
            if (factorX > factorY)
                zoom = factorY;
            m_Scale = new PointF(zoom, zoom);
            RestoreView();
        }

        public void ZoomIn()
        {
            // Zooming in stops once the scale has reached 5.
            if (m_Scale.X >= 5)
                return;

            m_Scale = new PointF(m_Scale.X + 0.1F, m_Scale.Y + 0.1F);
            RestoreView();
        }

        public void ZoomOut()
        {
            // Zooming out stops once the scale is at or below 0.1.
            if (m_Scale.X <= 0.1F)
                return;

            m_Scale = new PointF(m_Scale.X - 0.1F, m_Scale.Y - 0.1F);
            RestoreView();
        }

        public bool IsSelect(object o)
        {
            // Checks membership in a copy of the selection using Equals.
            return new ArrayList(m_Shapes).Contains(o);
        }

        public void LoadBackgroundImage(string fileName)
        {
            System.IO.FileStream fs = System.IO.File.OpenRead(fileName);

            CurrentImage = System.Drawing.Image.FromStream(fs);
            fs.Close();
            CurrentImage = System.Drawing.Image.FromFile(fileName);
        }

        private void RestoreView()
        {
            if (m_Blank != null)
            {
                SizeF sizeF = new SizeF(m_Blank.Width, m_Blank.Height);
                // The control is resized to the blank's pixel size at the current scale, so its
                // size follows the zoom.
                this.Size = TextLineShape.TransformPointToPixel(this, sizeF, ViewScale);
                Invalidate();
                Select();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // Everything drawn below is in millimetres scaled by the zoom, matching the blank
            // coordinates stored in the shapes.
            e.Graphics.PageUnit = GraphicsUnit.Millimeter;
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default;
            e.Graphics.ScaleTransform(ViewScale.X, ViewScale.Y);

            if (m_Specifications == null)
                return;


            // Shapes are painted in array order, so later shapes cover earlier ones.
            for (int i = 0; i < m_Specifications.Length; i++)
            {
                m_Specifications[i].Paint(e.Graphics);
            }

            // Selection outlines are drawn after all shapes so they stay visible.
            OnPaintMultiSelectRect(e.Graphics);
            OnPaintSelectRect(e.Graphics);
        }
        
        protected override void OnPaintBackground(PaintEventArgs pevent)
        {
            base.OnPaintBackground(pevent);
            if (CurrentImage != null)
            {
                GraphicsUnit gu = GraphicsUnit.Pixel;
                RectangleF rect = ClientRectangle;
                Graphics gd = pevent.Graphics;
                gd.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;

                // The image is stretched over the whole client area in pixels; since the control
                // already has the zoomed page size, the image scales with the zoom.
                gd.DrawImage(CurrentImage, rect, CurrentImage.GetBounds(ref gu), GraphicsUnit.Pixel);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A new History revision is started on every mouse press, whichever button is used.
            History.Instance.BeginRevision();

            if (m_Specifications == null)
                return;

            Point p = new Point(e.X, e.Y);
            if (e.Button == MouseButtons.Left)
            {
                // Проверка на попадание в shape
                bool cont = false;
                // Walks down from the last shape, which is painted on top; line locations that are
                // disabled are ignored.
                for (int i = m_Specifications.Length - 1; i >= 0; i--)
                {
                    if (m_Specifications[i].Hit(p, ViewScale) && m_Specifications[i].TextLocation.Enabled)
                    {
                        // Without a multiselection, a click replaces the selection, or adds to it
                        // when Ctrl is held; with a multiselection, Ctrl toggles the clicked
                        // shape, a plain click on an unselected shape replaces the selection, and
                        // a plain click on a selected shape keeps the group for dragging.
                        if (!IsMultiselect)
                            Select(m_Specifications[i], CommonUtils.GetKeyState(Keys.ControlKey) < 0 ? true : false);
                        else
                            if (CommonUtils.GetKeyState(Keys.ControlKey) < 0)
                        {
                            if (!IsSelect(m_Specifications[i]))
                                Select(m_Specifications[i], true);
                            else
                                OnSelect(m_Specifications[i]);
                        }
                        else
                            if (!IsSelect(m_Specifications[i]))
                            Select(m_Specifications[i], false);

                        // Every selected shape is flagged as moving, so a drag moves the whole
                        // group.
                        foreach (TextLineShape shape in m_Shapes)
                        {
                            shape.Moving = true;
                        }
                        // The current field is set only when exactly one shape is selected, and is
                        // cleared otherwise.
                        CurrentSpecification = IsSingle ? (m_Shapes[0] as TextLineShape).Specification : null;

                        cont = true;
                        break;
                    }
                }
                // A press on empty space without Ctrl clears the selection and starts a
                // rubber-band drag at that pixel.
                if (!cont && CommonUtils.GetKeyState(Keys.ControlKey) >= 0)
                {
                    OnSelect(null);

                    m_StartPoint = new Point(e.X, e.Y);
                    m_EndPoint = m_StartPoint;
                }
                if (m_Shapes.Count > 0)
                    foreach (TextLineShape shape in m_Shapes)
                    {
                        // Each selected shape records the press point for the drag, and with a
                        // single selection a press on its node switches that shape to resizing.
                        shape.UpdateStartPoint(p, ViewScale);
                        if (m_Shapes.Count == 1)
                            shape.Resizing = shape.HitNode(p, ViewScale);
                    }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            if (m_Specifications == null)
                return;

            Point p = new Point(e.X, e.Y);
            // Without the left button only the cursor changes: SizeAll over a shape of the
            // multiselection, Hand over an enabled shape, and the default elsewhere.
            if (e.Button != MouseButtons.Left)
            {
                Cursor = Cursors.Default;
                for (int i = m_Specifications.Length - 1; i >= 0; i--)
                {
                    if (m_Specifications[i].Hit(p, ViewScale) && m_Specifications[i].TextLocation.Enabled)
                    {
                        TextLineShape shape = m_Specifications[i];
                        if (IsMultiselect && IsSelect(m_Specifications[i]))
                        {
                            Cursor = Cursors.SizeAll;
                            break;
                        }
                        if (shape != null && shape.Specification.Enabled)
                        {
                            Cursor = Cursors.Hand;
                        }
                        break;
                    }
                }
            }
            if (m_Shapes != null)
            {
                foreach (TextLineShape shape in m_Shapes)
                {
                    // Over a resize node the cursor shows SizeWE; while the left button is held,
                    // every selected shape follows the mouse through Update and the cursor becomes
                    // SizeAll.
                    if (shape.HitNode(p, ViewScale))
                        Cursor = Cursors.SizeWE;
                    if (e.Button == MouseButtons.Left)
                    {
                        Cursor = Cursors.SizeAll;
                        shape.Update(p, ViewScale);
                    }
                }
            }
            if ((e.Button == MouseButtons.Left) && (m_StartPoint != Point.Empty))
            {
                // Records the moving corner of the rubber band and repaints it.
                m_EndPoint = new Point(e.X, e.Y);
                Invalidate();
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Cursor = Cursors.Default;

            if (m_Shapes != null)
            {
                foreach (TextLineShape shape in m_Shapes)
                {
                    shape.Moving = false;
                }
                foreach (TextLineShape shape in m_Shapes)
                {
                    shape.Resizing = false;
                }
            }
            // On release after a rubber-band drag, every enabled line whose whole box lies inside
            // the region is added to the selection.
            if (SelectRegion != RectangleF.Empty)
            {
                foreach (TextLineShape shape in m_Specifications)
                {
                    if (shape.TextLocation.Enabled)
                    {
                        if (SelectRegion.Contains(new RectangleF(shape.X, shape.Y, shape.Length, shape.Specification.MaxFontHeight)))
                            Select(shape, true);
                    }
                }
            }

            // Ending the drag here also hides the rubber-band rectangle on the next paint.
            m_StartPoint = Point.Empty;
            Invalidate();
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            if (m_Shapes == null) return;
            foreach (TextLineShape shape in m_Shapes)
            {
                // Arrow keys move every selected shape by 0.5 mm of blank space per key release;
                // other keys do nothing here.
                switch (e.KeyCode)
                {
                    case Keys.Down:
                        {
                            shape.Y += 0.5f;
                            break;
                        }
                    case Keys.Up:
                        {
                            shape.Y -= 0.5f;
                            break;
                        }
                    case Keys.Right:
                        {
                            shape.X += 0.5f;
                            break;
                        }
                    case Keys.Left:
                        {
                            shape.X -= 0.5f;
                            break;
                        }
                }
            }
        }


        protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            // The same Ctrl+Z rollback as the editor host, for when this view has focus.
            if ((CommonUtils.GetKeyState(Keys.ControlKey) < 0) && (CommonUtils.GetKeyState(Keys.Z) < 0))
                History.Instance.Rollback();
        }

        private void RaiseChangePage()
        {
            if (m_OnChangePage != null)
                m_OnChangePage(this, new EventArgs());
        }

        private void RaiseChangeField()
        {
            if (m_OnChangeField != null)
                m_OnChangeField(this, new EventArgs());
        }

        private void m_Blank_OnChange(object sender, EventArgs e)
        {
            RestoreView();
        }


        public void Select(object shape, bool mult)
        {
            TextLineShape shape2 = shape as TextLineShape;
            // Clicking a shape whose field is disabled leaves the selection unchanged.
            if (shape2 != null)
                if (!shape2.Specification.Enabled)
                    return;

            // With mult, the selection is copied and extended; otherwise it starts afresh. Either
            // way a new list is built instead of changing the old one in place.
            m_Shapes = mult ? new ArrayList(m_Shapes) : new ArrayList();
            m_Shapes.Add(shape);

            Invalidate();
        }

        private void OnSelect(TextLineShape shape)
        {
            // Null clears the whole selection; otherwise only that shape is removed.
            if (shape == null)
                m_Shapes.Clear();
            m_Shapes.Remove(shape);

            Invalidate();
        }

        private void OnPaintMultiSelectRect(System.Drawing.Graphics g)
        {
            if (!IsMultiselect) return;
            System.Drawing.Pen p = new Pen(Color.LimeGreen, 0.1f);
            p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
            // Dotted green box around the whole multiselection, taken from SelectRect.
            g.DrawRectangle(p, SelectRect.X, SelectRect.Y, SelectRect.Width, SelectRect.Height);
        }

        private void OnPaintSelectRect(System.Drawing.Graphics g)
        {
            System.Drawing.Pen p = new Pen(Color.Blue, 0.1f);
            // Blue rubber-band rectangle for the current drag, in blank millimetres.
            g.DrawRectangle(p, SelectRegion.X, SelectRegion.Y, SelectRegion.Width, SelectRegion.Height);
        }

        public PointF TransformPoint(Point point, PointF scale)
        {
            Graphics g = Graphics.FromHwnd(this.Handle);
            // Converts pixels to millimetres by dividing by the zoom and the screen DPI, then
            // multiplying by 25.4 mm per inch; pixel 96 at 96 DPI and scale 2 gives 96/2/96*25.4 =
            // 12.7 mm.
            float x = (float)(point.X / scale.X / g.DpiX * 25.4);
            float y = (float)(point.Y / scale.Y / g.DpiY * 25.4);
            return new PointF((float)x, (float)y);
        }
    }
}
