/*
 * Shows a print preview of envelopes in a Windows Forms window, with paging, zoom, envelope type,
 * odd/even page selection, settings dialogs, data editing and printing. The caller sets Document,
 * DataArr and print_manager before the form loads. Load then restores the window placement, checks
 * the printer, applies the settings and registers SetEnvelopeCount as the print manager's
 * end-of-print callback. Every change goes through the Settings singleton: OnChangeSettings turns
 * the settings into paper size, orientation, preview rows and start page, and RefreshControls
 * copies the current envelope, zoom and settings back into the toolbar and status bar. PrintNow
 * keeps the selected envelope index and a snapshot of print-related settings so it can ask before
 * repeating an identical print.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.IO;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope 
{
	/// <summary>
	/// Summary description for FormPrintPreview.
	/// </summary>
	public class FormPrintPreview : System.Windows.Forms.Form
	{
		#region Controls
		internal System.Windows.Forms.ImageList ilsCommands;
		internal System.Windows.Forms.PrintPreviewControl ctlPreview;
		internal System.Windows.Forms.ToolBar ctlToolbar;
		internal System.Windows.Forms.ToolBar ctlToolbar2;
		internal System.Windows.Forms.Label lblPageNo;
		internal System.Windows.Forms.ComboBox cmbZoom;
		internal System.Windows.Forms.ToolBarButton tbbPrintNow;
		internal System.Windows.Forms.ToolBarButton tbbSeparator1;
		internal System.Windows.Forms.ToolBarButton tbbPrevPage;
		internal System.Windows.Forms.ToolBarButton tbbPageNo;
		internal System.Windows.Forms.ToolBarButton tbbNextPage;
		internal System.Windows.Forms.ToolBarButton tbbSeparator2;
		internal System.Windows.Forms.ToolBarButton tbbPrinterSettings;
		internal System.Windows.Forms.ToolBarButton tbbEnvelopeSettings;
		internal System.Windows.Forms.ToolBarButton tbbEnvelopeData;
		internal System.Windows.Forms.ToolBarButton tbbSeparator3;
		internal System.Windows.Forms.ToolBarButton tbbZoomOut;
		internal System.Windows.Forms.ToolBarButton tbbZoomIndicator;
		internal System.Windows.Forms.ToolBarButton tbbZoomIn;
		internal System.Windows.Forms.StatusBarPanel ctlStatusbarZoom;
		internal System.Windows.Forms.StatusBarPanel ctlStatusbarPrinter;
		internal System.Windows.Forms.StatusBarPanel ctlStatusbarPageNo;
		internal System.Windows.Forms.StatusBarPanel ctlStatusbarStatus;
		internal System.Windows.Forms.StatusBar ctlStatusBar;
		internal System.Windows.Forms.CheckBox checkPageOdd;
		internal System.Windows.Forms.CheckBox checkPageEven;
		#endregion

        internal System.Windows.Forms.Label lOddEven;
        internal System.Windows.Forms.ComboBox cboxEnvelope;

		// Required designer variable.
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Document that is previewed and printed. Load reads its PrinterSettings, so it must be
		/// assigned before the form is shown.
		/// </summary>
		protected PrintDocument m_Document = null;
		/// <summary>
		/// Envelope records, one per envelope. Load takes its Length as the first envelope count,
		/// so it must be set before showing.
		/// </summary>
		protected Data[] m_DataArr;
		/// <summary>
		/// Number of envelopes the user can page through. It starts as the length of m_DataArr and
		/// is replaced later by the count the print manager reports to SetEnvelopeCount; the Next
		/// button and PageDown are disabled at count - 1.
		/// </summary>
		protected int m_EnvelopeCount = 0;
		/// <summary>
		/// Zero-based index of the envelope shown. The preview start page is this value times the
		/// rows per envelope, so with 2 rows envelope 3 starts at page 6.
		/// </summary>
		protected int m_CurrentEnvelope = 0; // Для предварительного просмотра.

		protected bool m_okNoPrinter = false;

		/// <summary>
		/// Supplies envelopes-per-page to EditEnvelopeData and receives the chosen paper size from
		/// OnChangeSettings. Load calls it directly, so it must be non-null before the form loads.
		/// </summary>
		internal ActualEnvelope print_manager = null;
		/// <summary>
		/// Keeps resize and move events from being saved to Settings until Load has run. Without
		/// it, the placement set by InitializeComponent and RestoreFormPlacement would overwrite
		/// the stored values.
		/// </summary>
		private bool m_IsLoaded = false;			
		#region Конструктор с Destructor
        public FormPrintPreview() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();			
            this.m_IsLoaded = false;
		}

		/// <summary>
		/// Write-only. Caches the printer name and paper sizes, and binds the preview only when the
		/// printer settings are valid, so an invalid printer is never previewed.
		/// </summary>
		public PrintDocument Document
        {
            set {
                m_Document = value;
                ReadPrinterSettings(m_Document.PrinterSettings);
                if (ctlPreview != null && m_Document.PrinterSettings.IsValid)
                {
					ctlPreview.Document = m_Document;
                }
            }
		}

		/// <summary>
		/// Write-only. Stores the caller's array reference without copying it, so edits made
		/// through EditData change the caller's records.
		/// </summary>
		public Data[] DataArr {
            set { m_DataArr = value; }
		}

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent() {
            components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPrintPreview));
			this.tbbPrevPage = new System.Windows.Forms.ToolBarButton();
			this.ilsCommands = new System.Windows.Forms.ImageList(this.components);
			this.ctlPreview = new System.Windows.Forms.PrintPreviewControl();
			this.ctlToolbar = new System.Windows.Forms.ToolBar();
			this.tbbPrintNow = new System.Windows.Forms.ToolBarButton();
			this.tbbSeparator1 = new System.Windows.Forms.ToolBarButton();
			this.tbbPageNo = new System.Windows.Forms.ToolBarButton();
			this.tbbNextPage = new System.Windows.Forms.ToolBarButton();
			this.tbbSeparator2 = new System.Windows.Forms.ToolBarButton();
			this.tbbPrinterSettings = new System.Windows.Forms.ToolBarButton();
			this.tbbEnvelopeSettings = new System.Windows.Forms.ToolBarButton();
			this.tbbEnvelopeData = new System.Windows.Forms.ToolBarButton();
			this.tbbSeparator3 = new System.Windows.Forms.ToolBarButton();
			this.tbbZoomOut = new System.Windows.Forms.ToolBarButton();
			this.tbbZoomIndicator = new System.Windows.Forms.ToolBarButton();
			this.tbbZoomIn = new System.Windows.Forms.ToolBarButton();
			this.lblPageNo = new System.Windows.Forms.Label();
			this.cmbZoom = new System.Windows.Forms.ComboBox();
			this.ctlToolbar2 = new System.Windows.Forms.ToolBar();
			this.cboxEnvelope = new System.Windows.Forms.ComboBox();
			this.lOddEven = new System.Windows.Forms.Label();
			this.checkPageOdd = new System.Windows.Forms.CheckBox();
			this.checkPageEven = new System.Windows.Forms.CheckBox();
			this.ctlStatusbarZoom = new System.Windows.Forms.StatusBarPanel();
			this.ctlStatusbarPrinter = new System.Windows.Forms.StatusBarPanel();
			this.ctlStatusbarPageNo = new System.Windows.Forms.StatusBarPanel();
			this.ctlStatusbarStatus = new System.Windows.Forms.StatusBarPanel();
			this.ctlStatusBar = new System.Windows.Forms.StatusBar();
			this.ctlToolbar.SuspendLayout();
			this.ctlToolbar2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarZoom)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPrinter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPageNo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarStatus)).BeginInit();
			this.SuspendLayout();
			// 
			// tbbPrevPage
			// 
			this.tbbPrevPage.ImageIndex = 2;
			this.tbbPrevPage.Name = "tbbPrevPage";
			this.tbbPrevPage.ToolTipText = "Предыдущая страница";
			// 
			// ilsCommands
			// 
			this.ilsCommands.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilsCommands.ImageStream")));
			this.ilsCommands.TransparentColor = System.Drawing.Color.Transparent;
			this.ilsCommands.Images.SetKeyName(0, "");
			this.ilsCommands.Images.SetKeyName(1, "");
			this.ilsCommands.Images.SetKeyName(2, "");
			this.ilsCommands.Images.SetKeyName(3, "");
			this.ilsCommands.Images.SetKeyName(4, "");
			this.ilsCommands.Images.SetKeyName(5, "");
			this.ilsCommands.Images.SetKeyName(6, "");
			this.ilsCommands.Images.SetKeyName(7, "");
			this.ilsCommands.Images.SetKeyName(8, "");
			this.ilsCommands.Images.SetKeyName(9, "");
			this.ilsCommands.Images.SetKeyName(10, "");
			this.ilsCommands.Images.SetKeyName(11, "");
			this.ilsCommands.Images.SetKeyName(12, "");
			this.ilsCommands.Images.SetKeyName(13, "");
			this.ilsCommands.Images.SetKeyName(14, "");
			this.ilsCommands.Images.SetKeyName(15, "");
			this.ilsCommands.Images.SetKeyName(16, "");
			this.ilsCommands.Images.SetKeyName(17, "");
			this.ilsCommands.Images.SetKeyName(18, "");
			this.ilsCommands.Images.SetKeyName(19, "");
			// 
			// ctlPreview
			// 
			this.ctlPreview.AutoZoom = false;
			this.ctlPreview.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctlPreview.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.ctlPreview.Location = new System.Drawing.Point(0, 62);
			this.ctlPreview.Name = "ctlPreview";
			this.ctlPreview.Size = new System.Drawing.Size(828, 536);
			this.ctlPreview.TabIndex = 7;
			this.ctlPreview.UseAntiAlias = true;
			this.ctlPreview.Zoom = 1;
			this.ctlPreview.KeyUp += new System.Windows.Forms.KeyEventHandler(FormPrintPreview_KeyUp);
			// 
			// ctlToolbar
			// 
			this.ctlToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.ctlToolbar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																				   this.tbbPrintNow,
																				   this.tbbSeparator1,
																				   this.tbbPrevPage,
																				   this.tbbPageNo,
																				   this.tbbNextPage,
																				   this.tbbSeparator2,
																				   this.tbbPrinterSettings,
																				   this.tbbEnvelopeSettings,
																				   this.tbbEnvelopeData,
																				   this.tbbSeparator3,
																				   this.tbbZoomOut,
																				   this.tbbZoomIndicator,
																				   this.tbbZoomIn});
			this.ctlToolbar.Controls.Add(this.lblPageNo);
			this.ctlToolbar.Controls.Add(this.cmbZoom);
			this.ctlToolbar.Divider = false;
			this.ctlToolbar.DropDownArrows = true;
			this.ctlToolbar.ImageList = this.ilsCommands;
			this.ctlToolbar.Location = new System.Drawing.Point(0, 4);
			this.ctlToolbar.Name = "ctlToolbar";
			this.ctlToolbar.ShowToolTips = true;
			this.ctlToolbar.Size = new System.Drawing.Size(828, 30);
			this.ctlToolbar.TabIndex = 6;
			this.ctlToolbar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.ctlToolbar.Wrappable = false;
			this.ctlToolbar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(ctlToolbar_ButtonClick);
			this.ctlToolbar.KeyUp += new System.Windows.Forms.KeyEventHandler(FormPrintPreview_KeyUp);
			// 
			// tbbPrintNow
			// 
			this.tbbPrintNow.ImageIndex = 7;
			this.tbbPrintNow.Name = "tbbPrintNow";
			this.tbbPrintNow.Text = "Печатать!";
			this.tbbPrintNow.ToolTipText = "Печатать немедленно";
			// 
			// tbbSeparator1
			// 
			this.tbbSeparator1.Name = "tbbSeparator1";
			this.tbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbPageNo
			// 
			this.tbbPageNo.Enabled = false;
			this.tbbPageNo.Name = "tbbPageNo";
			this.tbbPageNo.Text = "Стр";
			// 
			// tbbNextPage
			// 
			this.tbbNextPage.ImageIndex = 3;
			this.tbbNextPage.Name = "tbbNextPage";
			this.tbbNextPage.ToolTipText = "Следующая страница";
			// 
			// tbbSeparator2
			// 
			this.tbbSeparator2.Name = "tbbSeparator2";
			this.tbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbPrinterSettings
			// 
			this.tbbPrinterSettings.ImageIndex = 8;
			this.tbbPrinterSettings.Name = "tbbPrinterSettings";
			this.tbbPrinterSettings.Text = "Принтер…";
			this.tbbPrinterSettings.ToolTipText = "Настройки принтера";
			// 
			// tbbEnvelopeSettings
			// 
			this.tbbEnvelopeSettings.ImageIndex = 19;
			this.tbbEnvelopeSettings.Name = "tbbEnvelopeSettings";
			this.tbbEnvelopeSettings.Text = "Конверт…";
			this.tbbEnvelopeSettings.ToolTipText = "Настройки конверта";
			// 
			// tbbEnvelopeData
			// 
			this.tbbEnvelopeData.ImageIndex = 9;
			this.tbbEnvelopeData.Name = "tbbEnvelopeData";
			this.tbbEnvelopeData.Text = "Данные (Кому/Куда, От кого/Откуда)…";
			this.tbbEnvelopeData.ToolTipText = "Значения Кому/Куда, От кого/Откуда";
			// 
			// tbbSeparator3
			// 
			this.tbbSeparator3.Name = "tbbSeparator3";
			this.tbbSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbZoomOut
			// 
			this.tbbZoomOut.ImageIndex = 1;
			this.tbbZoomOut.Name = "tbbZoomOut";
			this.tbbZoomOut.ToolTipText = "Уменьшить";
			// 
			// tbbZoomIndicator
			// 
			this.tbbZoomIndicator.Enabled = false;
			this.tbbZoomIndicator.Name = "tbbZoomIndicator";
			this.tbbZoomIndicator.Text = "10%";
			// 
			// tbbZoomIn
			// 
			this.tbbZoomIn.ImageIndex = 0;
			this.tbbZoomIn.Name = "tbbZoomIn";
			this.tbbZoomIn.ToolTipText = "Увеличить";
			// 
			// lblPageNo
			// 
			this.lblPageNo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lblPageNo.Location = new System.Drawing.Point(156, 8);
			this.lblPageNo.Name = "lblPageNo";
			this.lblPageNo.Size = new System.Drawing.Size(60, 17);
			this.lblPageNo.TabIndex = 6;
			this.lblPageNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// cmbZoom
			// 
			this.cmbZoom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.cmbZoom.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.cmbZoom.Items.AddRange(new object[] {
													"500%",
													"200%",
													"150%",
													"100%",
													"75%",
													"50%",
													"25%",
													"10%"});
			this.cmbZoom.Location = new System.Drawing.Point(280, 4);
			this.cmbZoom.Name = "cmbZoom";
			this.cmbZoom.Size = new System.Drawing.Size(60, 21);
			this.cmbZoom.TabIndex = 2;
			this.cmbZoom.TabStop = false;
			this.cmbZoom.TextChanged += new System.EventHandler(cmbZoom_TextChanged);
			// 
			// ctlToolbar2
			// 
			this.ctlToolbar2.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.ctlToolbar2.AutoSize = false;
			this.ctlToolbar2.Controls.Add(this.cboxEnvelope);
			this.ctlToolbar2.Controls.Add(this.lOddEven);
			this.ctlToolbar2.Controls.Add(this.checkPageOdd);
			this.ctlToolbar2.Controls.Add(this.checkPageEven);
			this.ctlToolbar2.Divider = false;
			this.ctlToolbar2.DropDownArrows = true;
			this.ctlToolbar2.ImageList = this.ilsCommands;
			this.ctlToolbar2.Location = new System.Drawing.Point(0, 34);
			this.ctlToolbar2.Name = "ctlToolbar2";
			this.ctlToolbar2.ShowToolTips = true;
			this.ctlToolbar2.Size = new System.Drawing.Size(828, 28);
			this.ctlToolbar2.TabIndex = 7;
			this.ctlToolbar2.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.ctlToolbar2.Wrappable = false;
			// 
			// cboxEnvelope
			// 
            this.cboxEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboxEnvelope.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.cboxEnvelope.Location = new System.Drawing.Point(7, 2);
            this.cboxEnvelope.MaxDropDownItems = 30;
            this.cboxEnvelope.Name = "cboxEnvelope";
            this.cboxEnvelope.Size = new System.Drawing.Size(420, 21);
			this.cboxEnvelope.TabIndex = 2;
			this.cboxEnvelope.TabStop = false;
            this.cboxEnvelope.SelectionChangeCommitted += new System.EventHandler(cboxEnvelope_SelectionChangeCommitted);
			// 
			// lOddEven
			// 
			this.lOddEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lOddEven.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lOddEven.Location = new System.Drawing.Point(450, 6);
			this.lOddEven.Name = "lOddEven";
			this.lOddEven.Size = new System.Drawing.Size(105, 16);
			this.lOddEven.TabIndex = 20;
			this.lOddEven.Text = "Печатать страницы:";
			// 
			// checkPageOdd
			// 
			this.checkPageOdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPageOdd.Location = new System.Drawing.Point(570, 6);
			this.checkPageOdd.Name = "checkPageOdd";
			this.checkPageOdd.Size = new System.Drawing.Size(70, 16);
			this.checkPageOdd.TabIndex = 18;
			this.checkPageOdd.TabStop = false;
			this.checkPageOdd.Text = "нечётные";
			this.checkPageOdd.Click += new System.EventHandler(checkPageOdd_Click);
			// 
			// checkPageEven
			// 
			this.checkPageEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPageEven.Location = new System.Drawing.Point(650, 6);
			this.checkPageEven.Name = "checkPageEven";
			this.checkPageEven.Size = new System.Drawing.Size(60, 16);
			this.checkPageEven.TabIndex = 19;
			this.checkPageEven.TabStop = false;
			this.checkPageEven.Text = "чётные";
			this.checkPageEven.Click += new System.EventHandler(checkPageEven_Click);
			// 
			// ctlStatusbarZoom
			// 
			this.ctlStatusbarZoom.Name = "ctlStatusbarZoom";
			this.ctlStatusbarZoom.Text = "Масштаб:";
			this.ctlStatusbarZoom.Width = 110;
			// 
			// ctlStatusbarPrinter
			// 
			this.ctlStatusbarPrinter.Name = "ctlStatusbarPrinter";
			this.ctlStatusbarPrinter.Text = "Printer";
			this.ctlStatusbarPrinter.Width = 175;
			// 
			// ctlStatusbarPageNo
			// 
			this.ctlStatusbarPageNo.Name = "ctlStatusbarPageNo";
			this.ctlStatusbarPageNo.Text = "Стр.";
			// 
			// ctlStatusbarStatus
			// 
			this.ctlStatusbarStatus.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.ctlStatusbarStatus.Name = "ctlStatusbarStatus";
			this.ctlStatusbarStatus.Width = 426;
			// 
			// ctlStatusBar
			// 
			this.ctlStatusBar.Location = new System.Drawing.Point(0, 598);
			this.ctlStatusBar.Name = "ctlStatusBar";
			this.ctlStatusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																				   this.ctlStatusbarStatus,
																				   this.ctlStatusbarPrinter,
																				   this.ctlStatusbarPageNo,
																				   this.ctlStatusbarZoom});
			this.ctlStatusBar.ShowPanels = true;
			this.ctlStatusBar.Size = new System.Drawing.Size(828, 20);
			this.ctlStatusBar.TabIndex = 5;
			// 
			// FormPrintPreview
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.ClientSize = new System.Drawing.Size(828, 618);
			this.Controls.Add(this.ctlPreview);
			this.Controls.Add(this.ctlToolbar2);
			this.Controls.Add(this.ctlToolbar);
			this.Controls.Add(this.ctlStatusBar);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.Name = "FormPrintPreview";
			this.Padding = new System.Windows.Forms.Padding(0, 4, 0, 0);
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Печать конверта — Предварительный просмотр";
			this.Closing += new System.ComponentModel.CancelEventHandler(FormPrintPreview_Closing);
			this.Load += new System.EventHandler(FormPrintPreview_Load);
			this.LocationChanged += new System.EventHandler(FormPrintPreview_PlacementChanged);
			this.SizeChanged += new System.EventHandler(FormPrintPreview_PlacementChanged);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(FormPrintPreview_KeyUp);
			this.ctlToolbar.ResumeLayout(false);
			this.ctlToolbar2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarZoom)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPrinter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPageNo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarStatus)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

        /// <summary>
        /// Applies the size and position stored in Settings, then maximizes if s.nl is set. Load
        /// calls it before setting m_IsLoaded, so the events it raises are not written back.
        /// </summary>
        private void RestoreFormPlacement()
        {
            Settings s=Settings.GetInstance();
            this.Width = s.ni;
            this.Height = s.nj;
            this.Left = s.nk;
            this.Top = s.b;
            if (s.nl) {
                this.WindowState = FormWindowState.Maximized;
            }
        }


        /// <summary>
        /// Warns that no default printer is set, opens the printer dialog so one can be chosen,
        /// then refreshes the display. Used on load and after a print fails while the printer is
        /// invalid.
        /// </summary>
        private void OnPrinterNotValid()
        {
            CommonUtils.AlertWarning(null,"Принтер по умолчанию не установлен.\r\nДля того чтобы печатать, необходимо определить принтер.");
            EditPrinterSettings();
            this.RefreshControls();
        }

		/// <summary>
		/// Static events raised by any instance, with that instance as sender, when it loads or
		/// starts closing.
		/// </summary>
		public static event EventHandler StaticOnLoad;
		public static event EventHandler StaticOnClosing;

        /// <summary>
        /// Steps run in order: placement, overlays, printer check, preview binding, applying
        /// settings, static event, then the end-of-print callback.
        /// </summary>
        private void FormPrintPreview_Load(object sender, EventArgs e)
        {
            RestoreFormPlacement();
            this.m_IsLoaded = true;
            Settings s=Settings.GetInstance();
            // Button 3 is the PageNo placeholder; the label is placed over its rectangle so the
            // page text appears inside the toolbar.
            Rectangle rr = ctlToolbar.Buttons[3].Rectangle;
            lblPageNo.Location  = rr.Location;
            lblPageNo.Size      = rr.Size;
            lblPageNo.BringToFront();
            m_EnvelopeCount = m_DataArr.Length;
            // Button 11 is the ZoomIndicator placeholder; the combo is centred on it vertically,
            // for example a 22-pixel button and 21-pixel combo give an offset of (22-21)/2 = 0.
            rr=ctlToolbar.Buttons[11].Rectangle;
            cmbZoom.Left  = rr.Left;
            cmbZoom.Top   = rr.Top+(rr.Height-cmbZoom.Height)/2;
            cmbZoom.Size  = rr.Size;
            cmbZoom.BringToFront();
            if (!m_Document.PrinterSettings.IsValid) {
                OnPrinterNotValid();
            }
			if (m_Document != null && m_Document.PrinterSettings.IsValid)
            {
                ctlPreview.Document = m_Document;
                this.RefreshControls();
			}
            // Runs even if the printer stays invalid, so paper size, rows and start page are set
            // up before the first render.
            OnChangeSettings();
			if (FormPrintPreview.StaticOnLoad != null)
                FormPrintPreview.StaticOnLoad(this, new EventArgs());


            // From here on, the print manager can report the real envelope count through
            // SetEnvelopeCount.
            print_manager.SetEndPrintDelegate(new ActualEnvelope.EndPrintDelegate(this.SetEnvelopeCount));
        }

        /// <summary>
        /// Saves the maximized flag unless the window is minimized, so minimizing keeps the last
        /// state. Bounds are saved only in the Normal state, so the maximized size never replaces
        /// the restore size.
        /// </summary>
        private void FormPrintPreview_PlacementChanged(object sender, EventArgs e) {
            Settings s=Settings.GetInstance();
            if (this.m_IsLoaded) {
                if (this.WindowState != FormWindowState.Minimized) {
                    s.nl = this.WindowState == FormWindowState.Maximized;
                }
                if (WindowState==FormWindowState.Normal)	{
                    s.ni = this.Width;
                    s.nj = this.Height;
                    s.nk = this.Left;
                    s.b  = this.Top;
                }
            }
        }

        /// <summary>
        /// Reentrancy guard: setting cmbZoom.Text raises TextChanged, whose handler calls back into
        /// RefreshControls; the nested call returns at once. Nothing is refreshed while the form is
        /// hidden.
        /// </summary>
        bool m_Refreshing = false;
		private void RefreshControls() {
			if(Visible && !this.m_Refreshing) 
			{
				m_Refreshing = true;
                // Page numbers shown to the user are 1-based: envelope 0 shows as page 1.
                int pageNo = m_CurrentEnvelope + 1;
                Settings s=Settings.GetInstance();

                lblPageNo.Text = string.Format("Стр. {0}", pageNo);
                ctlStatusbarPageNo.Text = string.Format("Страница: {0}", pageNo);

                this.UpdatePaginationButtons();

                // Rounds the zoom to a whole percent, for example 0.7071 becomes 71. Writing that
                // text to the combo makes its TextChanged handler set Zoom to 0.71.
                int zoomPercent = Convert.ToInt32(ctlPreview.Zoom * 100.0);
                cmbZoom.Text = string.Format("{0}%", zoomPercent);
                ctlStatusbarZoom.Text = string.Format("Масштаб: {0}%", zoomPercent);
                ctlStatusbarPrinter.Text = (m_Document == null) ? String.Empty : this.printer_name;

                EnvelopeSize envelopeSize = s.AEnvelopeSize;
                ctlStatusbarStatus.Text = UCCommons.BuildEnvelopeString(envelopeSize, printer_paper_sizes);

                // Rebuilds the envelope list on every refresh from the cached printer paper sizes,
                // then updates the image path of whichever spec is selected.
                this.FillEnvelopeList();

                EnvelopeSpec envSpec = (EnvelopeSpec)cboxEnvelope.SelectedItem;
                if (envSpec != null) {
                    envSpec.UpdateManagerImagePath();
                }

                // Mirrors the stored odd/even page choice into the check boxes; these assignments
                // don't raise Click, so the settings are not rewritten.
                checkPageEven.Checked = (s.APageEven);
                checkPageOdd.Checked = (s.APageOdd);

				m_Refreshing = false;
			}
        }


        /// <summary>
        /// Buttons 2 and 4 are PrevPage and NextPage, as in ToolbarButtonIndex. With 3 envelopes,
        /// index 0 disables Prev and index 2 disables Next; with 0 envelopes both are disabled.
        /// </summary>
        private void UpdatePaginationButtons()
        {
            if (ctlToolbar.Buttons.Count >= 4)
            {
				ToolBar.ToolBarButtonCollection bc = ctlToolbar.Buttons;
                Settings s = Settings.GetInstance();
                bc[2].Enabled = m_CurrentEnvelope > 0;
                bc[4].Enabled = m_CurrentEnvelope < m_EnvelopeCount - 1;
            }

        }

        /// <summary>
        /// Lets the caller block editing of the envelope data from this window.
        /// </summary>
        public void DisableDataChange()
        {
            tbbEnvelopeData.Enabled = false;
        }

		/// <summary>
		/// Must match the order of the buttons passed to AddRange, because the click handler maps a
		/// button's position to this enum. Load also relies on positions 3 and 11.
		/// </summary>
		private enum ToolbarButtonIndex
		{
			PrintNow = 0,
			Separator1,
			PrevPage,
			PageNo,
			NextPage,
			Separator2,
			EditPrinterSettings,
			EditEnvelopeSettings,
			EditEnvelopeData,
			Separator3,
			ZoomOut,
			ZoomIndicator,
			ZoomIn,
		}

        /// <summary>
        /// Separators, placeholders and disabled buttons match no case and do nothing. Every click
        /// ends with a refresh so the page number, zoom and pagination buttons stay in sync.
        /// </summary>
        private void ctlToolbar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            switch ((ToolbarButtonIndex)ctlToolbar.Buttons.IndexOf(e.Button))
            {
                case ToolbarButtonIndex.PrintNow:
                    PrintNow();
                    break;
                case ToolbarButtonIndex.EditEnvelopeSettings:
                    EditEnvelopeSettings();
                    break;
                case ToolbarButtonIndex.EditPrinterSettings:
                    EditPrinterSettings();
                    break;
                case ToolbarButtonIndex.ZoomOut:
                    ZoomOut();
                    break;
                case ToolbarButtonIndex.ZoomIn:
                    ZoomIn();
                    break;
                case ToolbarButtonIndex.PrevPage:
                    PrevPage();
                    break;
                case ToolbarButtonIndex.NextPage:
                    NextPage();
                    break;
                case ToolbarButtonIndex.EditEnvelopeData:
                    EditEnvelopeData();
                    break;
            }
			RefreshControls(); 
        }

        private bool IsForm119(EnvelopeSize sz)
        {
            return EnvelopeMetrics.IsForm119(sz);
        }
        /// <summary>
        /// Returns how many preview pages one envelope takes. For a custom blank it returns 2 only
        /// when both odd and even pages are selected and the blank has two pages, otherwise 1. For
        /// other sizes, a form 119 envelope with both page types selected gives 2.
        /// </summary>
        private int GetPageRows(EnvelopeSize sz){
            Settings s=Settings.GetInstance();
            bool iscustomblank = CustomBlank.Manager.Instance.CurrentIndex >= 0;
            bool issecondform = iscustomblank && CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2;
            if (iscustomblank) {
                if (!s.APageEven || !s.APageOdd) return 1;
                if (!issecondform) return 1;
                return 2;
            }

            if (IsForm119(sz)) {
                if (s.APageEven && s.APageOdd) return 2;
            }
            if (issecondform) {
                return 2;
            }
            return 1;
        }

        /// <summary>
        /// Does no bounds check of its own: the Next button's enabled state and the KeyUp check
        /// keep the index below m_EnvelopeCount. With 2 rows, going from envelope 1 to 2 sets
        /// StartPage to 4.
        /// </summary>
        private void NextPage()
        {
            m_CurrentEnvelope++;
            Settings s=Settings.GetInstance();
            int rows = this.GetPageRows(s.AEnvelopeSize);
            ctlPreview.StartPage = m_CurrentEnvelope * rows;
        }
        
        /// <summary>
        /// Mirror of NextPage; callers keep the index at 0 or above.
        /// </summary>
        private void PrevPage()
        {
            m_CurrentEnvelope--;
            Settings s=Settings.GetInstance();
            int rows=this.GetPageRows(s.AEnvelopeSize);
            ctlPreview.StartPage = m_CurrentEnvelope * rows;
        }




        /// <summary>
        /// Dividing by √2 twice halves the zoom. From 1.0 the steps are 0.707, 0.5, …, 0.125, and
        /// the next step (0.088) is held at the 0.1 floor.
        /// </summary>
        private void ZoomOut()
        {
            double factor=ctlPreview.Zoom / Math.Sqrt(2);
            ctlPreview.Zoom = (factor >= 0.1) ? factor : 0.1;
        }

        /// <summary>
        /// Multiplies by √2 with a ceiling of 5, so 4.0 would become 5.66 and is held at 5.
        /// </summary>
        private void ZoomIn()
        {
            
            double factor=ctlPreview.Zoom * Math.Sqrt(2);
            ctlPreview.Zoom = (factor <= 5) ? factor : 5;

        }


        /// <summary>
        /// A notification spec forces odd pages only; any other spec selects both. The click
        /// handlers are called directly so the page choice is written to Settings, because setting
        /// Checked in code does not raise Click.
        /// </summary>
        private void cboxEnvelope_SelectionChangeCommitted(object sender, EventArgs e)
        {
            Settings s = Settings.GetInstance();
            CustomBlank.Manager mngr = CustomBlank.Manager.Instance;
            EnvelopeSpec envSpec = (EnvelopeSpec)cboxEnvelope.SelectedItem;

            if (envSpec.isNotify) {
                checkPageEven.Checked = false;
                this.checkPageEven_Click(this, e); // выключ. Чётные
                checkPageOdd.Checked = true; // Нечётные
                this.checkPageOdd_Click(this, e);
            } else {
                checkPageOdd.Checked = true;
                checkPageEven.Checked = true;
                this.checkPageOdd_Click(this, e); // включ. Нечётные
                this.checkPageEven_Click(this, e); // включ. Чётные
            }

            // After the page choice is set, the spec's image path, envelope size and custom blank
            // index are applied. Then the default offsets for that size are reset and the notify
            // flag is passed to the data form before saving.
            envSpec.UpdateManagerImagePath();

            s.AEnvelopeSize = envSpec.Type;
            mngr.CurrentIndex = envSpec.iCustomBlank;

            Settings.DefaultEnvOffset(s, s.AEnvelopeSize);
            FormEnvelopeData.isNotify = envSpec.isNotify;
            

            s.SaveSettings();
            OnChangeSettings();

        }

        /// <summary>
        /// Makes the odd/even handlers non-reentrant: a nested call while one is running skips the
        /// settings update.
        /// </summary>
        private bool m_CheckChanging = false;
        /// <summary>
        /// Keeps at least one page type selected: clearing odd while even is already off turns even
        /// back on. Whenever both are checked, reversed printing is turned off; this runs even on a
        /// nested call.
        /// </summary>
        private void checkPageOdd_Click(object sender, EventArgs e) {
            Settings s = Settings.GetInstance();

            if (this.checkPageEven.Checked && this.checkPageOdd.Checked) {
                s.APrintReversed = false;
            }

            if (!m_CheckChanging) {
                m_CheckChanging = true;
                s.APageOdd = checkPageOdd.Checked;
                if (!s.APageOdd && !s.APageEven) {
                    s.APageEven = true;
                    checkPageEven.Checked = true;
                }

                s.SaveSettings();
                OnChangeSettings();
                m_CheckChanging = false;
            }
        }

        /// <summary>
        /// Mirror of checkPageOdd_Click: clearing even while odd is off turns odd back on.
        /// </summary>
        private void checkPageEven_Click(object sender, EventArgs e)
        {
            Settings s=Settings.GetInstance();
            if (checkPageEven.Checked && checkPageOdd.Checked) {
                s.APrintReversed = false;
            }

            if (!m_CheckChanging) {
                m_CheckChanging = true;
                s.APageEven = checkPageEven.Checked;
                if (!s.APageOdd && !s.APageEven) {
                    s.APageOdd = true;
                    checkPageOdd.Checked = true;
                }
                s.SaveSettings();
                OnChangeSettings();
                m_CheckChanging = false;
            }
        }


        private void FillEnvelopeList()
        {
            Settings s=Settings.GetInstance();
            Fix.EnvelopeSpecFix.FillEnvelopeCombo(cboxEnvelope, printer_paper_sizes, s.AIgnoreSize, s.AFixSizeA4);
        }

        /// <summary>
        /// Expects a selected item; it reads Type from the selected spec.
        /// </summary>
        public EnvelopeSize GetCurrentEnvelopeSize(){
            EnvelopeSpec envSpec=(EnvelopeSpec)cboxEnvelope.SelectedItem;
            return envSpec.Type;
        }
        /// <summary>
        /// OnChangeSettings is hooked to the dialog's ChangeEvent so the preview updates while the
        /// dialog is open. It runs once more on OK, and the handler is removed afterwards so that
        /// dialog no longer reaches this form.
        /// </summary>
        private void EditEnvelopeSettings()
        {
            FormSettings f=new FormSettings(this.m_Document);
            FormSettings.ChangeHandler handler=new FormSettings.ChangeHandler(OnChangeSettings);
            f.ChangeEvent+=handler;
            if (f.ShowDialog(this)==DialogResult.OK) OnChangeSettings();
            f.ChangeEvent-=handler;
        }

        #region Printer Settings
        /// <summary>
        /// Cached from the last valid PrinterSettings. They feed the status bar, the envelope list
        /// and the paper size chosen in OnChangeSettings.
        /// </summary>
        string printer_name = "";
        ArrayList printer_paper_sizes = new ArrayList();
        bool isPrinterValid = true;
        /// <summary>
        /// For an invalid printer, only the validity flag changes; the previous name and paper
        /// sizes are kept.
        /// </summary>
        private void ReadPrinterSettings(PrinterSettings ps)
        {
            isPrinterValid = ps.IsValid;
            if (isPrinterValid) {
                printer_name = ps.PrinterName;
                printer_paper_sizes.Clear();
                System.Collections.IEnumerable sizes=ps.PaperSizes;
                foreach (PaperSize s in sizes) printer_paper_sizes.Add(s);
            }
        }
        /// <summary>
        /// On Cancel nothing changes. On OK the dialog's settings replace the document's, the cache
        /// is reread, the preview is bound again only if the printer is valid, and OnChangeSettings
        /// picks a paper size from the new printer's list.
        /// </summary>
        private void EditPrinterSettings()
        {
            PrintDialog dialog=new PrintDialog();
            dialog.Document= this.m_Document;
            if (dialog.ShowDialog(this)==DialogResult.OK) {
                if (m_Document == null) {
                    ctlStatusbarPrinter.Text = String.Empty;
                } else {
                    m_Document.PrinterSettings = dialog.PrinterSettings;
                    ReadPrinterSettings(dialog.PrinterSettings);
                    ctlStatusbarPrinter.Text = printer_name;
                    if (m_Document.PrinterSettings.IsValid)  {
                        ctlPreview.Document = m_Document;
                    }
                }
                OnChangeSettings();
            }
        }
        #endregion
        /// <summary>
        /// Accepts "150%" or "150". Text that doesn't parse, such as a half-typed value, and values
        /// outside 10–500 are ignored. "75%" sets Zoom to 0.75, then focus returns to the preview
        /// so the paging keys work.
        /// </summary>
        private void cmbZoom_TextChanged(object sender, EventArgs e)
        {
            string text=cmbZoom.Text.Replace("%", String.Empty);
            double zoom = 100.0;
            try {
                zoom = Double.Parse(text);
            } catch {
                return;
            }
            if (zoom < 10 | zoom > 500) {
                return;
            }
            
            ctlPreview.Zoom  = zoom / 100.0;
            this.RefreshControls();
            ctlPreview.Focus();
        }

        /// <summary>
        /// Numpad plus and minus zoom from anywhere. PageDown and PageUp page only while the
        /// preview has focus, and only within 0 to m_EnvelopeCount - 1.
        /// </summary>
        private void FormPrintPreview_KeyUp(object sender, KeyEventArgs e) {
            if (e.KeyValue == (int)Keys.Add) ZoomIn();
            else if (e.KeyValue == (int)Keys.Subtract) ZoomOut();
            if (ctlPreview.ContainsFocus) {
                if (e.KeyValue == (int)Keys.PageDown && m_CurrentEnvelope < m_EnvelopeCount -1) NextPage();
                if (e.KeyValue == (int)Keys.PageUp && m_CurrentEnvelope > 0) PrevPage();
                this.RefreshControls();
            }
        }
        

        /// <summary>
        /// Index of the envelope spec last printed; -1 means nothing has been printed since the
        /// last print attempt began.
        /// </summary>
        private int previousIndexEnvSpec = -1;
        private System.Collections.Generic.Dictionary<string,object> printKeys = new System.Collections.Generic.Dictionary<string,object>();

        /// <summary>
        /// Dictionary.Add throws on a duplicate key, so this needs an empty dictionary; PrintNow
        /// replaces it before printing. The keys must be the same ones IsSamePrintKeys reads.
        /// </summary>
        private void SavePrintKeys(Settings settings) {
            this.printKeys.Add("ADrawFrames", settings.ADrawFrames);
            this.printKeys.Add("AIgnoreSize", settings.AIgnoreSize);
            this.printKeys.Add("AFixSizeA4", settings.AFixSizeA4);
            this.printKeys.Add("AHighlightPage", settings.AHighlightPage);
            this.printKeys.Add("AHighlightPrintableArea", settings.AHighlightPrintableArea);
            this.printKeys.Add("ATranspose", settings.ATranspose);
            this.printKeys.Add("ALogoFilename", settings.ALogoFilename);
            this.printKeys.Add("ALogoX", settings.ALogoX);
            this.printKeys.Add("ALogoY", settings.ALogoY);
            this.printKeys.Add("AWidthLogo", settings.AWidthLogo);
            this.printKeys.Add("AHeightLogo", settings.AHeightLogo);
            this.printKeys.Add("ALogoAligmnentV", settings.ALogoAligmnentV);
            this.printKeys.Add("ALogoAligmnentH", settings.ALogoAligmnentH);
            this.printKeys.Add("ADrawLogo", settings.ADrawLogo);
            this.printKeys.Add("ALogoFill", settings.ALogoFill);
            this.printKeys.Add("ALogoKeepProportion", settings.ALogoKeepProportion);
            this.printKeys.Add("ALogoUseImageSize", settings.ALogoUseImageSize);
            this.printKeys.Add("AXEnvOffset", settings.AXEnvOffset);
            this.printKeys.Add("AEnvAligmnentH", settings.AEnvAligmnentH);
            this.printKeys.Add("AEnvAligmnentV", settings.AEnvAligmnentV);
            this.printKeys.Add("AEvenOdd", settings.AEvenOdd);
            this.printKeys.Add("APageOdd", settings.APageOdd);
            this.printKeys.Add("APageEven", settings.APageEven);
            this.printKeys.Add("APrintSomeEnv", settings.APrintSomeEnv);
            this.printKeys.Add("APrintBorder", settings.APrintBorder);
            this.printKeys.Add("APrintReversed", settings.APrintReversed);
            this.printKeys.Add("AMarginLeft", settings.AMarginLeft);
            this.printKeys.Add("AMarginTop", settings.AMarginTop);
            this.printKeys.Add("AMarginRight", settings.AMarginRight);
            this.printKeys.Add("AMarginBottom", settings.AMarginBottom);
            this.printKeys.Add("AAddNumberToNot", settings.AAddNumberToNote);
            this.printKeys.Add("AAddNoteToAddress", settings.AAddNoteToAddress);
        }

        /// <summary>
        /// Each cast unboxes the stored value, so the cast type must match the type saved in
        /// SavePrintKeys. Floats are compared exactly and strings by value. PrintNow calls this
        /// only after a completed print has filled the snapshot.
        /// </summary>
        private bool IsSamePrintKeys(Settings settings) {
            if ((bool)this.printKeys["ADrawFrames"] != settings.ADrawFrames) {
                return false;
            }
            if ((bool)this.printKeys["AIgnoreSize"] != settings.AIgnoreSize) {
                return false;
            }
            if ((bool)this.printKeys["AFixSizeA4"] != settings.AFixSizeA4) {
                return false;
            }
            if ((bool)this.printKeys["AHighlightPage"] != settings.AHighlightPage) {
                return false;
            }
            if ((bool)this.printKeys["AHighlightPrintableArea"] != settings.AHighlightPrintableArea) {
                return false;
            }
            if ((bool)this.printKeys["ATranspose"] != settings.ATranspose) {
                return false;
            }
            if ((string)this.printKeys["ALogoFilename"] != settings.ALogoFilename) {
                return false;
            }
            if ((float)this.printKeys["ALogoX"] != settings.ALogoX) {
                return false;
            }
            if ((float)this.printKeys["ALogoY"] != settings.ALogoY) {
                return false;
            }
            if ((float)this.printKeys["AWidthLogo"] != settings.AWidthLogo) {
                return false;
            }
            if ((float)this.printKeys["AHeightLogo"] != settings.AHeightLogo) {
                return false;
            }
            if ((AlignMode)this.printKeys["ALogoAligmnentV"] != settings.ALogoAligmnentV) {
                return false;
            }
            if ((AlignMode)this.printKeys["ALogoAligmnentH"] != settings.ALogoAligmnentH) {
                return false;
            }
            if ((bool)this.printKeys["ADrawLogo"] != settings.ADrawLogo) {
                return false;
            }
            if ((bool)this.printKeys["ALogoFill"] != settings.ALogoFill) {
                return false;
            }
            if ((bool)this.printKeys["ALogoKeepProportion"] != settings.ALogoKeepProportion) {
                return false;
            }
            if ((bool)this.printKeys["ALogoUseImageSize"] != settings.ALogoUseImageSize) {
                return false;
            }
            if ((float)this.printKeys["AXEnvOffset"] != settings.AXEnvOffset) {
                return false;
            }
            if ((AlignMode)this.printKeys["AEnvAligmnentH"] != settings.AEnvAligmnentH) {
                return false;
            }
            if ((AlignMode)this.printKeys["AEnvAligmnentV"] != settings.AEnvAligmnentV) {
                return false;
            }
            if ((bool)this.printKeys["AEvenOdd"] != settings.AEvenOdd) {
                return false;
            }
            if ((bool)this.printKeys["APageOdd"] != settings.APageOdd) {
                return false;
            }
            if ((bool)this.printKeys["APageEven"] != settings.APageEven) {
                return false;
            }
            if ((bool)this.printKeys["APrintSomeEnv"] != settings.APrintSomeEnv) {
                return false;
            }
            if ((bool)this.printKeys["APrintBorder"] != settings.APrintBorder) {
                return false;
            }
            if ((bool)this.printKeys["APrintReversed"] != settings.APrintReversed) {
                return false;
            }
            if ((float)this.printKeys["AMarginLeft"] != settings.AMarginLeft) {
                return false;
            }
            if ((float)this.printKeys["AMarginTop"] != settings.AMarginTop) {
                return false;
            }
            if ((float)this.printKeys["AMarginRight"] != settings.AMarginRight) {
                return false;
            }
            if ((float)this.printKeys["AMarginBottom"] != settings.AMarginBottom) {
                return false;
            }
            if ((bool)this.printKeys["AAddNumberToNot"] != settings.AAddNumberToNote) {
                return false;
            }
            if ((bool)this.printKeys["AAddNoteToAddress"] != settings.AAddNoteToAddress) {
                return false;
            }
            return true;
        }

        /// <summary>
        /// If the same spec is selected and every print setting equals the snapshot, the user is
        /// asked before printing again. Otherwise, or on Yes, the document is printed and a new
        /// snapshot is taken.
        /// </summary>
        private void PrintNow()
        {
            bool print = true;
            Settings settings = Settings.GetInstance();

            if (this.previousIndexEnvSpec != -1 &&
                this.printKeys != null && cboxEnvelope.SelectedIndex == this.previousIndexEnvSpec &&
                this.IsSamePrintKeys(settings)) {
                print = Alert.YesNo(this,
                    "Выбранные документы с текущими настройками уже были распечатаны, повторить печать?");
            }
            if (print) {
                // Cleared before printing, so if the print fails the next attempt doesn't prompt.
                this.printKeys = new System.Collections.Generic.Dictionary<string, object>();
                this.previousIndexEnvSpec = -1;

                bool isError = false;
                // GetKeyState returns a negative value while a key is held down, so a test print
                // is offered only when Shift and Ctrl are both held.
                bool debug = ((CommonUtils.GetKeyState((int)Keys.ShiftKey) < 0) && (CommonUtils.GetKeyState((int)Keys.ControlKey) < 0));
                try {
                    RealGraphicPrinter.Debug = debug && CommonUtils.AlertYesNo(this,"Хотите произвести тестовую печать?");
                    m_Document.Print();
                    this.previousIndexEnvSpec = cboxEnvelope.SelectedIndex;

                    this.SavePrintKeys(settings);
                } catch (Exception ee) {
                    log.Error("FormPrintPreview_KeyUp", ee);
                    // Errors are passed on when the printer was valid. With an invalid printer the
                    // error is noted, and the printer dialog is offered after the finally block.
                    if (isPrinterValid) {
                        throw ee;
                    } else {
                        isError = true;
                    }
                } finally {
                    // In test mode, whether or not printing succeeded, the logs are collected,
                    // zipped, wrapped in an .eml message from the embedded MailTemplate.txt, and
                    // opened through the shell.
                    if (RealGraphicPrinter.Debug) {
                        RealGraphicPrinter.Debug = false;

                        ArrayList debugFiles = new ArrayList();

                        string backup = Path.Combine(Settings.DirectoryLogs, "PrintEnvelopeLog.zip");
                        string pe_log = Path.Combine(Settings.DirectoryLogs, "PrintEnvelope.DLL.pe.log.txt");
                        string pe_png = Path.Combine(Settings.DirectoryLogs, "PrintEnvelope.DLL.pe.png");
                        // Each file ending in "log" gets a .txt copy, replacing an older copy, and
                        // the copy is what goes into the zip.
                        foreach (string f in Directory.GetFiles(Settings.DirectoryLogs, "*log")) {
                            debugFiles.Add(f + ".txt");
                            if (File.Exists(f + ".txt")) File.Delete(f + ".txt");
                            File.Copy(f, f + ".txt");
                        }
                        if (File.Exists(pe_log)) debugFiles.Add(pe_log);
                        if (File.Exists(pe_png)) debugFiles.Add(pe_png);

                        ConstrUtils.CompressFiles(backup, (string[])debugFiles.ToArray(typeof(string)));

                        Type t = this.GetType();
                        System.Reflection.Assembly a = t.Assembly;
                        Stream mailTemplateStream = a.GetManifestResourceStream(t, "MailTemplate.txt");
                        StreamReader reader = new StreamReader(mailTemplateStream);
                        string txtMessage = reader.ReadToEnd();

                        txtMessage = txtMessage.Replace("$to", "info@envelope-support.example");
                        txtMessage = txtMessage.Replace("$subject", "Печать конвертов!");
                        txtMessage = txtMessage.Replace("$date", DateTime.Now.ToString());
                        txtMessage = txtMessage.Replace("$text", "Лог файл программы Печать конвертов!");
                        txtMessage = txtMessage.Replace("$html", "<h1>Лог файл программы Печать конвертов!</h1>");

                        FileStream fs = File.OpenRead(backup);
                        byte[] data=new byte[0];
                        // Reads the whole zip into one buffer sized to its length, then encodes it
                        // as base64 for the message body.
                        while (fs.Position != fs.Length) {
                            data = new byte[fs.Length];
                            fs.Read(data, 0, (int)fs.Length);
                        }
                        fs.Close();
                        string base64 = Convert.ToBase64String(data);

                        // "$filecontent" must be replaced before "$file", because "$file" is a
                        // prefix of it and replacing it first would break the longer placeholder.
                        txtMessage = txtMessage.Replace("$filecontent", base64);
                        txtMessage = txtMessage.Replace("$file", Path.GetFileName(backup));

                        string mailfile = backup + ".eml";

                        if (File.Exists(mailfile)) File.Delete(mailfile);
                        StreamWriter writer = new StreamWriter(backup + ".eml");
                        writer.Write(txtMessage);
                        writer.Close();

                        // UseShellExecute opens the .eml with whatever program the system
                        // associates with that file type.
                        System.Diagnostics.ProcessStartInfo p = new System.Diagnostics.ProcessStartInfo(mailfile);
                        p.UseShellExecute = true;
                        System.Diagnostics.Process.Start(p);

                    }
                }

                if (isError) this.OnPrinterNotValid();
            }

        }

        /// <summary>
        /// Takes the records on the current preview page: with 2 envelopes per page, 5 records and
        /// page 2, index is 4 and the slice has min(2, 1) = 1 record. When several envelopes per
        /// page are printed, a popup under the data button lets the user choose the record.
        /// </summary>
        private void EditEnvelopeData()
        {
            int count = print_manager.m_CountEnvOnPage;
            int index = count * m_CurrentEnvelope;
            Data[] dataArr = new Data[Math.Min(count, m_DataArr.Length - index)];
            Array.Copy(m_DataArr, index, dataArr, 0, dataArr.Length);

            Settings s=Settings.GetInstance();
            if (s.APrintSomeEnv && count > 1) {
                PopupMyMenuHelper h = new PopupMyMenuHelper(dataArr, tbbEnvelopeData, new MyMenuHelper.EditData(EditData));
                // 10 pixels in from the button's left edge and just below it, converted to screen
                // coordinates for the popup.
                Point point = new Point(DisplayRectangle.X + tbbEnvelopeData.Rectangle.X + 10, DisplayRectangle.Y + tbbEnvelopeData.Rectangle.Y + tbbEnvelopeData.Rectangle.Height);
                h.ShowPopupMenu(PointToScreen(point));
                return;
            }
            EditData(m_DataArr[m_CurrentEnvelope]);

        }

        /// <summary>
        /// Tells the data form whether the current custom blank is the saved envelope blank or the
        /// saved notification blank, by comparing the stored indices with the manager's current
        /// index. OnChangeSettings is hooked so edits show in the preview while the dialog is open.
        /// </summary>
        private void EditData(Data data)
        {
            Settings settings = Settings.GetInstance();
            FormEnvelopeData f = new FormEnvelopeData(data);
            FormEnvelopeData.ChangeHandler handler = new FormEnvelopeData.ChangeHandler(OnChangeSettings);
            f.isCustomBlankEnvelope = settings.AEnvelopeSize == EnvelopeSize.CustomBlank && settings.ACustomBlankIndex == CustomBlank.Manager.Instance.CurrentIndex;
            f.isCustomBlankNotification = settings.AEnvelopeSize == EnvelopeSize.CustomBlank && settings.ACustomBlankNotificationIndex == CustomBlank.Manager.Instance.CurrentIndex;
            f.ChangeEvent += handler;
            f.ShowDialog(this);
            f.ChangeEvent -= handler;
        }

        /// <summary>
        /// Picks a paper size from the printer's list in this order. First, a size close to the
        /// envelope's own paper, unless size is ignored or A4 is forced. Second, a size close to A4
        /// when AFixSizeA4 is set, or to metrics.PaperSizeA otherwise. If PaperSizeA isn't "A3",
        /// the envelope's own paper is used. For A3, an A4 from the list is tried before falling
        /// back to the envelope paper.
        /// </summary>
        public static PaperSize FixPaperSize(EnvelopeMetrics metrics, IEnumerable sizes)
        {
            log.Debug($"FormPrintPreview.FixPaperSize for {metrics.EnvelopeName}");

            PaperSize printer_paper = metrics.PaperSize;
            PaperSize found_near_paper = PaperTools.PaperSizeFinder.FindSimilar(printer_paper, sizes);
            Settings settings=Settings.GetInstance();

            if (!settings.AIgnoreSize && !settings.AFixSizeA4 && (found_near_paper != null))
            {
                log.Debug("FindNearPaperSize(envelope_paper)!=null");
                return found_near_paper;
            }
            log.Debug("FindNearPaperSize(envelope_paper)==null");

            found_near_paper = PaperTools.PaperSizeFinder.FindSimilar(settings.AFixSizeA4 ? PrintEnvelopeManager.PaperSizeA4 : metrics.PaperSizeA, sizes);

            if (found_near_paper != null)
            {
                log.Debug("FindNearPaperSize(metrics.PaperSizeA)!=null");
                return found_near_paper;
            }
            log.Debug("FindNearPaperSize(metrics.PaperSizeA)==null");

            //+Фикс. б/конвертную печать
            if (metrics.PaperSizeA.PaperName != "A3")
            {
                log.Debug("metrics.PaperSizeA.PaperName==\"A3\"");
                return printer_paper;
            }
            //Конвертная печать. Вынужденный фикс "ибо нечего делать", формат А3->А4 для принтеров не вернувших А3
            log.Debug("metrics.PaperSizeA.PaperName!=\"A3\"");
            found_near_paper = PaperTools.PaperSizeFinder.FindByKind(System.Drawing.Printing.PaperKind.A4, sizes);
            if (found_near_paper != null) return found_near_paper;
            return printer_paper;
        }

        /// <summary>
        /// Turns the current Settings into document page settings and preview layout. Without a
        /// document, only the preview is invalidated.
        /// </summary>
        private void OnChangeSettings() {
            log.Debug("FormPrintPreview.OnChangeSettings();");
			if (m_Document != null)
            {
                Settings s=Settings.GetInstance();

                EnvelopeSize envelope_size = s.AEnvelopeSize;
                EnvelopeMetrics envelope_metrics = Factory.Metrics(envelope_size);
                PaperSize new_paper = FormPrintPreview.FixPaperSize(envelope_metrics,printer_paper_sizes);
  
 
                // Landscape is on unless ATranspose is set, and it is assigned only when it
                // differs.
                if (!(m_Document.DefaultPageSettings.Landscape == !s.ATranspose)) {
		            m_Document.DefaultPageSettings.Landscape=!s.ATranspose;
                }

                log.Debug($"FormPrintPreview.m_Document.DefaultPageSettings.PaperSize= {new_paper.PaperName};");
				m_Document.DefaultPageSettings.PaperSize =new_paper;

                if (this.print_manager != null)
                {
                    log.Debug("print_manager.m_DefaultPaperSize= printer_paper;");
                    // Keeps the print manager's default paper the same as the document's.
                    this.print_manager.m_DefaultPaperSize = new_paper;
                }
                log.Debug($"FormPrintPreview.m_Document.DefaultPageSettings.PaperSize= {m_Document.DefaultPageSettings.PaperSize};");

                // The row count also sets StartPage, so the current envelope stays in view when a
                // page-type change doubles or halves the rows.
                int rows = GetPageRows(envelope_size);
				ctlPreview.StartPage = m_CurrentEnvelope * rows;
				ctlPreview.Rows = rows;
				ctlStatusbarStatus.Text = UCCommons.BuildEnvelopeString(envelope_size, printer_paper_sizes);
			}

            log.Debug($"ctlPreview.InvalidatePreview for Rows={ctlPreview.Rows}, StartPage={ctlPreview.StartPage}");

            // Forces the preview to render its pages again with the new settings.
            ctlPreview.InvalidatePreview();
        }

		/// <summary>
		/// Raises the static closing event; the close is never cancelled here.
		/// </summary>
		private void FormPrintPreview_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (FormPrintPreview.StaticOnClosing != null)
                FormPrintPreview.StaticOnClosing (this, new EventArgs());
        }

        /// <summary>
        /// End-of-print callback registered in Load. It replaces the data-length count with the
        /// count the print manager reports, and the refresh updates the Next button to match.
        /// </summary>
        private void SetEnvelopeCount(int count) {
            m_EnvelopeCount = count;
            
            this.RefreshControls();
        }


        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormPrintPreview));
    }


}
