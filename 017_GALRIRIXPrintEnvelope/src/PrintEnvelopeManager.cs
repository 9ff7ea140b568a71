/*
 * Lays out and draws postal envelopes, parcel labels and delivery-notification forms on an
 * IPrinter surface, in millimetre coordinates, using per-format geometry that the static
 * constructor builds once into EnvelopesMetrics. For each page the caller invokes Print_Page(),
 * which reads the Settings singleton, picks a record from m_DataArr through SelectCurrentData and
 * works out the offset in AddUserOffset. It then draws either one envelope through the Print_Page
 * overload or a grid of envelopes through PrintSomeEnvelopes. The overload sets the transform,
 * builds fonts and draws frames, addresses, postal codes, logo and the form-specific front or back
 * side. Begin_Print must run before the first page to create pens and reset the counters, and
 * End_Print after the job to release them. The fields m_PageNo, m_CountEnvOnPage and the
 * reversed-order cursor carry state from page to page and decide which record and which side each
 * page shows.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;

using log4net;

using GALRIRIX.PrintEnvelope.CustomBlank;


namespace GALRIRIX.PrintEnvelope {

  #region PrintEnvelopeManager Class

  public class PrintEnvelopeManager {

    #region Constants

    /// <summary>
    /// Typeface for the italic label fonts built in ConstructFontsAndFormats; the ruled-form
    /// methods also use it by name for their local fonts.
    /// </summary>
    private const string  FONT_NAME = "Times New Roman";
    /// <summary>
    /// GetFitLength may end a line right after any of these characters, and the character stays on
    /// the current line.
    /// </summary>
    private const string  STRING_STOPSYMBOLS = @"_-/\.,;:|?!])}>";
    /// <summary>
    /// GetFitLength also ends a run just before any of these characters, space included, so an
    /// opening bracket or the next word starts the following line.
    /// </summary>
    private const string  STRING_STARTSYMBOLS = @"[({< ";
    /// <summary>
    /// CR LF pair. Address text has it replaced by spaces before fitting, and GetFitLength tests
    /// single characters against it, so either CR or LF alone counts as a line break.
    /// </summary>
    private const string  STRING_NEWLINE = "\r\n";

    #endregion

    #region Fields

    /// <summary>
    /// Set once by the constructor; when true, DrawLogoAndText adds the program caption block to
    /// every envelope.
    /// </summary>
    private bool isGALRIRIXText;

    /// <summary>
    /// Copies of Settings.APageEven and APageOdd, refreshed on each Print_Page call. When not every
    /// page is printed, they choose which side of a two-sided form is drawn.
    /// </summary>
    public bool m_PageEven;
    public bool m_PageOdd;

    /// <summary>
    /// Non Null Data
    /// </summary>
    protected Data[] m_DataArr;

    /// <summary>
    /// Copy of Non Null Data from Data Array
    /// </summary>
    protected Data m_Data;
    protected bool m_PrintReversed;

    /// <summary>
    /// output goes to a real printer (not a preview)
    /// </summary>
    private bool isRealPrinter;

    /// <summary>
    /// True when both even and odd pages are requested. Page parity (m_PageNo % 2) then picks the
    /// side, and two-sided formats consume two pages per record.
    /// </summary>
    public bool m_allPage;

    /// <summary>
    /// Recomputed on each Print_Page call. True for Form119 variants and for custom blanks marked
    /// as letter or notify; it switches address drawing to the sender's data and suppresses the
    /// sender block and stamp caption.
    /// </summary>
    private bool isForm119;
    /// <summary>
    /// Translation in millimetres for the envelope being drawn. AddUserOffset rebuilds it before
    /// each envelope, and SetEnvelopeMetrics, PrepareMultipleEnvelope and CheckNextEnvelopePosition
    /// read it.
    /// </summary>
    private PointF m_ptfOffset = new PointF( 0, 0 );

    /// <summary>
    /// Reset to 0 by Begin_Print and incremented by SelectCurrentData (single-envelope mode) or
    /// PrintSomeEnvelopes, so it is 1 on the first page. Its parity drives side selection
    /// everywhere.
    /// </summary>
    public int m_PageNo = 0;
    /// <summary>
    /// Pens and brush are null until Begin_Print creates them; fonts are null until
    /// ConstructFontsAndFormats runs for the first envelope. End_Print disposes them and sets them
    /// back to null.
    /// </summary>
    private Pen prnFrame = null;
    private Brush prnBrush = null;
    private Pen prnBigFrame = null;
    private Pen blueLine = null;
    /// <summary>
    /// Static so that the static DrawBigDigits can stroke with it. Each Begin_Print call, from any
    /// instance, replaces the shared pen.
    /// </summary>
    private static Pen prnBigPen = null;
    private Pen redLine = null;
    private Font FontZipDigit = null;
    private Font fntLogo = null;
    private Font fntInform = null;
    private Font fntGalririxText = null;
    private Font fntGalririxTextBold = null;

    /// <summary>
    /// pointer to current printer stream
    /// Non Null Printer!!!
    /// </summary>
    protected IPrinter m_Printer;

    /// <summary>
    /// Cursor into m_DataArr used only in reversed multi-envelope mode. SelectCurrentData
    /// post-increments it for every envelope drawn; it is public so the caller can set the starting
    /// record.
    /// </summary>
    public int indexArrayForPrintReversedAdnEnv;
    /// <summary>
    /// Filled by PrepareForReversedAndPrintSomeEnv with the record count modulo 4.
    /// PrintSomeEnvelopes ends the page early when the current envelope number equals it.
    /// </summary>
    private int m_stop_index;

    protected ILog log = LogManager.GetLogger(typeof(PrintEnvelopeManager));

    #endregion

    /// <summary>
    /// Builds the shared string formats, the A4 and A3 paper sizes and the 11-slot EnvelopesMetrics
    /// table. Each slot pairs an EnvelopeSize with its sheet size, geometry (InitH, InitL), font
    /// sizes, caption size and physical PaperSize.
    /// </summary>
    static PrintEnvelopeManager() {

      #region Common part of postal envelope objects' initializing

      // The big-digit pen is created later, by Begin_Print.
      prnBigPen = null;

      sfmtLeftBottom = new StringFormat(StringFormatFlags.NoWrap);

      sfmtCenterBottom = new StringFormat(StringFormatFlags.NoWrap);

      sfmtCenterCenter = new StringFormat();

      sfmtCenterTop = new StringFormat(StringFormatFlags.NoWrap);

      // PaperSize takes hundredths of an inch, so A4 is 8.27 in × 100 = 827 by 1169, and A3 is
      // 1169 by 1654.
      PaperSizeA4 = new PaperSize("A4", Convert.ToInt32(8.27 * 100), Convert.ToInt32(11.69 * 100));

      PaperSizeA3 = new PaperSize("A3", Convert.ToInt32(11.69 * 100), Convert.ToInt32(16.54 * 100));

      // Eleven slots, indices 0 to 10. Each slot is filled field by field below, so a new format
      // needs an entry in every block.
      EnvelopesMetrics = new EnvelopeMetrics[11];

      // Only sizes 4.2 to 7.5 pt are listed here. The sizes actually used come from
      // SizeFontGALRIRIXText below.
      fontSizesGALRIRIXText = new float[] { 4.2F, 5.2F, 5.4F, 7.5F, 7.5F, 6.0F, 6.0F };

      // Every slot gets its own object before any field is set, so the indexed assignments below
      // never touch a null entry.
      for (int i = 0; i < EnvelopesMetrics.Length; i++) {
        EnvelopesMetrics[i] = new EnvelopeMetrics();
      }

      // Indices 3 and 4 (C4 and B4) pair with A3; every other slot pairs with A4.
      EnvelopesMetrics[0].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[1].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[2].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[3].PaperSizeA = PaperSizeA3;
      EnvelopesMetrics[4].PaperSizeA = PaperSizeA3;
      EnvelopesMetrics[5].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[6].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[7].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[8].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[9].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[10].PaperSizeA = PaperSizeA4;
      EnvelopesMetrics[0].envelope = EnvelopeSize.EnvelopeC6;
      EnvelopesMetrics[1].envelope = EnvelopeSize.EnvelopeE65;
      EnvelopesMetrics[2].envelope = EnvelopeSize.EnvelopeC5;
      EnvelopesMetrics[3].envelope = EnvelopeSize.EnvelopeC4;
      EnvelopesMetrics[4].envelope = EnvelopeSize.EnvelopeB4;
      EnvelopesMetrics[5].envelope = EnvelopeSize.FormJaF7p;
      EnvelopesMetrics[6].envelope = EnvelopeSize.Form119;
      EnvelopesMetrics[7].envelope = EnvelopeSize.Form119_new;
      EnvelopesMetrics[8].envelope = EnvelopeSize.Form119_ua;
      // Slots 9 and 10 get the same envelope value and, below, identical metrics; only the names
      // of their PaperSize entries differ.
      EnvelopesMetrics[9].envelope = EnvelopeSize.Form119_Kamch;
      EnvelopesMetrics[10].envelope = EnvelopeSize.Form119_Kamch;

      #endregion



      #region Metrics initializing
      // InitH holds the metrics measured across the short side and InitL those along the long
      // side. For C6, the first InitH value 114 matches the 114 mm side of its PaperSize below,
      // and the first InitL value 162 matches the 162 mm side.
      EnvelopesMetrics[0].InitH(
          114.0F, 75.0F,
          58.5F, 52.0F,
          8.0F, 6.5F, 3.0F, 19.5F, 32.5F, 1.5F);

      EnvelopesMetrics[1].InitH(
          110.0F, 75.0F,
          60.5F, 54.0F,
          8.0F, 6.5F, 2.0F, 13.0F, 26.0F, 1.5F);

      EnvelopesMetrics[2].InitH(
          162.0F, 120.0F,
          90.0F, 82.0F,
          8.0F, 8.0F, 3.0F, 19.5F, 34.0F, 1.5F);

      EnvelopesMetrics[3].InitH(
          229.0F, 180.0F,
          145.0F, 135.0F,
          10.0F, 10.0F, 3.0F, 19.5F, 36.0F, 2.0F);

      EnvelopesMetrics[4].InitH(
          250.0F, 200.0F,
          165.0F, 155.0F,
          10.0F, 10.0F, 3.0F, 19.5F, 36.0F, 2.0F);


      // Slot 5 differs from slot 6 only in its third and fourth values (35.5 and 29 instead of
      // 58.5 and 52).
      EnvelopesMetrics[5].InitH(
          104.0F, 75.0F,
          35.5F, 29.0F,
          6.5F, 6.5F, 3.0F, 19.5F, 32.5F, 1.5F);

      EnvelopesMetrics[6].InitH(
          104.0F, 75.0F,
          58.5F, 52.0F,
          6.5F, 6.5F, 3.0F, 19.5F, 32.5F, 1.5F);

      // Slots 7 to 10 share these short-side values exactly; slot 7 differs from slot 6 in its
      // third and seventh values.
      EnvelopesMetrics[7].InitH(
          104.0F, 75.0F,
          50.0F, 52.0F,
          6.5F, 6.5F, 2.0F, 19.5F, 32.5F, 1.5F);

      EnvelopesMetrics[8].InitH(
          104.0F, 75.0F,
          50.0F, 52.0F,
          6.5F, 6.5F, 2.0F, 19.5F, 32.5F, 1.5F);

      EnvelopesMetrics[9].InitH(
          104.0F, 75.0F,
          50.0F, 52.0F,
          6.5F, 6.5F, 2.0F, 19.5F, 32.5F, 1.5F);

      EnvelopesMetrics[10].InitH(
          104.0F, 75.0F,
          50.0F, 52.0F,
          6.5F, 6.5F, 2.0F, 19.5F, 32.5F, 1.5F);


      // The first value is the envelope length L, which becomes the frame length in
      // PrepareMultipleEnvelope and the column step in CheckNextEnvelopePosition.
      EnvelopesMetrics[0].InitL(
          162.0F, 147.0F,
          5.0F,
          66.0F, 70.0F, 66.0F, 5.0F, 35.0F, 30.0F, 1.5F);

      EnvelopesMetrics[1].InitL(
          220.0F, 205.0F,
          5.0F,
          95.0F, 95.0F, 80.0F, 20.0F, 35.0F, 30.0F, 2.0F);

      EnvelopesMetrics[2].InitL(
          229.0F, 204.0F,
          0.0F,
          100.0F, 100.0F, 85.0F, 15.0F, 40.0F, 35.0F, 2.0F);

      EnvelopesMetrics[3].InitL(
          324.0F, 290.0F,
          0.0F,
          170.0F, 120.0F, 120.0F, 15.0F, 50.0F, 50.0F, 2.0F);

      EnvelopesMetrics[4].InitL(
          353.0F, 320.0F,
          0.0F,
          190.0F, 120.0F, 120.0F, 15.0F, 50.0F, 50.0F, 2.0F);


      EnvelopesMetrics[5].InitL(
          148.0F, 134.0F,
          6.0F, 65.0F, 66.0F, 66.0F, 4.0F, 28.5F, 30.0F, 1.5F);

      EnvelopesMetrics[6].InitL(
          148.0F, 134.0F,
          6.0F, 65.0F, 66.0F, 66.0F, 4.0F, 28.5F, 30.0F, 1.5F);

      // Slots 7 to 10 are the only ones with a negative value in this position (−7) and a shorter
      // second value (125 instead of 134).
      EnvelopesMetrics[7].InitL(
          148.0F, 125.0F,
          6.0F, 53.0F, 68.0F, 66.0F, -7.0F, 28.5F, 30.0F, 1.5F);

      EnvelopesMetrics[8].InitL(
          148.0F, 125.0F,
          6.0F, 53.0F, 68.0F, 66.0F, -7.0F, 28.5F, 30.0F, 1.5F);

      EnvelopesMetrics[9].InitL(
          148.0F, 125.0F,
          6.0F, 53.0F, 68.0F, 66.0F, -7.0F, 28.5F, 30.0F, 1.5F);

      EnvelopesMetrics[10].InitL(
          148.0F, 125.0F,
          6.0F, 53.0F, 68.0F, 66.0F, -7.0F, 28.5F, 30.0F, 1.5F);


      // Three point sizes per format, later read as PositionsFont0 to PositionsFont2.
      // PositionsFont2 is also the starting size of every shrink-to-fit loop for address text.
      EnvelopesMetrics[0].InitPositionFonts(8.25F, 6.0F, 11.0F);

      EnvelopesMetrics[1].InitPositionFonts(8.25F, 6.0F, 11.0F);

      EnvelopesMetrics[2].InitPositionFonts(11.0F, 7.5F, 13.0F);

      EnvelopesMetrics[3].InitPositionFonts(11.0F, 7.5F, 13.0F);

      EnvelopesMetrics[4].InitPositionFonts(11.0F, 7.5F, 13.0F);

      EnvelopesMetrics[5].InitPositionFonts(8.25F, 6.0F, 10.0F);

      EnvelopesMetrics[6].InitPositionFonts(8.25F, 6.0F, 10.0F);

      EnvelopesMetrics[7].InitPositionFonts(8.25F, 6.0F, 10.0F);

      // Slot 8 uses larger first and third sizes and a smaller second one than its neighbouring
      // form slots.
      EnvelopesMetrics[8].InitPositionFonts(11.0F, 4.5F, 13.0F);

      EnvelopesMetrics[9].InitPositionFonts(8.25F, 6.0F, 10.0F);

      EnvelopesMetrics[10].InitPositionFonts(8.25F, 6.0F, 10.0F);


      // Point size of the Verdana program caption drawn by DrawGALRIRIXLogoText for each format.
      EnvelopesMetrics[0].SizeFontGALRIRIXText = 4.2F;

      EnvelopesMetrics[1].SizeFontGALRIRIXText = 5.2F;

      EnvelopesMetrics[2].SizeFontGALRIRIXText = 5.4F;

      EnvelopesMetrics[3].SizeFontGALRIRIXText = 7.5F;

      EnvelopesMetrics[4].SizeFontGALRIRIXText = 7.5F;

      EnvelopesMetrics[5].SizeFontGALRIRIXText = 4.8F;

      EnvelopesMetrics[6].SizeFontGALRIRIXText = 6.0F;

      EnvelopesMetrics[7].SizeFontGALRIRIXText = 6.0F;

      EnvelopesMetrics[8].SizeFontGALRIRIXText = 6.0F;

      EnvelopesMetrics[9].SizeFontGALRIRIXText = 6.0F;

      EnvelopesMetrics[10].SizeFontGALRIRIXText = 6.0F;


      // Converts millimetres to hundredths of an inch and rounds. For C6, 114 / 25.4 × 100 = 448.8
      // gives 449, and 162 gives 637.8, which rounds to 638.
      EnvelopesMetrics[0].PaperSize = new PaperSize("конверт C6",
          Convert.ToInt32(114.0 / 25.4 * 100),
          Convert.ToInt32(162.0 / 25.4 * 100));

      EnvelopesMetrics[1].PaperSize = new PaperSize("конверт DL",
          Convert.ToInt32(110.0 / 25.4 * 100),
          Convert.ToInt32(220.0 / 25.4 * 100));

      EnvelopesMetrics[2].PaperSize = new PaperSize("конверт C5",
          Convert.ToInt32(162.0 / 25.4 * 100),
          Convert.ToInt32(229.0 / 25.4 * 100));

      EnvelopesMetrics[3].PaperSize = new PaperSize("конверт C4",
          Convert.ToInt32(229.0 / 25.4 * 100),
          Convert.ToInt32(324.0 / 25.4 * 100));

      EnvelopesMetrics[4].PaperSize = new PaperSize("конверт B4",
          Convert.ToInt32(250.0 / 25.4 * 100),
          Convert.ToInt32(353.0 / 25.4 * 100));


      EnvelopesMetrics[5].PaperSize = new PaperSize("посылочный ярлык",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));

      EnvelopesMetrics[6].PaperSize = new PaperSize("уведомление ф.119 (старое)",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));

      EnvelopesMetrics[7].PaperSize = new PaperSize("уведомление ф.119 (2008)",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));

      EnvelopesMetrics[8].PaperSize = new PaperSize("уведомление ф.119 (Украина)",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));

      EnvelopesMetrics[9].PaperSize = new PaperSize("уведомление ф.119 (Камчатка)",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));

      EnvelopesMetrics[10].PaperSize = new PaperSize("уведомление ф.119 (Иркутск)",
          Convert.ToInt32(105.0 / 25.4 * 100),
          Convert.ToInt32(148.0 / 25.4 * 100));
      #endregion

      // Far line alignment makes the y passed to DrawString the bottom of the text, so labels
      // drawn with sfmtLeftBottom or sfmtCenterBottom sit on ruled lines drawn at the same y.
      sfmtLeftBottom.LineAlignment = StringAlignment.Far;
      sfmtCenterBottom.LineAlignment = StringAlignment.Far;
      sfmtCenterBottom.Alignment = StringAlignment.Center;
      sfmtCenterCenter.LineAlignment = StringAlignment.Center;
      sfmtCenterCenter.Alignment = StringAlignment.Center;
      sfmtCenterTop.LineAlignment = StringAlignment.Near;
      sfmtCenterTop.Alignment = StringAlignment.Center;
    }

    /// <summary>
    /// create a class instance and
    /// keep printer interface and data array interface
    /// </summary>
    /// <param name="printer"></param>
    /// <param name="dataarr"></param>
    public PrintEnvelopeManager(IPrinter printer, Data[] dataarr, bool textGALRIRIX, string version) {
      // Only stores references. Record selection later reads m_DataArr[0] and m_DataArr[Length -
      // 1], so the array must hold at least one record.
      this.isGALRIRIXText = textGALRIRIX;
      this.m_version = version;
      this.m_DataArr = dataarr;
      m_Printer = printer;
    }

    #region Static fields

    /// <summary>
    /// Default version label, replaced by the constructor argument. DrawGALRIRIXLogoText compares
    /// it with one specific label to choose a one-line or two-line caption.
    /// </summary>
    private string m_version = "Бесплатная версия";

    /// <summary>
    /// Shared static instances configured once in the static constructor; changing one changes
    /// every drawing that uses it.
    /// </summary>
    public static StringFormat sfmtLeftBottom;
    public static StringFormat sfmtCenterBottom;
    public static StringFormat sfmtCenterCenter;
    public static StringFormat sfmtCenterTop;
    public static PaperSize PaperSizeA4;
    public static PaperSize PaperSizeA3;
    /// <summary>
    /// Indexed copy of the per-format geometry. Drawing code gets its metrics through
    /// Factory.Metrics.
    /// </summary>
    public static EnvelopeMetrics[] EnvelopesMetrics;

    private static float[] fontSizesGALRIRIXText;

    /// <summary>
    /// Number of envelopes that fit on one page. It starts at 1 and is raised to the largest slot
    /// count that PrintSomeEnvelopes reaches, so later pages can map a page number and slot to a
    /// record index.
    /// </summary>
    public int m_CountEnvOnPage = 1;

    #endregion

    #region BigIndex table

    /// <summary>
    /// One row per digit: up to seven (x, y) grid points, with x in 0..1 and y in 0..2, joined as a
    /// polyline and ended by a −1 pair. DrawBigDigits scales each step by 5 mm. For example, 7 runs
    /// (0,0)→(1,0)→(0,1)→(0,2): a top bar, a diagonal, then a lower vertical.
    /// </summary>
    private static short[,] aBigDigitsIndexTable = new short[,] {

      /* digit == 0 */
      {0,0, 0,2, 1,2, 1,0, 0,0, -1,-1, -1,-1},
      /* digit == 1 */
      {0,1, 1,0, 1,2, 1,2, -1,-1, -1,-1, -1,-1},
      /* digit == 2 */
      {0,0, 1,0, 1,1, 0,2, 1,2, -1,-1, -1,-1},
      /* digit == 3 */
      {0,0, 1,0, 0,1, 1,1, 0,2, -1,-1, -1,-1},
      /* digit == 4 */
      {0,0, 0,1, 1,1, 1,0, 1,2, -1,-1, -1,-1},
      /* digit == 5 */
      {1,0, 0,0, 0,1, 1,1, 1,2, 0,2, -1,-1},
      /* digit == 6 */
      {1,0, 0,1, 0,2, 1,2, 1,1, 0,1, -1,-1},
      /* digit == 7 */
      {0,0, 1,0, 0,1, 0,2, -1,-1, -1,-1, -1,-1},
      /* digit == 8 */
      {0,0, 0,2, 1,2, 1,0, 0,0, 0,1, 1,1},
      /* digit == 9 */
      {0,2, 1,1, 1,0, 0,0, 0,1, 1,1, -1,-1},
      /* digit == '-' */
      {0,2, 1,1, 1,0, 0,0, 0,1, 1,1, -1,-1}

    };
    #endregion

    #region Auxiliary funcs (private)

    /// <summary>
    /// align multi page envelope
    /// </summary>
    /// <param name="mode">check mode</param>
    /// <param name="PageSize"></param>
    /// <param name="FrameSize"></param>
    /// <param name="Offset"></param>
    /// <returns></returns>
    private float GetAlignedOffset(AlignMode mode, float PageSize, float FrameSize, float Offset) {
      // Positions a frame on the page along one axis. For a 210 mm page, a 162 mm frame and offset
      // 0: Middle gives 24, Right gives 48 and None gives 0.
      switch (mode) {

        case AlignMode.None:
          return (Offset);

        case AlignMode.Middle:
          return (Convert.ToSingle(Offset + 0.5 * (PageSize - FrameSize)));

        case AlignMode.Right:
          return (Convert.ToSingle(Offset + PageSize - FrameSize));
      }
      // Any other mode, Left included, reaches this line and returns 0 rather than Offset.
      return (0.0F);
    }

    /// <summary>
    /// swaps 2 things
    /// </summary>
    /// <param name="a"></param>
    /// <param name="b"></param>
    private void Swap(ref float a, ref float b) {
      float tmp = a;
      a = b;
      b = tmp;
    }//Swap

    #endregion

    #region Debug stuff (private)

    /// <summary>
    /// Diagnostic drawing of green axes, diagonals and a 400 mm square around the current origin,
    /// with coordinate labels, for checking the active transform. It needs prnBrush, so Begin_Print
    /// must have run.
    /// </summary>
    private void DrawCoordinateAxes() {

      using (Pen pen = new Pen(Color.FromArgb(0, 255, 0), 0.1F)) {
        m_Printer.DrawLine(pen, 0.0F, 0.0F, 0.0F, 200.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, 200.0F, 200.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, 200.0F, 0.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, 0.0F, -200.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, -200.0F, -200.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, -200.0F, 0.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, -200.0F, 200.0F);
        m_Printer.DrawLine(pen, 0.0F, 0.0F, 200.0F, -200.0F);
        m_Printer.DrawLine(pen, 200.0F, 200.0F, -200.0F, 200.0F);
        m_Printer.DrawLine(pen, -200.0F, 200.0F, -200.0F, -200.0F);
        m_Printer.DrawLine(pen, -200.0F, -200.0F, 200.0F, -200.0F);
        m_Printer.DrawLine(pen, 200.0F, -200.0F, 200.0F, 200.0F);
      }
      using (Font font = new Font("Arial", 8.0F)) {
        m_Printer.DrawString("0,0", font, prnBrush, 0.0F, 0.0F, sfmtCenterCenter);
        m_Printer.DrawString("100,0", font, prnBrush, 100.0F, 0.0F, sfmtCenterCenter);
        m_Printer.DrawString("100,100", font, prnBrush, 100.0F, 100.0F, sfmtCenterCenter);
        m_Printer.DrawString("0,100", font, prnBrush, 0.0F, 100.0F, sfmtCenterCenter);
        //
        m_Printer.DrawString("-100,0", font, prnBrush, -100.0F, 0.0F, sfmtCenterCenter);
        m_Printer.DrawString("-100,100", font, prnBrush, -100.0F, 100.0F, sfmtCenterCenter);
        m_Printer.DrawString("0,-100", font, prnBrush, 0.0F, -100.0F, sfmtCenterCenter);
        m_Printer.DrawString("100,-100", font, prnBrush, 100.0F, -100.0F, sfmtCenterCenter);
        m_Printer.DrawString("-100,-100", font, prnBrush, -100.0F, -100.0F, sfmtCenterCenter);
        //
        m_Printer.DrawString("200,0", font, prnBrush, 200.0F, 0.0F, sfmtCenterCenter);
        m_Printer.DrawString("200,200", font, prnBrush, 200.0F, 200.0F, sfmtCenterCenter);
        m_Printer.DrawString("0,200", font, prnBrush, 0.0F, 200.0F, sfmtCenterCenter);
        //
        m_Printer.DrawString("-200,0", font, prnBrush, -200.0F, 0.0F, sfmtCenterCenter);
        m_Printer.DrawString("-200,200", font, prnBrush, -200.0F, 100.0F, sfmtCenterCenter);
        m_Printer.DrawString("0,-200", font, prnBrush, 0.0F, -200.0F, sfmtCenterCenter);
        m_Printer.DrawString("200,-200", font, prnBrush, 200.0F, -200.0F, sfmtCenterCenter);
        m_Printer.DrawString("-200,-200", font, prnBrush, -200.0F, -200.0F, sfmtCenterCenter);
      }

    }//DrawCoordinateAxes


    #endregion

    /// <summary>
    /// Places the envelope on a sheet whose size differs from the envelope, through printer
    /// transforms. It is used when no matching paper exists or the settings force A4 or ignore
    /// size. The frame's short side H is compared with the sheet width and its long side L with the
    /// sheet height, both in millimetres.
    /// </summary>
    private void PrepareMultipleEnvelope(EnvelopeMetrics metrics) {

      Settings set = Settings.GetInstance();
      float frameWidth = metrics.H;
      float frameHigth = metrics.L;
      PaperSize paper = m_Printer.PaperSize;
      float paperWidth = PrinterOutToImage.HundredthsOfAnInchToMillimetr(paper.Width);
      float paperHigth = PrinterOutToImage.HundredthsOfAnInchToMillimetr(paper.Height);

      // When true, the page is turned 180° at the end, and the horizontal alignment below is left
      // unreverted.
      bool needRevert = NeedRevert(set, metrics);
      // In multi-envelope mode the alignment is fixed (Left and Right). Otherwise the horizontal
      // setting drives the offset along the sheet width (y) and the vertical setting drives it
      // along the sheet height (x).
      AlignMode align_mode_v = set.APrintSomeEnv ? AlignMode.Left : set.AEnvAligmnentH;
      AlignMode align_mode_h = set.APrintSomeEnv ? AlignMode.Right : set.AEnvAligmnentV;


      // Untransposed layout: the envelope length runs along x. Both offsets come from
      // GetAlignedOffset and are applied as one translation.
      if (!set.ATranspose) {

        // Settings.Revert is applied only when no 180° turn follows.
        if (!needRevert) {
          align_mode_h = Settings.Revert(align_mode_h);
        }

        // Example: A4 width ≈ 210 mm, C5 frame H 162 and Middle give an offset of m_ptfOffset.Y +
        // 24.
        float yvalue = this.GetAlignedOffset(align_mode_v, paperWidth, frameWidth, m_ptfOffset.Y);
        float xvalue = this.GetAlignedOffset(align_mode_h, paperHigth, frameHigth, m_ptfOffset.X);

        m_Printer.TranslateTransform(xvalue, yvalue);

      } else {

        m_Printer.RotateTransform(90f);
        // After the 90° rotation the frame would lie in negative coordinates; shifting it by −H
        // brings it back into view before the alignment shifts are applied.
        m_Printer.TranslateTransform(0f, -frameWidth);

        // Длина поля по высоте
        if (align_mode_h == AlignMode.Right) {
          m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X);
        }else if(align_mode_h ==  AlignMode.Middle) {
          m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X + (0.5f) * (frameWidth - paperWidth));
        }else if(align_mode_h == AlignMode.None){
          m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X +  1f * (frameWidth - paperWidth));
        } 
        // In this transposed branch, Right adds no extra shift along x, Middle adds half of
        // frameWidth − paperWidth and None adds all of it. Each chain issues its own
        // TranslateTransform carrying m_ptfOffset.
        if(align_mode_v == AlignMode.None) {
          m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X);
        }else if(align_mode_v == AlignMode.Middle) {
          m_Printer.TranslateTransform(m_ptfOffset.Y + (0.5f) * (paperHigth - frameHigth), m_ptfOffset.X);
        }else if(align_mode_v == AlignMode.Right) {
          m_Printer.TranslateTransform(m_ptfOffset.Y + 1f * (paperHigth - frameHigth), m_ptfOffset.X);
        }

      }

      // The translation is issued before the 180° rotation; together they turn the page upside
      // down inside the sheet. Their order matters because each transform call composes with the
      // current matrix.
      if (needRevert) {
        
        PaperSize localPaper = m_Printer.PaperSize;
        float localpaperWidth = PrinterOutToImage.HundredthsOfAnInchToMillimetr(localPaper.Width);
        float localpaperHigth = PrinterOutToImage.HundredthsOfAnInchToMillimetr(localPaper.Height);
        m_Printer.TranslateTransform(-localpaperHigth, -localpaperWidth);
        m_Printer.RotateTransform(180f);
      }

    }//PrepareMultipleEnvelope

    /// <summary>
    /// Looks for a printer paper that matches the format's PaperSize. With a match, and no override
    /// setting, the paper is the envelope, and only the user offset is applied.
    /// </summary>
    private void SetEnvelopeMetrics(EnvelopeSize env) {
      PaperSize paperAvail = Factory.Metrics(env).PaperSize;
      PaperSize paper = PrintHelperInAdd.FindPaperSize(paperAvail, m_Printer.PaperSizes);
      Settings settings = Settings.GetInstance();

      // No matching paper, or A4 / ignore-size forced: the envelope is aligned on the larger sheet
      // instead.
      if (paper == null || settings.AIgnoreSize || settings.AFixSizeA4) {
        this.PrepareMultipleEnvelope(Factory.Metrics(env));
        return;
      }

      log.Debug("##########################################################");
      log.DebugFormat("m_ptfOffset.X = {0}, m_ptfOffset.Y = {1}", m_ptfOffset.X, m_ptfOffset.Y);
      log.Debug("##########################################################");

      // The translation is in millimetres, as AddUserOffset computed it.
      m_Printer.TranslateTransform(m_ptfOffset.X, m_ptfOffset.Y);

      // Writes a marker line into the printer's output stream.
      m_Printer.Echo("paper size is found!");

    }//SetEnvelopeMetrics

    /// <summary>
    /// Creates the pens and brush for one print job and resets the page and slot counters. Frames
    /// are dark blue when ADrawFrames is set and grey otherwise; widths are in millimetres.
    /// </summary>
    public void Begin_Print() {

      Color penColor = Color.DarkBlue;
      if (!Settings.GetInstance().ADrawFrames) {
        penColor = Color.Gray;
      }
      prnFrame = new Pen(penColor, 0.1F);
      blueLine = new Pen(penColor, 0.15F);
      blueLine.StartCap = System.Drawing.Drawing2D.LineCap.Round;
      blueLine.EndCap = System.Drawing.Drawing2D.LineCap.Round;
      prnBigFrame = new Pen(penColor, 0.3F);
      prnBrush = new System.Drawing.SolidBrush(penColor);
      // Black 1 mm pen with round caps, used by DrawBigDigits for the large postal-code digits.
      prnBigPen = new Pen(System.Drawing.Color.Black, 1f);
      prnBigPen.StartCap = System.Drawing.Drawing2D.LineCap.Round;
      prnBigPen.EndCap = System.Drawing.Drawing2D.LineCap.Round;
      redLine = new Pen(penColor, 0.8F);      

      // Page counting restarts, and the envelopes-per-page estimate goes back to 1 until the first
      // multi-envelope page measures it again.
      m_PageNo = 0;
      m_CountEnvOnPage = 1;
    }//Begin_Print


    /// <summary>
    /// Place to clear used resources
    /// </summary>
    public void End_Print() {
      // Releases everything in one try block. Fonts exist only after an envelope was drawn; if a
      // field is still null, the exception is logged and the disposals after it in the sequence
      // are skipped.
      try {

        FontZipDigit.Dispose();
        FontZipDigit = null;
        fntLogo.Dispose();
        fntLogo = null;
        fntInform.Dispose();
        fntInform = null;
        fntGalririxText.Dispose();
        fntGalririxText = null;
        prnFrame.Dispose();
        prnFrame = null;
        blueLine.Dispose();
        blueLine = null;
        prnBigPen.Dispose();
        prnBigPen = null;
        redLine.Dispose();
        redLine = null;
        prnBrush.Dispose();
        prnBrush = null;

      } catch (Exception e) {
        log.Error("error in End_Print", e);
      }
    }//End_Print

    /// <summary>
    /// Add User offset
    /// </summary>
    private void AddUserOffset(EnvelopeMetrics metrics, float diffX, float diffY) {
      // Computes m_ptfOffset for the next envelope: the hardware margin correction plus either the
      // grid position (multi-envelope mode) or the user's envelope offset.
      Settings set = Settings.GetInstance();
      bool reverse = NeedRevert(set, metrics);
      // The preview has no hardware margin, so it starts from the origin.
      if (!isRealPrinter) {
        m_ptfOffset = new PointF(0, 0);
      } else {
        // here we have additional margins
        RectangleF printArea = m_Printer.PrintableArea;

        // PrintableArea is read as inches here, because it is scaled by 25.4 below.
        float top = (float)printArea.Top;
        float left = (float)printArea.Left;

        // A page turned 180° needs the margin correction in the opposite direction.
        if (reverse) {
          top = -top;
          left = -left;
        }

        PointF marginsOffset = new PointF(left, top);

        // Negating and converting cancels the printer's unprintable margin. Example: Left 0.17 in
        // gives X = −4.318 mm.
        marginsOffset.X *= -25.4f;
        marginsOffset.Y *= -25.4f;
        m_ptfOffset = marginsOffset;
      }


      // Multi-envelope mode: diffX and diffY come from CheckNextEnvelopePosition. A zero component
      // means first column or first row, which uses the margin setting instead. Example: diffX 0
      // with AMarginLeft 10 adds 10; diffX 172 adds 172 and no margin.
      if (set.APrintSomeEnv) {
        if (reverse) {
          // On a turned page the x shift is subtracted, so envelopes advance in the same physical
          // direction.
          m_ptfOffset.X -= diffX == 0 ? set.AMarginLeft + diffX : diffX;
          m_ptfOffset.Y += diffY == 0 ? set.AMarginTop + diffY : diffY;
        } else {
          m_ptfOffset.X += diffX == 0 ? set.AMarginLeft + diffX : diffX;
          m_ptfOffset.Y += diffY == 0 ? set.AMarginTop + diffY : diffY;
        }
      } else {
        // Single-envelope mode uses the user's fixed envelope offsets, with x mirrored on a turned
        // page.
        if (reverse) {
          m_ptfOffset.X -= set.AXEnvOffset;
          m_ptfOffset.Y += set.AYEnvOffset;
        } else {
          m_ptfOffset.X += set.AXEnvOffset;
          m_ptfOffset.Y += set.AYEnvOffset;
        }
      }

    }//AddUserOffset

    /// <summary>
    /// Builds the five per-envelope fonts from the metrics. It runs for every envelope and
    /// overwrites the previous references.
    /// </summary>
    private void ConstructFontsAndFormats(EnvelopeMetrics metrics) {

      FontZipDigit = new Font("Verdana", metrics.PositionsFont2, FontStyle.Regular, GraphicsUnit.Point);
      fntLogo = new Font("Verdana", metrics.PositionsFont2, FontStyle.Bold, GraphicsUnit.Point);
      // Millimetre font at 70% of the index box height h3, so the destination postal code nearly
      // fills its box.
      fntInform = new Font("Verdana", metrics.h3 * 0.7F, FontStyle.Regular, GraphicsUnit.Millimeter);
      fntGalririxText = new Font(FONT_NAME, metrics.PositionsFont0, FontStyle.Italic, GraphicsUnit.Point);
      fntGalririxTextBold = new Font(FONT_NAME, metrics.PositionsFont1, FontStyle.Italic, GraphicsUnit.Point);
    }//ConstructFontsAndFormats

    /// <summary>
    /// Set page number and check endless pages mode
    /// </summary>
    /// <returns>current envelope index</returns>
    private int SelectCurrentData(int currentCountEnvOnPage) {
      // Sets m_Data for the next envelope and returns its number. In single-envelope mode (slot 0
      // with one envelope per page) it also advances m_PageNo.
      Settings set = Settings.GetInstance();
      int currentEnvelope;
      // Two-sided formats printed on all pages use two pages per record: front on odd pages, back
      // on even ones.
      if (EnvelopeMetrics.HasSecondPage(set.AEnvelopeSize) && m_allPage) {
        if (m_CountEnvOnPage == 1 && currentCountEnvOnPage == 0) {
          // Example: pages 1 and 2 give (1−1)/2 = 0 and (2−1)/2 = 0, so both sides show record 0;
          // page 3 gives record 1.
          currentEnvelope = (++(m_PageNo) - 1) / 2;
        } else {
          // Multi-envelope: with 4 per page, page 3 and slot 2 give 4 × ((3−1)/2) + 2 − 1 = 5.
          currentEnvelope = (m_CountEnvOnPage) * ((m_PageNo - 1) / 2) + currentCountEnvOnPage - 1;
        }
        // Clamped into the array, so an overshoot repeats the last record rather than failing.
        m_Data = (currentEnvelope >= m_DataArr.Length) ? (m_DataArr[m_DataArr.Length - 1]) :
                     (currentEnvelope <= 0) ? m_DataArr[0] : m_DataArr[currentEnvelope];
      } else {
        // Reversed multi-envelope mode walks the array with a cursor instead of deriving the
        // record from the page number.
        if (set.APrintReversed && set.APrintSomeEnv) {

          // The returned number is the cursor after the increment, that is the 1-based count of
          // records drawn.
          m_Data = m_DataArr[indexArrayForPrintReversedAdnEnv++];
          currentEnvelope = indexArrayForPrintReversedAdnEnv;

        } else {

          // One envelope per page: the page number itself (1-based). Otherwise: per-page count ×
          // completed pages + slot. Example: 4 per page, page 2, slot 3 gives 7.
          currentEnvelope = (m_CountEnvOnPage == 1 && currentCountEnvOnPage == 0) ? ++(m_PageNo) :
                  m_CountEnvOnPage * (m_PageNo - 1) + currentCountEnvOnPage;
          // The result is 1-based, so record currentEnvelope − 1 is used; 0 or less maps to the
          // first record, and Length or more maps to the last.
          m_Data = (currentEnvelope >= m_DataArr.Length) ? (m_DataArr[m_DataArr.Length - 1]) :
                 m_DataArr[(currentEnvelope <= 0) ? 0 : currentEnvelope - 1];
        }

      }
      return currentEnvelope;
    }//SelectCurrentData


    /// <summary>
    /// Draws the dotted stencil of six postal-code digit cells. Cell i (1..6) spans x from origin +
    /// 9i + 1 to + 9i + 6 and y from origin + 4 to + 14; this matches DrawBigDigits, which starts
    /// at origin.X + 10, steps 9 mm and draws digits 5 mm wide and 10 mm tall.
    /// </summary>
    private void DrawZipDottedFrames(Brush brushBigIndex, PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      log.Debug("DrawZipDottedFrames { ");

      // Dots are 0.25 mm wide and 0.3 mm tall, offset by half their size so each is centred on its
      // grid point.
      float dottdiameter = 0.3F;

      // box
      for (int i = 1; i <= 6; ++i) {

        // top and bottom lines

        for (int j = 0; j < 6; j++) {
          // Three horizontal rows at y + 4, + 9 and + 14, six dots each, 1 mm apart.
          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 1 + j * 1 - 0.125F, origin.Y + 4.0F - dottdiameter / 2, 0.25F, dottdiameter);

          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 1 + j * 1 - 0.125F, origin.Y + 9.0F - dottdiameter / 2, 0.25F, dottdiameter);

          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 1 + j * 1 - 0.125F, origin.Y + 14.0F - dottdiameter / 2, 0.25F, dottdiameter);

          // Two diagonals from the top-right corner of each half-cell down to the left, in 1 mm
          // steps.
          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 6 - j * 1 - 0.125F, origin.Y + 4.0F + j * 1 - dottdiameter / 2, 0.25F, dottdiameter);

          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 6 - j * 1 - 0.125F, origin.Y + 9.0F + j * 1 - dottdiameter / 2, 0.25F, dottdiameter);

        }

        // Left and right edges: 11 dots each, from y + 4 to y + 14.
        for (int j = 0; j < 11; j++) {

          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 1 - 0.125F, origin.Y + 4.0F + j * 1 - 0.125F, 0.25F, 0.25F);
          g.FillEllipse(brushBigIndex, origin.X + (i * 9.0F) + 6 - 0.125F, origin.Y + 4.0F + j * 1 - 0.125F, 0.25F, 0.25F);

        }

      }

      log.Debug("DrawZipDottedFrames } ");

    }


    /// <summary>
    /// Draws the stamp-area corner: two 15 mm strokes meeting at (origin.X − l2 + l1, origin.Y −
    /// h1), one going left and one going down.
    /// </summary>
    private void DrawPostMarkFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      log.Debug("DrawPostMarkFrame { ");

      g.Echo("///////////////// Место марки .. {");

      float trnsX = origin.X - metrics.l2 + metrics.l1;
      float trnsY = origin.Y - metrics.h1;
      // This form's stamp corner sits 2.5 mm lower.
      if (metrics.envelope == EnvelopeSize.Form119_new) {
        trnsY += 2.5f;
      }
      g.DrawLine(prnBigFrame, trnsX, trnsY, trnsX - 15.0F, trnsY);
      g.DrawLine(prnBigFrame, trnsX, trnsY, trnsX, trnsY + 15.0F);
      // Notification forms get only the corner; other formats add a caption centred in the 15 × 15
      // mm square.
      if (!isForm119) {
        RectangleF rect = new RectangleF(origin.X - metrics.l2 + metrics.l1 - 15.0F, origin.Y - metrics.h1, 15.0F, 15.0F);
        g.DrawString("Место марки", fntGalririxText, prnBrush, rect, sfmtCenterCenter);
      }
      g.Echo("///////////////// Место марки .. }");

      log.Debug("DrawPostMarkFrame } ");
    }

    private void DrawDestinationAddressFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics, LabelWidths wid ) {

      log.Debug("DrawDestinationAddressFrame { ");

      float trnsX = origin.X + metrics.l3;
      // Line ends are at origin.X + l3 + l4, so l4 is the width of the destination block.
      g.DrawLine(blueLine, trnsX + wid.ToWidth, origin.Y - 32.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 32.5F);
      g.DrawLine(blueLine, trnsX, origin.Y - 26.0F, origin.X + metrics.l3 + metrics.l4, origin.Y - 26.0F);
      g.DrawLine(blueLine, trnsX + wid.WhereWidth, origin.Y - 19.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 19.5F);
      g.DrawLine(blueLine, trnsX, origin.Y - 13.0F, origin.X + metrics.l3 + metrics.l4, origin.Y - 13.0F);
      g.DrawLine(blueLine, trnsX, origin.Y - 6.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 6.5F);

      // Regular formats get a sixth line at the origin and labels in the italic label font. The
      // special Form119 layouts skip that line and use a 2.75 mm bold font for the labels.
      if (!(ForSpecialFormats(metrics.envelope))) {
        g.DrawLine(blueLine, trnsX, origin.Y, origin.X + metrics.l3 + metrics.l4, origin.Y);

        this.DrawTextDestinationAddressFrames(trnsX, origin.Y, g, metrics, fntGalririxText);

      } else {

        using (Font sfontLocal = new Font("Times New Roman", 2.75f, FontStyle.Bold, GraphicsUnit.Millimeter)) {
          this.DrawTextDestinationAddressFrames(trnsX, origin.Y, g, metrics, sfontLocal);
        }

      }

      log.Debug("DrawDestinationAddressFrame } ");
    }


    private void DrawTextDestinationAddressFrames(float x, float y, IPrinter g, EnvelopeMetrics metrics, Font font) {

      log.Debug("DrawTextDestinationAddressDrames { ");

      string val = (metrics.envelope == EnvelopeSize.Form119_new) ? "адрес " : "Куда ";
      g.DrawString(val, font, prnBrush, x, y - 19.5F, sfmtLeftBottom);
      g.DrawString("Кому ", font, prnBrush, x, y - 32.5F, sfmtLeftBottom);

      log.Debug("DrawTextDestinationAddressDrames } ");

    }

    /// <summary>
    /// Prints the recipient name and address onto the destination lines, shrinking the font until
    /// the text fits its line budget. On notification forms the sender's name and address are
    /// printed here, because the form travels back to the sender.
    /// </summary>
    private void DrawDestinationAddressData(PointF origin, IPrinter g, EnvelopeMetrics metrics, LabelWidths wid ) {

      //
      // writing destination address and person
      //

      string Name = isForm119 ? m_Data.FromName : m_Data.ToName;
      // In notify mode a Form119 prints the separate notification return address instead of the
      // regular sender address.
      string Address = string.Empty;
      if (FormEnvelopeData.isNotify) {
        Address = isForm119 ? m_Data.NotifyAddrFrom : m_Data.ToAddr;
      } else {
        Address = isForm119 ? m_Data.FromAddr : m_Data.ToAddr;
      }
      float annA, annB;

      // Line width annA is the larger of l4 and l1 − l2 − l3.
      annA = Convert.ToSingle((metrics.l4 > metrics.l1 - metrics.l2 - metrics.l3) ? metrics.l4 : metrics.l1 - metrics.l2 - metrics.l3);

      String S_NAME;
      //
      // DESTINATION PERSON

      // ищем оптимальный размер фонта
      S_NAME = Name.Trim();
      Font font = fntLogo;

      // определяем размер строки
      float destlen = g.MeasureString(S_NAME, font).Width;
      // The bold name font drops 1 pt at a time from PositionsFont2 while the name is longer than
      // two lines minus the label. The loop stops when the size reaches 7, whether or not the name
      // fits. Example: 11 → 10 → 9 → 8 → 7.
      annB = metrics.PositionsFont2;
      while (destlen > 2f * annA - wid.ToWidth && annB > 7)
      {
        annB--;
        font = new Font("Verdana", annB, FontStyle.Bold, System.Drawing.GraphicsUnit.Point);

        destlen = g.MeasureString(S_NAME, font).Width;
      }

      // печатаем с переносом
      int len = this.GetFitLength(g, font, annA - wid.ToWidth, S_NAME);
      // The first piece goes after the label. GetFitLength returns at most the string length, so
      // the Substring stays in range, and the remainder is trimmed before the next line.
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3 + 1 + wid.WhereWidth, origin.Y - 32f, sfmtLeftBottom);
      S_NAME = S_NAME.Substring(len).Trim();

      // The second name line has the full width and starts at the block's left edge.
      len = this.GetFitLength(g, font, annA, S_NAME);
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3  + 1, origin.Y - 31.7F + 6.2F, sfmtLeftBottom);

      //
      // DESTINATION ADDRESS

      S_NAME = Address.Trim();
      // The address starts from the regular Verdana font and gets a four-line budget minus the
      // label width.
      font = FontZipDigit;

      // ищем оптимальный размер фонта
      destlen = g.MeasureString(S_NAME, font).Width;
      annB = metrics.PositionsFont2;
      while (destlen > 4 * annA - wid.WhereWidth && annB > 7) {
        annB--;
        font = new Font("Verdana", annB, FontStyle.Regular, GraphicsUnit.Point);
        destlen = g.MeasureString(S_NAME, font).Width;
      }

      // печатаем с переносом
      len = this.GetFitLength(g, font, annA - wid.WhereWidth, S_NAME);
      // The first address line sits after the label; each of the next three takes what fits in
      // full width. Anything left after the fourth line is not drawn.
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3 + 1 + wid.WhereWidth, origin.Y - 18.8F, sfmtLeftBottom);
      S_NAME = S_NAME.Substring(len).Trim();

      len = this.GetFitLength(g, font, annA, S_NAME);
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3  + 1, origin.Y - 12.4F, sfmtLeftBottom);
      S_NAME = S_NAME.Substring(len).Trim();

      len = this.GetFitLength(g, font, annA, S_NAME);
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3  + 1, origin.Y - 5.8F, sfmtLeftBottom);
      S_NAME = S_NAME.Substring(len).Trim();

      len = this.GetFitLength(g, font, annA, S_NAME);
      g.DrawString(S_NAME.Substring(0, len), font, Brushes.Black, origin.X + metrics.l3 + 1, origin.Y + 0.6F, sfmtLeftBottom);
      S_NAME = S_NAME.Substring(len).Trim();

    }

    /// <summary>
    /// Draws the sender block at origin.X − l2, l5 wide. Two labelled lines sit n × 6.5 mm and (n −
    /// 1) × 6.5 mm above h2; below them come n − 1 plain lines. Example, n = 3: labels at h2 + 19.5
    /// and h2 + 13, plain lines at h2 + 6.5 and h2.
    /// </summary>
    private void DrawSourceAddressFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics, LabelWidths wid ) {

      log.Debug("DrawSourceAddressFrame { ");

      g.DrawString("От кого ", fntGalririxText, prnBrush, origin.X - metrics.l2, origin.Y - metrics.h2 - metrics.n * 6.5F, sfmtLeftBottom);
      g.DrawLine(blueLine, origin.X - metrics.l2 + wid.FromWhoWidth, origin.Y - metrics.h2 - metrics.n * 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - metrics.n * 6.5F);
      g.DrawString("Откуда ", fntGalririxText, prnBrush, origin.X - metrics.l2, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F, sfmtLeftBottom);
      g.DrawLine(blueLine, origin.X - metrics.l2 + wid.FromWhereWidth + 0.5f, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F);

      // Plain lines run from h2 upward in 6.5 mm steps, i = 0 .. n − 2.
      for (int i = 0; i <= metrics.n - 2; i++) {
        g.DrawLine(blueLine, origin.X - metrics.l2, origin.Y - metrics.h2 - i * 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - i * 6.5F);
      }

      log.Debug("DrawSourceAddressFrame } ");

    }

    /// <summary>
    /// Prints the sender name on one line and the sender address over the sender lines, shrinking
    /// each font from PositionsFont2 down to no less than 7 pt.
    /// </summary>
    private void DrawSourceAddressData(PointF origin, IPrinter g, EnvelopeMetrics metrics, LabelWidths wid ) {

      //
      // Create source address and person
      //

      string myNAME, myADDR;
      float annA, annB;

      // The name is never wrapped; only its font shrinks, until it fits l5 minus the label width.
      myNAME = m_Data.FromName;

      Font font = FontZipDigit;

      float destlen = g.MeasureString(myNAME, font).Width;
      annB = metrics.PositionsFont2;

      // Budget for the name: one line of l5 minus the label width.
      while (destlen > metrics.l5 - wid.FromWhoWidth && annB > 7) {
        annB--;
        font = new Font("Verdana", annB, FontStyle.Regular, GraphicsUnit.Point);

        destlen = g.MeasureString(myNAME, font).Width;
      }

      g.DrawString(myNAME, font, Brushes.Black, origin.X - metrics.l2 + 1 + wid.FromWhoWidth, origin.Y - metrics.h2 - metrics.n * 6.5F + 0.4F, sfmtLeftBottom);

      // Wrap width for the address lines is half of l5 + l3 + l2.
      annA = Convert.ToSingle(0.5 * (metrics.l5 + metrics.l3 + metrics.l2));
      myADDR = FormEnvelopeData.isNotify ? m_Data.NotifyAddrFrom.Trim() : m_Data.FromAddr.Trim();

      //
      font = FontZipDigit;

      // ищем оптимальный размер фонта
      destlen = g.MeasureString(myADDR, font).Width;
      annB = metrics.PositionsFont2;
      // The address gets three lines of l5 minus the label before the font shrinks.
      while (destlen > 3 * metrics.l5 - wid.FromWhereWidth && annB > 7) {
        annB--;
        font = new Font("Verdana", annB, FontStyle.Regular, GraphicsUnit.Point);
        destlen = g.MeasureString(myADDR, font).Width;
      }

      // печатаем с переносом
      int len = this.GetFitLength(g, font, annA - wid.FromWhereWidth, myADDR);
      g.DrawString(myADDR.Substring(0, len), font, Brushes.Black, origin.X - metrics.l2 + 1.5F + wid.FromWhereWidth, origin.Y - metrics.h2 - metrics.n * 6.5F + 7.2F, sfmtLeftBottom);

      myADDR = myADDR.Substring(len).Trim();

      for (int i = 2; i <= metrics.n; i++) {
        len = this.GetFitLength(g, font, annA, myADDR);

        g.DrawString(myADDR.Substring(0, len), font, Brushes.Black, origin.X - metrics.l2 + 1, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F * i + 0.7F, sfmtLeftBottom);
        myADDR = myADDR.Substring(len).Trim();
      }

      // The last line is shortened by l8, leaving room for the sender postal-code box at the right
      // end of the block.
      len = this.GetFitLength(g, font, metrics.l5 - metrics.l8, myADDR);
      string str = myADDR.Substring(0, len);

      g.DrawString(str, font, Brushes.Black, origin.X - metrics.l2 + 1, origin.Y - metrics.h2 + 7.2F, sfmtLeftBottom);
      myADDR = myADDR.Substring(len).Trim();

    }

    /// <summary>
    /// The 2008, Kamchatka and Irkutsk notification layouts share the newer front design and skip
    /// the regular postal-code box.
    /// </summary>
    private bool ForSpecialFormats( EnvelopeSize envelope) {
      switch (envelope) {
        case EnvelopeSize.Form119_new:
        case EnvelopeSize.Form119_Kamch:
        case EnvelopeSize.Form119_Irkutsk:
          return true;

        default:
          return false;
      }
    }

    /// <summary>
    /// Draws the destination postal-code box, l7 × h3, at the origin right of l3, with its caption
    /// bottom-aligned on the box's top edge. The sender box, l8 × h4, goes at the right end of the
    /// sender block when sender data is shown.
    /// </summary>
    private void DrawZipFrames(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      log.Debug("DrawZipFrames { ");

      if (!(ForSpecialFormats(metrics.envelope))) {
        g.DrawRectangle(prnBigFrame, origin.X + metrics.l3, origin.Y, metrics.l7, metrics.h3);
        g.DrawString("Индекс места назначения", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l7 / 2, origin.Y, sfmtCenterBottom);
      }

      if (Settings.GetInstance().ADrawFrom && !isForm119) {
        // The sender box's top edge is at origin.Y − h2, and its caption is drawn top-aligned from
        // that edge.
        g.DrawRectangle(prnBigFrame, origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2, metrics.l8, metrics.h4);
        g.DrawString("Индекс места отправления", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + metrics.l5 - metrics.l8 / 2, origin.Y - metrics.h2, sfmtCenterTop);
      }

      log.Debug("DrawZipFrames } ");

    }

    /// <summary>
    /// Reference point for all envelope drawing: 10 mm in from the left edge and 25 mm up from the
    /// bottom. For C6, H = 114 gives (10, 89).
    /// </summary>
    private PointF GetOrigin(EnvelopeSize envelope, EnvelopeMetrics metrics) {

      PointF origin = new PointF(10.0F, metrics.H - 25.0F);

      // The parcel label's reference point is 7 mm lower.
      if (envelope == EnvelopeSize.FormJaF7p) {
        origin.Y += 7.0F;
      }

      return (origin);
    }

    /// <summary>
    /// Preview only: shades a light grey rectangle twice the sheet size, with the sheet height
    /// along x and the width along y (landscape), to show where the page lies.
    /// </summary>
    public void DrawPageBounds(IPrinter g) {
      Settings settings = Settings.GetInstance();

      if (!isRealPrinter && settings.AHighlightPage) {
        int rgb = 240;
        Color c = Color.FromArgb(rgb, rgb, rgb);
        using (Brush br = new SolidBrush(c)) {
          g.FillRectangle(br, 0, 0,
              PrinterOutToImage.HundredthsOfAnInchToMillimetr(g.PaperSize.Height * 2),
              PrinterOutToImage.HundredthsOfAnInchToMillimetr(g.PaperSize.Width * 2));
        }
      }
    }

    /// <summary>
    /// Preview only. It outlines the printer's printable area in device coordinates and warns in
    /// red when the envelope paper exceeds the printer paper by more than one hundredth of an inch
    /// in either dimension.
    /// </summary>
    private void DrawPrintableArea(IPrinter g, EnvelopeMetrics metrics) {
      Settings settings = Settings.GetInstance();
      if (!isRealPrinter && settings.AHighlightPrintableArea) {
        // Resetting the transform puts the outline in page coordinates rather than envelope
        // coordinates; nothing is drawn after this within Print_Page.
        g.ResetTransform();
        // Read as inches here, converted to millimetres.
        RectangleF printableArea = g.PrintableArea;
        float printableLeft = (float)PrinterOutToImage.InchToMillimetr(printableArea.Left);
        float printableTop = (float)PrinterOutToImage.InchToMillimetr(printableArea.Top);
        float printableWidth = (float)PrinterOutToImage.InchToMillimetr(printableArea.Width);
        float printableHeight = (float)PrinterOutToImage.InchToMillimetr(printableArea.Height);
        using (Pen pen = new Pen(Brushes.Red, 0.000001F)) {
          g.DrawRectangle(pen, printableLeft, printableTop, printableWidth, printableHeight);
        }
        RectangleF alert = new RectangleF(printableLeft, printableTop, printableWidth, printableHeight);
        if (log.IsDebugEnabled) {
          log.DebugFormat("check paper size: metrics.PaperSize({0},{1}), printer.PaperSize({2},{3})", metrics.PaperSize.Width, metrics.PaperSize.Height
          , g.PaperSize.Width, g.PaperSize.Height);
        }
        // Example: C4 is 902 × 1276 hundredths of an inch against A4's 827 × 1169, so the warning
        // is drawn.
        if ((metrics.PaperSize.Width - g.PaperSize.Width) > 1 || (metrics.PaperSize.Height - g.PaperSize.Height) > 1) {
          g.DrawString("ВНИМАНИЕ !!! Конверт слишком большой для выбранного принтера!", fntLogo, Brushes.Red, alert, sfmtCenterCenter);
        }

      }
    }

    /// <summary>
    /// Preview only. It whitens the envelope's own area, with height along x, and greys four bands
    /// reaching 100 mm beyond the printable area, so unprintable margins show.
    /// </summary>
    public void DrawEnvelopePageBounds(IPrinter g, EnvelopeMetrics metrics) {
      Settings settings = Settings.GetInstance();
      if (!isRealPrinter && settings.AHighlightPage) {

        g.FillRectangle(Brushes.White, 0, 0,
         PrinterOutToImage.HundredthsOfAnInchToMillimetr(metrics.PaperSize.Height),
         PrinterOutToImage.HundredthsOfAnInchToMillimetr(metrics.PaperSize.Width));

      }

      if (!isRealPrinter && settings.AHighlightPrintableArea) {
        int rgb = 200;
        Color c = Color.FromArgb(rgb, rgb, rgb);
        // The bands are drawn in page coordinates; saving and restoring in finally returns to the
        // envelope transform for the drawing that follows.
        object gs = g.SaveGraphicState();
        try {
          g.ResetTransform();
          RectangleF printableArea = g.PrintableArea;
          float printableLeft = (float)PrinterOutToImage.InchToMillimetr(printableArea.Left);
          float printableTop = (float)PrinterOutToImage.InchToMillimetr(printableArea.Top);
          float printableWidth = (float)PrinterOutToImage.InchToMillimetr(printableArea.Width);
          float printableHeight = (float)PrinterOutToImage.InchToMillimetr(printableArea.Height);
          using (Brush br = new SolidBrush(c)) {
            g.FillRectangle(br, 0, 0, printableLeft, printableTop + printableHeight + 100);
            g.FillRectangle(br, printableLeft - 1, 0, printableLeft + printableWidth + 100, printableTop);
            g.FillRectangle(br, printableLeft + printableWidth, printableTop - 1, 100, printableTop + printableHeight + 100);
            g.FillRectangle(br, printableLeft - 1, printableTop + printableHeight, printableWidth + 2, 100);
          }
        } finally {
          g.RestoreGraphicState(gs);
        }
      }
    }

    /// <summary>
    /// Outlines the envelope as an L × H rectangle, with the sizes truncated to whole millimetres,
    /// so separate envelopes can be cut apart in multi-envelope mode.
    /// </summary>
    private void DrawEnvelopeBorder(EnvelopeMetrics metrics, Settings settings, IPrinter g) {

      Point endLeft = new Point(0, 0);
      Point endRight = new Point(((int)metrics.L), 0);
      Point startLeft = new Point(0, ((int)metrics.H));
      Point startRight = new Point(((int)metrics.L), ((int)metrics.H));

      Pen pen = new Pen(Color.Black, 0.1F);
      g.DrawLine(pen, endLeft, endRight);
      g.DrawLine(pen, endLeft, startLeft);
      g.DrawLine(pen, startLeft, startRight);
      g.DrawLine(pen, endRight, startRight);
    }

    /// <summary>
    /// Limits drawing to this envelope's L × H rectangle in the current translated coordinates, so
    /// a grid neighbour's content cannot overlap. Print_Page calls ResetClip at its end.
    /// </summary>
    private void ClipEnvelope(EnvelopeMetrics metrics, IPrinter g) {

      Rectangle envRectangle = new Rectangle(0, 0, (int)metrics.L, (int)metrics.H);
      g.Clip = new Region(envRectangle);
    }

    /// <summary>
    /// checks if need print odd env
    /// </summary>
    /// <returns></returns>
    private bool IsUsualEnvelopeSide(Settings settings) {
      // True when the front side is wanted: an odd page when all pages are printed, odd-only
      // printing, or any format that is not a notification form (those are one-sided). Example:
      // notification form, all pages, page 2 gives false, so the back is drawn.
      return (m_PageNo % 2 == 1 && m_allPage) || (settings.APageOdd && !m_allPage) || !isForm119;
    }

    /// <summary>
    /// Decides whether the page is turned 180°. It applies only in even/odd mode, and only to
    /// two-page custom blanks or to non-letter formats printed on A4 or ignore-size paper.
    /// </summary>
    private bool NeedRevert(Settings settings, EnvelopeMetrics metrics) {

      // priority of EvenOdd

      if (!settings.AEvenOdd) {
        return false;
      }

      // True when both even and odd pages are selected.
      bool onlyOne = settings.APageEven && settings.APageOdd;


      // With both sides selected, odd pages are never turned.
      if (m_PageNo % 2 != 0) {

        if (onlyOne) {
          return false;
        }

      }

      // While the custom blank manager reports a current index of 0 or more, custom blank rules
      // decide and the format checks below are not reached.
      if (CustomBlank.Manager.Instance.CurrentIndex >= 0) {
        if (CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2) {
          if ((settings.APageEven && !onlyOne) || (onlyOne && m_PageNo % 2 == 0)) {
            return ( true );
          }
          return ( false );
        }
        return ( false );
      }

      // Example: even/odd mode, both sides, page 2 and a Form119 on forced A4 gives true.
      if (!metrics.IsLetter()) {
        if (settings.AFixSizeA4 || settings.AIgnoreSize) {
          if ((settings.APageEven && !onlyOne) || (onlyOne && m_PageNo % 2 == 0)) {

            return ( true );
          }
          return ( false );
        }
      }

      return ( false );
    }

    /// <summary>
    /// After one envelope is drawn, decides where the next one goes. diffX receives the next
    /// column's x; when the row is full, diffY receives the next row's y. The two flags record
    /// whether a column or a row still fits, and the method returns false when neither does.
    /// </summary>
    private bool CheckNextEnvelopePosition(
        EnvelopeMetrics metrics,
        Settings settings,
        ref float diffX, ref float diffY,
        ref bool canPrintEnvX, ref bool canPrintEnvY
    ) {
      // In landscape the sheet's height is the horizontal extent. Example: A4 height 1169 gives
      // 296.9 mm, minus the right margin.
      float printableWidth = (float)PrinterOutToImage.HundredthsOfAnInchToMillimetr(m_Printer.PaperSize.Height) - settings.AMarginRight;
      float printableHeight = (float)PrinterOutToImage.HundredthsOfAnInchToMillimetr(m_Printer.PaperSize.Width) - settings.AMarginBottom;
      // On a turned real-printer page, extra height is allowed when the envelope still fits after
      // the current offset.
      bool reverse = NeedRevert(settings, metrics);
      if (reverse) {
        if (isRealPrinter && printableHeight > m_ptfOffset.Y - settings.AMarginTop + metrics.L) {
          printableHeight += m_ptfOffset.Y - settings.AMarginTop;
        }
      }
      // Start position of the current envelope, with the hardware margin added back on real
      // printers.
      float startx = reverse && isRealPrinter ? -m_ptfOffset.X : m_ptfOffset.X;
      float starty = m_ptfOffset.Y;
      if (isRealPrinter) {
        RectangleF printArea = m_Printer.PrintableArea;
        float top = reverse ? -printArea.Top : printArea.Top;
        float left = reverse ? -printArea.Left : printArea.Left;
        startx += reverse ? -25.4F * left : 25.4F * left;
        starty += reverse ? 25.4F * top : 25.4F * top;
      }
      // While still filling the row: if two envelope lengths past startx still fit, the next
      // column is |startx| + L. Otherwise a new row starts at |starty| + H, and that row must fit
      // two heights. Example: C6, startx 10, width 286.9 mm: 10 + 324 > 286.9, so a new row starts
      // at starty + 114.
      if (canPrintEnvX) {
        // On a turned preview page x runs negative, so the test uses 2L − startx.
        canPrintEnvX = reverse && !isRealPrinter ? printableWidth > -(startx - 2F * metrics.L) : printableWidth > startx + 2F * metrics.L;
        diffX = canPrintEnvX ? Math.Abs(startx) + metrics.L : 0;
        diffY = canPrintEnvX ? diffY : Math.Abs(starty) + metrics.H;
        canPrintEnvY = canPrintEnvX ? canPrintEnvY : printableHeight > starty + 2F * metrics.H;
      } else {
        // In a new row both directions are checked again, and diffX is updated only when a column
        // fits.
        canPrintEnvY = printableHeight > starty + 2F * metrics.H;
        canPrintEnvX = reverse && !isRealPrinter ? printableWidth > -(startx - 2F * metrics.L) : printableWidth > startx + 2F * metrics.L;
        diffX = canPrintEnvX ? Math.Abs(startx) + metrics.L : diffX;
      }
      // True when another envelope fits to the right or below.
      return (canPrintEnvX || canPrintEnvY);
    }

    /// <summary>
    /// main printing function
    /// </summary>
    public void Print_Page() {
      // Entry point for one printed page. It refreshes the page-mode flags, decides whether the
      // output is a real printer, then draws either one envelope or a grid, and finally the
      // preview outline of the printable area.
      log.Debug("Print_Page {");

      Settings settings = Settings.GetInstance();

      m_PageOdd = settings.APageOdd;
      m_PageEven = settings.APageEven;

      EnvelopeSize envelope = settings.AEnvelopeSize;

      // Custom blanks marked as letter or notify are treated like notification forms for address
      // choice and side handling.
      isForm119 = EnvelopeMetrics.IsForm119(envelope) || CustomBlank.Manager.Instance.CurrentIsLetter || CustomBlank.Manager.Instance.CurrentIsNotify;

      m_allPage = settings.APageEven && settings.APageOdd;

      IPrinter g = m_Printer;

      // The setting can force real-printer behaviour even when the printer object reports a
      // preview.
      if (settings.IsRealPrinter) {
        isRealPrinter = true;
      } else {
        isRealPrinter = m_Printer.IsRealPrinter;
      }

      EnvelopeMetrics metrics = Factory.Metrics(envelope);



      /*
       * there we highlight all area ( only in preview, not when printing )
       */
      DrawPageBounds(g);

      // Single-envelope mode: selecting the record also advances m_PageNo, and that page number
      // then decides the side.
      if (!settings.APrintSomeEnv) {
        this.SelectCurrentData(0);
        bool chcek1 = this.IsUsualEnvelopeSide(settings);

        // Two-page custom blanks alternate sides by parity when all pages are printed; otherwise
        // even-only printing gives the back. One-page custom blanks always get the front.
        if (envelope == EnvelopeSize.CustomBlank) {
          ICustomBlank currentCustomBlank = CustomBlank.Manager.Instance.CurrentBlank;
          if (currentCustomBlank.Pages.Count == 2) {
            if (m_allPage) {
              chcek1 = (m_PageNo % 2) == 1;
            } else {
              chcek1 = m_PageEven ? false : true;
            }
          } else {
            chcek1 = true;
          }
        }

        // Zero diffs: no grid step in single mode, only margins and the user offset.
        this.AddUserOffset(metrics, 0, 0);
        Print_Page(envelope,
                   metrics,
                   g,
                   settings,
                   chcek1);
      } else {
        // Grid mode handles record selection, offsets and side choice per slot.
        this.PrintSomeEnvelopes(envelope, metrics, g, settings);
      }

      this.DrawPrintableArea(g, metrics); //показываем границы печатаемой области
      log.Debug("Print_Page }");
    }

    /// <summary>
    /// Set first env index
    /// </summary>
    public void PrepareForReversedAndPrintSomeEnv() {
      // Must run before reversed printing starts. Example: 10 records gives a stop index of 10 % 4
      // = 2.
      Settings settings = Settings.GetInstance();
      if (settings.APrintReversed) {
        m_stop_index = m_DataArr.Length % 4;
      }
    }
    /// <summary>
    /// multi envelope preparing algs
    /// </summary>
    /// <param name="envelope"></param>
    /// <param name="metrics"></param>
    /// <param name="g"></param>
    /// <param name="settings"></param> 
    private void PrintSomeEnvelopes(EnvelopeSize envelope, EnvelopeMetrics metrics, IPrinter g, Settings settings) {

      // Fills one page with envelopes slot by slot until data runs out, space runs out or the
      // reversed stop index is reached. Each slot starts from a reset transform so its offsets do
      // not accumulate.
      int rectangleIndex = 0; // индекс прямоугольника, выводимого на текущую страницу
      float diffX = 0, diffY = 0;

      // доп переменные, участвующие в принятии решения о выводе конвертов или нет
      bool checkBegEnv = true; // можно ли вывести следующий конверт по горизонтали
      bool checkNextRow = true; // можно ли вывести следующий конверт по вертикали
      bool canPrint = true; // есть ли ещё место на странице
      bool check = true; // остались ли данные для вывода

      int currentEnvelope = 1;
      // Grid mode advances the page here, not in SelectCurrentData.
      m_PageNo++; // current page
      do {

        ++rectangleIndex;
        g.ResetTransform();
        // Slots are 1-based here, so SelectCurrentData's multi-envelope formulas apply.
        currentEnvelope = this.SelectCurrentData(rectangleIndex);

        bool check_odd = this.IsUsualEnvelopeSide(settings);

        // Translate envelope by lengths
        this.AddUserOffset(metrics, diffX, diffY);

        Print_Page(envelope, metrics, g, settings, check_odd);

        // Computes diffX and diffY for the next slot.
        canPrint = this.CheckNextEnvelopePosition(metrics, settings, ref diffX, ref diffY, ref checkBegEnv, ref checkNextRow);
        // Number of full pages before this one; two-sided formats count page pairs. Example: pages
        // 3 and 4 both give 1, page 5 gives 2; a one-sided page 3 gives 2.
        int countEnv = EnvelopeMetrics.HasSecondPage(envelope) && m_allPage ? m_PageNo % 2 == 0 ? (m_PageNo - 1) / 2 : m_PageNo / 2 : m_PageNo - 1;

        // Data remains if the records drawn so far are fewer than the array length. Example: 4 per
        // page, second page, slot 3: 10 > 4 × 1 + 3 is true.
        check = m_DataArr.Length > (m_CountEnvOnPage * countEnv + rectangleIndex);

        // In reversed mode the cursor, not the page arithmetic, shows whether records remain.
        if ( !check && settings.APrintReversed 
          && settings.APrintSomeEnv && currentEnvelope < m_DataArr.Length)
        {
          check = true;
        }
        // Reaching the stop index ends the page after this envelope, even when space remains.
        if ( settings.APrintReversed && currentEnvelope == m_stop_index)
        {
          canPrint = false;
        }
      } while (check && canPrint != false);

      // The first page starts with a count of 1, so the measured slot count is kept for the index
      // arithmetic of later pages.
      m_CountEnvOnPage = (rectangleIndex > m_CountEnvOnPage) ? rectangleIndex : m_CountEnvOnPage;
    }

    /// <summary>
    /// Draws one envelope side with the current m_Data. The order is: transform, optional clip,
    /// fonts, label widths, preview bounds, logo, frames, postal codes, addresses, then
    /// format-specific parts; the clip is reset at the end. usual_Envelope_side selects front
    /// (true) or back.
    /// </summary>
    public void Print_Page(EnvelopeSize envelope, EnvelopeMetrics metrics, IPrinter g, Settings settings, bool usual_Envelope_side) {

      // The Ukrainian form skips all generic frames and addresses and is drawn entirely by
      // DrawUkrainianForm119.
      bool eng = envelope == EnvelopeSize.Form119_ua;
      bool customBlank = envelope == EnvelopeSize.CustomBlank;

      // Must precede all drawing, since it sets the translation (and rotation, when needed) for
      // this envelope.
      this.SetEnvelopeMetrics(envelope); //устанавливаем размеры или смещения для принтера

      // Only grid mode clips, because neighbouring envelopes share the page.
      if (settings.APrintSomeEnv) {
        this.ClipEnvelope(metrics, g);
      }//конец условия обрезки

      // Fonts must exist before LabelWidths measures with fntGalririxText.
      this.ConstructFontsAndFormats(metrics);
      PointF origin = this.GetOrigin(envelope, metrics);

      // Label widths are measured once per envelope and shared by the frame and address methods.
      LabelWidths wid = new LabelWidths(g, fntGalririxText);

      // Preview shading is drawn before the content so that it stays underneath.
      DrawEnvelopePageBounds(g, metrics);
      if (!customBlank) {
        this.DrawLogoAndText(origin, g, metrics, envelope);
      }

      if (usual_Envelope_side) {
        // The preview always shows frames; a real printer prints them only when ADrawFrames is
        // set, which allows printing onto pre-printed stationery.
        if (!isRealPrinter || settings.ADrawFrames) {
          if (!eng && !customBlank) {
            this.DrawCommonFrames(origin, g, metrics, envelope, wid );
          }
        }
      }

      string currentIndex = string.Empty;

      // Notification forms show the sender's postal code (the notification postal code in notify
      // mode); envelopes show the recipient's.
      if (FormEnvelopeData.isNotify) {
        currentIndex = Convert.ToString(isForm119 ? m_Data.NotifyIndexFrom : m_Data.ToIndex);
      } else {
        currentIndex = Convert.ToString(isForm119 ? m_Data.FromIndex : m_Data.ToIndex);
      }

      // Large stroke digits are drawn over the dotted stencil at origin + (10, 4) on the front
      // side only.
      if (usual_Envelope_side && settings.ADrawBigDigits && !string.IsNullOrEmpty(currentIndex) && !eng && !customBlank) {
          DrawBigDigits(g, origin.X + 10, origin.Y + 4, currentIndex);
      }//конец условия вывода индекса крупными цифрами

      // The sender block is shown only when enabled and only on non-notification, non-custom
      // formats.
      if (settings.ADrawFrom && !isForm119 && !eng && !customBlank) {

        this.DrawSourceAddressData(origin, g, metrics, wid);
        //  Вывод индекса отправителя
        if (envelope != EnvelopeSize.FormJaF7p) {

          // Same rectangle as the sender box in DrawZipFrames; the code is bottom-aligned inside
          // it.
          RectangleF r = new RectangleF(origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2, metrics.l8, metrics.h4);
          g.DrawString(FormEnvelopeData.isNotify ? m_Data.NotifyIndexFrom : m_Data.FromIndex, FontZipDigit, Brushes.Black, r, sfmtCenterBottom);

        }

      }

      // Only the front carries the destination address.
      if (usual_Envelope_side && !eng && !customBlank) {

        this.DrawDestinationAddressData(origin, g, metrics, wid );

      }

      // The destination code is centred in its box; the parcel label and the special Form119
      // layouts have no such box.
      if (usual_Envelope_side && envelope != EnvelopeSize.FormJaF7p && !ForSpecialFormats(metrics.envelope) && !eng && !customBlank) {

        RectangleF r = new RectangleF(origin.X + metrics.l3, origin.Y, metrics.l7, metrics.h3);
        g.DrawString(currentIndex, fntInform, Brushes.Black, r, sfmtCenterCenter);

      }

      // The Ukrainian form draws its own sides by page parity.
      if (envelope == EnvelopeSize.Form119_ua) {
        DrawUkrainianForm119(origin, g, metrics);
      }

      if (customBlank) {
        CustomBlank.Manager manager = CustomBlank.Manager.Instance;
        // Front maps to blank page 1 and back to page 2. The background is drawn first, then the
        // caption, then the fields; the last Draw argument hides field outlines on real printers
        // or when ShowFieldsArea is off.
        int pageNumber = usual_Envelope_side ? 1 : 2;
        // field cache must be filled on first argument
        manager.DrawBackground(g, pageNumber, manager.Blanks);
        this.DrawLogoAndText(origin, g, metrics, envelope);
        manager.Draw(g, pageNumber, m_Data, isRealPrinter || !settings.AShowFieldsArea, manager.Blanks);
      }

      // Other notification forms add their front or back layout here.
      if (isForm119 && !eng && !customBlank) {
        DrawForm119(origin, g, metrics);
      }

      // Parcel-label extras follow the same frame-visibility rule as the common frames.
      if (envelope == EnvelopeSize.FormJaF7p) {
        if (!isRealPrinter || settings.ADrawFrames) {
          DrawParcelLabel(origin, g, metrics);
        }
      }

      // The clip is lifted before the border so the outline is not cut at the envelope edge.
      g.ResetClip();

      if (settings.APrintSomeEnv && settings.APrintBorder) {
        this.DrawEnvelopeBorder(metrics, settings, g);
      }
    }

    /// <summary>
    ///  Draw frames which are situated on postal envelope
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    /// <param name="envelope"></param>
    private void DrawCommonFrames(PointF origin, IPrinter g, EnvelopeMetrics metrics, EnvelopeSize envelope, LabelWidths wid ) {
 
    // Draws the preprinted parts of the address side: the postal-code bar row and stencil, stamp
    // corner, code boxes, destination lines and, when enabled, the sender lines.
    log.Debug("DrawCommonFrames { ");

    Brush _prnBigBrush = Settings.GetInstance().ADrawFrames ? Brushes.Black : Brushes.Gray;

    // A 7 × 1 mm bar under the first 7 × 2 mm bar; the loop below draws seven such bars 9 mm apart
    // along the origin row.
    g.FillRectangle(_prnBigBrush, origin.X, origin.Y + 3, 7, 1);

    for (int k = 0; k < 7; k++) {
        g.FillRectangle(_prnBigBrush, origin.X + (k * 9), origin.Y, 7, 2);
    }

    // Stencil cells start 9 mm right of the origin, lining up with bars 1 to 6.
    this.DrawZipDottedFrames(_prnBigBrush, origin, g, metrics);

    if (envelope != EnvelopeSize.FormJaF7p) {
      this.DrawPostMarkFrame(origin, g, metrics);
    }

    if (envelope != EnvelopeSize.FormJaF7p) {
      this.DrawZipFrames(origin, g, metrics);
    }

    this.DrawDestinationAddressFrame(origin, g, metrics, wid );

    // Notification forms never get a sender block, since the sender's address is printed in the
    // destination lines.
    if (Settings.GetInstance().ADrawFrom && !isForm119) {
      this.DrawSourceAddressFrame(origin, g, metrics, wid );
    }

    log.Debug("DrawCommonFrames } ");

  }//DrawCommonFrames

    //
    // Logo and program text
    //
    private void DrawLogoAndText(PointF origin, IPrinter g, EnvelopeMetrics metrics, EnvelopeSize env) {

      // Draws the user's logo and/or the program caption near the origin.
      Settings cache = Settings.GetInstance();
      bool logo_flag = cache.ADrawLogo;
      string logo_filename = cache.ALogoFilename;

      //
      // рисуем логотип
      //

      if (logo_flag && !metrics.IsForm119() && env != EnvelopeSize.FormJaF7p) {

        // The logo is skipped for notification forms, parcel labels and custom blanks marked
        // notify.
        if (CustomBlank.Manager.Instance.CurrentIndex < 0 || !CustomBlank.Manager.Instance.CurrentIsNotify) {
          DrawLogo(origin.X, origin.Y, env, logo_filename);
        }
      }

      // The caption follows the constructor flag, independent of the logo setting.
      if (isGALRIRIXText) {
        DrawGALRIRIXLogoText(g, metrics, origin.X, origin.Y, env);
      }

    }

    /// <summary>
    /// Picks which side of a notification form to draw. With all pages the parity chooses;
    /// otherwise odd-only or even-only does. Both sides are never drawn on the same page because
    /// both flags set would make m_allPage true.
    /// </summary>
    private void DrawForm119(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
      Settings settings = Settings.GetInstance();

      // if page odd & all or person wants only odd
      if ((this.m_PageNo % 2 == 1 && this.m_allPage) || (this.m_PageOdd && !this.m_allPage)) {
        if (!this.isRealPrinter || settings.ADrawFrames) {
          DrawForm119Front(origin, g, metrics);
        }
      }

      // if page even & all or person wants only even
      if ((this.m_PageNo % 2 == 0 && this.m_allPage) || (this.m_PageEven && !this.m_allPage)) {
        // Kamchatka and Irkutsk have their own back layouts; the others go through
        // DrawForm119Back, which also handles Form119_new.
        switch (settings.AEnvelopeSize) {
          case EnvelopeSize.Form119_Kamch:
            this.DrawForm119Kamchatka(origin, g, metrics);
            break;
          case EnvelopeSize.Form119_Irkutsk:
            this.DrawForm119Irkutsk(origin, g, metrics);
            break;
          default:
            DrawForm119Back(origin, g, metrics);
            break;
        }
      }
    }

    /// <summary>
    /// Form119_new
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawForm119New(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      // Back side of the 2008 notification form. It draws a vertical glue strip, a 125 × 45 mm
      // bold box with ruled fields and two postmark squares, then fills in the recipient name,
      // address with optional note, and postal code.
      float startX = origin.X + 4f;
      float topY = origin.Y - metrics.h1;
      float bottomY = origin.Y + 20f;

      // ninoX is the left edge of the bold box; right, 11 mm further in, is where the six
      // postal-code cells start.
      float ninoX = startX + 5F;

      // The top of the bold box is 68.5 mm above the origin; all field rows are measured from it.
      float top1 = origin.Y - 68.5F;
      float right = ninoX + 11F;

      if (!this.isRealPrinter || Settings.GetInstance().ADrawFrames) {
        // The form background is skipped on a real printer unless frames are enabled; the data
        // below is always printed.
        g.DrawLine(redLine, startX, topY, startX, bottomY);

        g.DrawRectangle(redLine, ninoX, top1, 125F, 45F);
        g.DrawString("Обведённое жирной чертой заполняется отправителем", fntGalririxText, prnBrush, ninoX + 38f, top1 - 5F, sfmtCenterTop);

        // Вывод места для клея
        using (Font fnt = new Font("Times New Roman", (float)3.5, FontStyle.Italic, GraphicsUnit.Millimeter, fntGalririxText.GdiCharSet, true)) {

          float trnsX = startX;
          float trnsY = ((bottomY - topY) / 2f);

          // The text is drawn under a 180° rotation, so the coordinates are negated to land at the
          // intended spot, and the graphics state is restored afterwards.
          object gg = g.SaveGraphicState();

          g.RotateTransformNotAppend(180F);
          StringFormat sfmt = new StringFormat(StringFormatFlags.DirectionVertical);
          sfmt.Alignment = StringAlignment.Center;
          g.DrawString("Место для клея", fnt, prnBrush, -trnsX, -trnsY,sfmt);

          g.RestoreGraphicState(gg);
        }
        using (Font fnt = new Font("Times New Roman", 2.7f, FontStyle.Regular, GraphicsUnit.Millimeter)) {
          g.DrawString("ф.119", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 + 10f, origin.Y - metrics.h2 - 26.5f, sfmtCenterTop);
        }
        // Vertical spacing between ruled rows inside the bold box.
        float fontH = 7.1f;

        using (Font fnt0 = new Font("Times New Roman", metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point))
        using (Font fnt = new Font("Times New Roman", 2.5f, FontStyle.Regular, GraphicsUnit.Millimeter)) {
          float top = top1 + 7F;

          g.DrawLine(blueLine, ninoX + 2F, top1 + 7F, ninoX + 45F, top1 + 7F);
          g.DrawString("(вид и категория отправления)", fnt, prnBrush, ninoX + 23F, top1 + 7F, sfmtCenterTop);
          g.DrawString("за №", fnt0, prnBrush, ninoX + 45.5F, top1 + 7F, sfmtLeftBottom);

          g.DrawLine(blueLine, ninoX + 54.75F, top1 + 8F, ninoX + 125F, top1 + 8F);


          // Fourteen 5 mm ticks measured back from the box's right edge, from ninoX + 120 to ninoX
          // + 55, forming number cells on the top row.
          for (int i = 1; i <= 14; i++) {
            float x = ninoX + 125F - (5F * i);
            g.DrawLine(blueLine, x, top1, x, top1 + 8f);
          }

          top = top + fontH;
          g.DrawString("объявленная ценность на", fnt0, prnBrush, ninoX + 2F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 36F, top, ninoX + 54F, top);
          g.DrawString("руб. Сумма", fnt0, prnBrush, ninoX + 55F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 71F, top, ninoX + 95F, top);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + 95.5F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 104F, top, ninoX + 114F, top);
          g.DrawString("коп.", fnt0, prnBrush, ninoX + 114F, top, sfmtLeftBottom);

          float tmpTop = top + fontH;
          g.DrawString("наложенный платеж на", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 34F, tmpTop, ninoX + 54F, tmpTop);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + 55F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 61F, tmpTop, ninoX + 71F, tmpTop);
          g.DrawString("коп.", fnt0, prnBrush, ninoX + 72F, tmpTop, sfmtLeftBottom);

          tmpTop += fontH;
          g.DrawString("наименование адресата", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 35F, tmpTop, ninoX + 123F, tmpTop);

          tmpTop += fontH;
          g.DrawString("адрес", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, right, tmpTop, ninoX + 123F, tmpTop);

          g.DrawLine(blueLine, right, tmpTop - 6F, right + 30F, tmpTop - 6F);
          // Seven verticals 5 mm apart make six 30 mm of postal-code cells beside the address
          // label; the digits are later centred at right + 5i + 2.5.
          for (int i = 0; i <= 6; i++) {
            float x = right + 5F * i;
            g.DrawLine(blueLine, x, tmpTop - 6F, x, tmpTop);
          }

          tmpTop += fontH;
          g.DrawLine(blueLine, ninoX + 2F, tmpTop, ninoX + 123F, tmpTop);

          // The lower part of the form is shifted 6 mm right of the origin.
          float shift = 6F;
          g.DrawString("Вручен, оплачен \"", fnt0, prnBrush, origin.X + 3F + shift, origin.Y - 16f, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 28F + shift, origin.Y - 16F, origin.X + 34F + shift, origin.Y - 16F);
          g.DrawString("\"", fnt0, prnBrush, origin.X + 34.5F + shift, origin.Y - 16F, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 36F + shift, origin.Y - 16F, origin.X + 58F + shift, origin.Y - 16F);
          g.DrawString("20", fnt0, prnBrush, origin.X + 58.5F + shift, origin.Y - 16F, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 62F + shift, origin.Y - 16F, origin.X + 66F + shift, origin.Y - 16F);
          g.DrawString("г.", fnt0, prnBrush, origin.X + 66.5F + shift, origin.Y - 16F, sfmtLeftBottom);

          g.DrawString("лично", fnt0, prnBrush, origin.X + 86F + shift, origin.Y - 18.5F, sfmtCenterBottom);
          g.DrawLine(blueLine, origin.X + 75F + shift, origin.Y - 18.5F, origin.X + 97F + shift, origin.Y - 18.5F);
          g.DrawString("по доверенности", fnt0, prnBrush, origin.X + 86F + shift, origin.Y - 18.5F, sfmtCenterTop);

          g.DrawLine(blueLine, origin.X + 102F + shift, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4 + shift + 5F, origin.Y - 16F);
          g.DrawString("(кому)", fnt, prnBrush, origin.X + 115F + shift, origin.Y - 16F, sfmtCenterTop);

          float tmpV = 3f;

          // 25 mm squares for the two postmarks, centred on the given points, with three-line
          // captions below them.
          this.DrawMarkArea(g, origin.X + 15.5F + shift, origin.Y - 0.5F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("назначения отправления)", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);

          this.DrawMarkArea(g, origin.X + 15.5F + shift + 100F, origin.Y - 0.5F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("оформления уведомления)", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);
          g.DrawLine(blueLine, origin.X + 33 + shift, origin.Y + 15F, origin.X + 33 + shift + 65f, origin.Y + 15F);
          g.DrawString("(подпись руководителя объекта почтовой связи)", fnt, prnBrush, origin.X + 3F + (metrics.l3 + metrics.l4) / 2F + shift, origin.Y + 15F, sfmtCenterTop);
        }

      }//print background

      // DestinationPersonAndAddress

      Font font;
      string whoString = string.Empty;
      string whereString = string.Empty;
      float annB, annA, barType2Width;

      // The name is printed on one line after its label; only the font size changes.
      whoString = m_Data.ToName.Trim();
      whoString = whoString.Replace(STRING_NEWLINE, " ");

      // The label width is measured with the label font, although the label itself is drawn with
      // fnt0.
      barType2Width = g.MeasureString("наименование адресата", fntGalririxText).Width;
      annB = metrics.l3 + metrics.l4 - 9F;

      font = FontZipDigit;

      // определяем размер строки
      float destlen = g.MeasureString(whoString, font).Width;
      annA = metrics.PositionsFont2;


      // The regular Verdana font shrinks 1 pt at a time from PositionsFont2 to no less than 7 pt.
      while (destlen > annB - barType2Width && annA > 7) {
        annA--;
        font = new Font("Verdana", annA, FontStyle.Regular, GraphicsUnit.Point);

        destlen = g.MeasureString(whoString, font).Width;
      }

      g.DrawString(whoString, font, Brushes.Black, ninoX + 35F, origin.Y - 68.5F + 28.5F, sfmtLeftBottom);
      whereString = m_Data.ToAddr.Trim();

      whereString = whereString.Replace(STRING_NEWLINE, " ");
      // farSeek counts the characters left before the note's opening bracket, the bracket
      // included. It tells the second line whether the closing bracket is needed.
      int farSeek = whereString.Length + 1;
      // A non-empty note is appended as "(note"; the closing bracket is added only once the note
      // has been printed.
      if (m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString = whereString + "(" + m_Data.NoteForAddress.Trim();
      }

      int len;
      // 44.5F - длина ключевого слова (куда или кому)
      const float barType2Width1 = 44.5F;
      annB = metrics.l3 + metrics.l4 - 10F;
      font = fntLogo;

      // определяем размер строки
      destlen = g.MeasureString(whereString, font).Width;
      annA = metrics.PositionsFont2;

      // The address budget is two lines minus the fixed 44.5 mm label allowance.
      while (destlen > annB * 2F - barType2Width1 && annA > 7) {
        annA--;
        font = new Font("Verdana", annA, FontStyle.Bold, GraphicsUnit.Point);

        destlen = g.MeasureString(whereString, font).Width;
      }

      // печатаем с переносом
      len = this.GetFitLength(g, font, annB - barType2Width1, whereString);
      // Example: 20-character address plus a note gives farSeek 21; a first line of 15 characters
      // leaves 6.
      farSeek -= len;

      // add brackets if needed
      if (len == whereString.Length && m_Data.NoteForAddress.Trim() != string.Empty) {
        // If everything fitted on the first line, the bracket closes there, and len grows so it is
        // printed.
        whereString += ")";
        len++;
      }
      g.DrawString(whereString.Substring(0, len), font, Brushes.Black, origin.X +  50.5f, origin.Y - 68.5F + 35.5F, sfmtLeftBottom);
      whereString = whereString.Substring(len);

      whereString = whereString.Replace(STRING_NEWLINE, " ");

      // Continuing the example: a second line of 10 characters gives farSeek −4, below zero, so
      // ")" is appended. Text beyond the second line is dropped.
      if (whereString != string.Empty) {
        len = this.GetFitLength(g, font, annB, whereString);
        farSeek -= len;
        whereString = whereString.Substring(0, len);
        if (m_Data.NoteForAddress.Trim() != string.Empty && farSeek < 0) {
          whereString += ")";
        }
        g.DrawString(whereString, font, Brushes.Black, origin.X + 10f, origin.Y - 68.5F + 42.5F, sfmtLeftBottom);
      }

      // --  index printing -- 
      //
      whereString = m_Data.ToIndex;

      // One digit per 5 mm cell, centred: digit 0 at right + 2.5, digit 1 at right + 7.5, and so
      // on.
      for (int i = 0; i <= whereString.Length - 1; i++) {
        float myNINOX = right + 5.0F * i + 2.5F;
        g.DrawString(whereString.Substring(i, 1), FontZipDigit, Brushes.Black, myNINOX, origin.Y - 68.5F + 35.0F, sfmtCenterBottom);
      }

    }//DrawForm119New

    /// <summary>
    /// Form119_Irkutsk
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawForm119Irkutsk(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
      // Irkutsk back side. It has the same frame as DrawForm119New but 5.8 mm row spacing and an
      // extra row for the place and date of posting, so every later row and the data sit one row
      // lower.
      float startX = origin.X + 4f;
      float topY = origin.Y - metrics.h1;
      float bottomY = origin.Y + 20f;
      
      float ninoX = startX + 5F;

      float top1 = origin.Y - 68.5F;
      float right = ninoX + 11F;

      if (!this.isRealPrinter || Settings.GetInstance().ADrawFrames ) {
        g.DrawLine(redLine, startX, topY, startX, bottomY);

        g.DrawRectangle(redLine, ninoX, top1, 125F, 45F);
        g.DrawString("Обведённое жирной чертой заполняется отправителем", fntGalririxText, prnBrush, ninoX + 38f, top1 - 5F, sfmtCenterTop);

        // Вывод места для клея
        using (Font fnt = new Font("Times New Roman", (float)3.5, FontStyle.Italic, GraphicsUnit.Millimeter, fntGalririxText.GdiCharSet, true)) {

          float trnsX = startX;
          float trnsY = ((bottomY - topY) / 2f);

          object gg = g.SaveGraphicState();

          g.RotateTransformNotAppend(180F);
          StringFormat sfmt = new StringFormat(StringFormatFlags.DirectionVertical);
          sfmt.Alignment = StringAlignment.Center;
          g.DrawString("Место для клея", fnt, prnBrush, -trnsX, -trnsY, sfmt);

          g.RestoreGraphicState(gg);
        }
        using (Font fnt = new Font("Times New Roman", 2.7f, FontStyle.Regular, GraphicsUnit.Millimeter)) {
          g.DrawString("ф.119", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 + 10f, origin.Y - metrics.h2 - 26.5f, sfmtCenterTop);
        }
        float fontH = 5.8f;

        using (Font fnt0 = new Font("Times New Roman", metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point))
        using (Font fnt = new Font("Times New Roman", 2.5f, FontStyle.Regular, GraphicsUnit.Millimeter)) {
          float top = top1 + 7F;

          g.DrawLine(blueLine, ninoX + 2F, top1 + 7F, ninoX + 45F, top1 + 7F);
          g.DrawString("(вид и категория отправления)", fnt, prnBrush, ninoX + 23F, top1 + 7F, sfmtCenterTop);
          g.DrawString("за №", fnt0, prnBrush, ninoX + 45.5F, top1 + 7F, sfmtLeftBottom);

          g.DrawLine(blueLine, ninoX + 54.75F, top1 + 8F, ninoX + 125F, top1 + 8F);


          for (int i = 1; i <= 14; i++) {
            float x = ninoX + 125F - (5F * i);
            g.DrawLine(blueLine, x, top1, x, top1 + 8f);
          }

          // The extra row: a long line for the place of posting, then a second line for the date,
          // each with its caption underneath.
          float tmpTop = top + fontH;
          g.DrawString("из", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 5F, tmpTop, ninoX + 71F, tmpTop);
          g.DrawString(", отправленное", fnt0, prnBrush, ninoX + 71F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 71F + 20F, tmpTop, ninoX + 123F, tmpTop);
          g.DrawString("(место подачи)", fnt, prnBrush, ninoX + 23F + 15F, tmpTop + 0.6f, sfmtCenterTop);
          g.DrawString("(число, месяц, год)", fnt, prnBrush, ninoX + 95.5F + 15F, tmpTop + 0.6f, sfmtCenterTop);


          top = tmpTop + fontH;
          g.DrawString("объявленная ценность на", fnt0, prnBrush, ninoX + 2F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 36F, top, ninoX + 54F, top);
          g.DrawString("руб. Сумма", fnt0, prnBrush, ninoX + 55F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 71F, top, ninoX + 95F, top);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + 95.5F, top, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 104F, top, ninoX + 114F, top);
          g.DrawString("коп.", fnt0, prnBrush, ninoX + 114F, top, sfmtLeftBottom);

          tmpTop = top + fontH;
          g.DrawString("наложенный платед на", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 34F, tmpTop, ninoX + 54F, tmpTop);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + 55F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 61F, tmpTop, ninoX + 71F, tmpTop);
          g.DrawString("коп.", fnt0, prnBrush, ninoX + 72F, tmpTop, sfmtLeftBottom);

          tmpTop += fontH;
          g.DrawString("наименование адресата", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, right, tmpTop, ninoX + 123F, tmpTop);

          tmpTop += fontH;
          g.DrawString("адрес", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, right, tmpTop, ninoX + 123F, tmpTop);

          // The six postal-code cells here span the full row height fontH rather than 6 mm.
          for (int i = 0; i <= 6; i++) {
              float x = right + 5F * i;
              g.DrawLine(blueLine, x, tmpTop - fontH, x, tmpTop);
          }

          tmpTop += fontH;
          g.DrawLine(blueLine, ninoX + 2F, tmpTop, ninoX + 123F, tmpTop);
         
          float shift = 6F;
          g.DrawString("Вручен, оплачен \"", fnt0, prnBrush, origin.X + 3F + shift, origin.Y - 16f, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 28F + shift, origin.Y - 16F, origin.X + 34F + shift, origin.Y - 16F);
          g.DrawString("\"", fnt0, prnBrush, origin.X + 34.5F + shift, origin.Y - 16F, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 36F + shift, origin.Y - 16F, origin.X + 58F + shift, origin.Y - 16F);
          g.DrawString("20", fnt0, prnBrush, origin.X + 58.5F + shift, origin.Y - 16F, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 62F + shift, origin.Y - 16F, origin.X + 66F + shift, origin.Y - 16F);
          g.DrawString("г.", fnt0, prnBrush, origin.X + 66.5F + shift, origin.Y - 16F, sfmtLeftBottom);

          g.DrawString("лично", fnt0, prnBrush, origin.X + 86F + shift, origin.Y - 18.5F, sfmtCenterBottom);
          g.DrawLine(blueLine, origin.X + 75F + shift, origin.Y - 18.5F, origin.X + 97F + shift, origin.Y - 18.5F);
          g.DrawString("по доверенности", fnt0, prnBrush, origin.X + 86F + shift, origin.Y - 18.5F, sfmtCenterTop);

          g.DrawLine(blueLine, origin.X + 102F + shift, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4 + shift + 5F, origin.Y - 16F);
          g.DrawString("(кому)", fnt, prnBrush, origin.X + 115F + shift, origin.Y - 16F, sfmtCenterTop);

          float tmpV = 3f;

          this.DrawMarkArea(g, origin.X + 15.5F + shift, origin.Y - 0.5F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("назначения отправления)", fnt, prnBrush, origin.X + 3F + 12.5F + shift, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);

          this.DrawMarkArea(g, origin.X + 15.5F + shift + 100F, origin.Y - 0.5F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("оформления уведомления)", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + shift + 6F, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);
          g.DrawLine(blueLine, origin.X + 33 + shift, origin.Y + 15F, origin.X + 33 + shift + 65f, origin.Y + 15F);
          g.DrawString("(подпись руководителя объекта почтовой связи)", fnt, prnBrush, origin.X + 3F + (metrics.l3 + metrics.l4) / 2F + shift, origin.Y + 15F, sfmtCenterTop);
        }

      }//print background

      // DestinationPersonAndAddress

      Font font;
      string whereString;
      float annB, annA, barType2Width;

      //  Получатель 
      //
      whereString = m_Data.ToName.Trim();
      whereString = whereString.Replace(STRING_NEWLINE, " ");
      int farSeek;
      int len;
      //  Текст заголовка
      barType2Width = g.MeasureString("наименование адресата", fntGalririxText).Width;
      annB = metrics.l3 + metrics.l4 - 9F;

      //  Определяем размер шрифта
      font = FontZipDigit;
      float destlen = g.MeasureString(whereString, font).Width;
      annA = metrics.PositionsFont2;

      while (destlen > annB - barType2Width && annA > 7) {
          annA--;
          font = new Font("Verdana", annA, FontStyle.Regular, GraphicsUnit.Point);

          destlen = g.MeasureString(whereString, font).Width;
      }

      // The recipient name is placed 1 mm lower than in DrawForm119New, to match the shifted rows.
      g.DrawString(whereString, font, Brushes.Black, ninoX + 35F, origin.Y - 67.5F + 28F + 2F, sfmtLeftBottom);


      //  Адрес получателя
      //
      whereString = m_Data.ToAddr.Trim();
      whereString = whereString.Replace(STRING_NEWLINE, " ");

      farSeek = whereString.Length + 1;

      if (m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString = whereString + "(" + m_Data.NoteForAddress.Trim();
      }

      //  Текст заголовка
      barType2Width = 44.5F;
      annB = metrics.l3 + metrics.l4 - 9F;

      font = fntLogo;

      //  Определяем размер шрифта
      destlen = g.MeasureString(whereString, font).Width;
      annA = metrics.PositionsFont2;

      while (destlen > annB * 2F - barType2Width && annA > 7) {
          annA--;
          font = new Font("Verdana", annA, FontStyle.Bold, GraphicsUnit.Point);

          destlen = g.MeasureString(whereString, font).Width;
      }

      //  Печать с переносом
      len = this.GetFitLength(g, font, annB - barType2Width, whereString);
      // Same bracket bookkeeping as DrawForm119New: farSeek below zero after the second line means
      // the note's closing bracket must be added.
      farSeek -= len;

      if (len == whereString.Length && m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString += ")";
        len++;
      }

      g.DrawString(whereString.Substring(0, len), font, Brushes.Black, origin.X + 50.5f, origin.Y - 67.5F + 35F + 1F, sfmtLeftBottom);
      whereString = whereString.Substring(len);

      whereString = whereString.Replace(STRING_NEWLINE, " ");
      if (whereString != string.Empty) {
          len = this.GetFitLength(g, font, annB, whereString);
          farSeek -= len;
          whereString = whereString.Substring(0, len);
          if (m_Data.NoteForAddress.Trim() != string.Empty && farSeek < 0) {
              whereString += ")";
          }
          g.DrawString(whereString, font, Brushes.Black, origin.X + 10f, origin.Y - 67.7F + 42F, sfmtLeftBottom);
      }


      //  Индекс получателя
      //
      whereString = m_Data.ToIndex;

      for (int i = 0; i <= whereString.Length - 1; i++) {
        float x = right + 5F * i + 2.5F;
          g.DrawString(whereString.Substring(i, 1), FontZipDigit, Brushes.Black, x, origin.Y - 68.5F + 35F + 1F, sfmtCenterBottom);
      }

    }

    private void DrawForm119Kamchatka(PointF orig1, IPrinter g, EnvelopeMetrics metrics) {

      // Kamchatka back side. It uses its own origin, 6 mm left and 3 mm lower, and a taller 125 ×
      // 55 mm box starting 74 mm above that origin. The postal-code cells move to the right end of
      // the address row.
      PointF origin = new PointF(orig1.X - 6f, orig1.Y + 3f);

      float startX = origin.X + 4f;
      float topY = origin.Y - metrics.h1;
      float bottomY = origin.Y + 20f;

      float ninoX = startX + 5F;

      // Everything inside the box is positioned from top1 and fontH; the text below the box is
      // positioned from bottom1.
      float top1 = origin.Y - 74F;
      float right = ninoX + 11F;

      float right1 = 125F + ninoX;
      float bottom1 = 55F + top1;

      float fontH = 7.1f;

      if (!this.isRealPrinter || Settings.GetInstance().ADrawFrames) {
        g.DrawLine(redLine, startX, topY, startX, bottomY);

        g.DrawRectangle(redLine, ninoX, top1, right1 - ninoX, bottom1 - top1);
        g.DrawString("Обведённое жирной чертой заполняется отправителем", fntGalririxText, prnBrush, ninoX + 38f, top1 - 5F, sfmtCenterTop);

        // Вывод места для клея
        using (Font fnt = new Font("Times New Roman", (float)3.5, FontStyle.Italic, GraphicsUnit.Millimeter, fntGalririxText.GdiCharSet, true)) {

          float trnsX = startX;
          float trnsY = ((bottomY - topY) / 2f);

          object gg = g.SaveGraphicState();

          g.RotateTransformNotAppend(180F);
          StringFormat sfmt = new StringFormat(StringFormatFlags.DirectionVertical);
          sfmt.Alignment = StringAlignment.Center;
          g.DrawString("Место для клея", fnt, prnBrush, -trnsX, -trnsY, sfmt);

          g.RestoreGraphicState(gg);
        }
        using (Font fnt = new Font("Times New Roman", 2.7f, FontStyle.Regular, GraphicsUnit.Millimeter)) {
          g.DrawString("ф.119", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 + 10f, origin.Y - metrics.h2 - 26.5f - 2f, sfmtCenterTop);
        }

        using (Font fnt0 = new Font("Times New Roman", metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point))
        using (Font fnt = new Font("Times New Roman", 2.5f, FontStyle.Regular, GraphicsUnit.Millimeter)) {

          float top = top1 + 7F;

          //  Вид отправления
          g.DrawLine(blueLine, ninoX + 2F, top1 + 7F, ninoX + 45f, top1 + 7F);
          g.DrawString("(вид отправления)", fnt, prnBrush, ninoX + 23F, top1 + 7F, sfmtCenterTop);
          g.DrawString("за №", fnt0, prnBrush, ninoX + 45.5F, top1 + 7F, sfmtLeftBottom);

          g.DrawLine(blueLine, ninoX + 54.75F, top1 + 8F, ninoX + 125F, top1 + 8F);


          for (int i = 1; i <= 14; i++) {
            float x = ninoX + 125F - (5F * i);
            g.DrawLine(blueLine, x, top1, x, top1 + 8f);
          }

          // The declared-value caption is measured, so its answer line starts 3 mm after it
          // whatever its width.
          float lineTop = top + fontH;
          g.DrawString("сумма объявленной ценности", fnt0, prnBrush, ninoX + 2F, lineTop, sfmtLeftBottom);
          float l = g.MeasureString("сумма объявленной ценности", fnt0).Width;
          g.DrawLine(blueLine, ninoX + l + 3F, lineTop, ninoX + l + 30F, lineTop);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + l + 31F, lineTop, sfmtLeftBottom);

          float tmpTop = lineTop + fontH;
          g.DrawString("наложенный платеж на", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 34F, tmpTop, ninoX + 54F, tmpTop);
          g.DrawString("руб.", fnt0, prnBrush, ninoX + 55F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 61F, tmpTop, ninoX + 71F, tmpTop);
          g.DrawString("коп.", fnt0, prnBrush, ninoX + 72F, tmpTop, sfmtLeftBottom);

          tmpTop += fontH;
          g.DrawString("наименование адресата", fnt0, prnBrush, ninoX + 2F, tmpTop + 2.2f, sfmtLeftBottom);
          g.DrawLine(blueLine, ninoX + 35F, tmpTop + 2.2f, ninoX + 123F, tmpTop + 2.2f);

          tmpTop += fontH;
          g.DrawLine(blueLine, ninoX + 2F, tmpTop + 1.5f, ninoX + 123F, tmpTop + 1.5f);

          tmpTop += fontH;
          g.DrawString("адрес", fnt0, prnBrush, ninoX + 2F, tmpTop, sfmtLeftBottom);
          g.DrawLine(blueLine, right, tmpTop, ninoX + 123F, tmpTop);

          tmpTop += fontH;
          g.DrawLine(blueLine, ninoX + 2F, tmpTop, ninoX + 123F, tmpTop);

          // Six postal-code cells, 30 mm total, ending 10 mm before the line end at ninoX + 123.
          g.DrawLine(blueLine, ninoX + 123F - 30F - 10F, tmpTop - 6F, ninoX + 123F - 10F, tmpTop - 6F);
          for (int i = 0; i <= 6; i++) {
            float x = ninoX + 123F - 30F - 10F + 5F * i;
            g.DrawLine(blueLine, x, tmpTop - 6F, x, tmpTop);
          }

          float tVV = 6F;

          // The delivery row and the postmark boxes hang from bottom1 instead of the origin; the
          // postmark boxes use an 11 mm half-size.
          g.DrawString("Вручен, оплачен \"", fnt0, prnBrush, origin.X + 3F + tVV, bottom1 + 5f, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 28F + tVV, bottom1 + 5f, origin.X + 34F + tVV, bottom1 + 5f);
          g.DrawString("\"", fnt0, prnBrush, origin.X + 34.5F + tVV, bottom1 + 5f, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 36F + tVV, bottom1 + 5f, origin.X + 58F + tVV, bottom1 + 5f);
          g.DrawString("20", fnt0, prnBrush, origin.X + 58.5F + tVV, bottom1 + 5f, sfmtLeftBottom);
          g.DrawLine(blueLine, origin.X + 62F + tVV, bottom1 + 5f, origin.X + 66F + tVV, bottom1 + 5f);
          g.DrawString("г.", fnt0, prnBrush, origin.X + 66.5F + tVV, bottom1 + 5f, sfmtLeftBottom);

          g.DrawString("лично", fnt0, prnBrush, origin.X + 86F + tVV, bottom1 + 3F + 0.5F, sfmtCenterBottom);
          g.DrawLine(blueLine, origin.X + 75F + tVV, bottom1 + 3F + 0.5F, origin.X + 97F + tVV, bottom1 + 3F + 0.5F);
          g.DrawString("по доверенности", fnt0, prnBrush, origin.X + 86F + tVV, bottom1 + 3F + 0.5F, sfmtCenterTop);

          g.DrawLine(blueLine, origin.X + 102F + tVV, bottom1 + 5f, origin.X + metrics.l3 + metrics.l4 + tVV + 5F, bottom1 + 5f);
          g.DrawString("(кому)", fnt, prnBrush, origin.X + 115F + tVV, bottom1 + 5f, sfmtCenterTop);

          float tmpV = 3f;

          this.DrawMarkArea(g, origin.X + 15.5F + tVV, bottom1 + 10F + 11F - 1F, 11F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + 3F + 12.5F + tVV, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + 3F + 12.5F + tVV, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("назначения отправления)", fnt, prnBrush, origin.X + 3F + 12.5F + tVV, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);

          this.DrawMarkArea(g, origin.X + 15.5F + tVV + 100F, bottom1 + 10F + 11F - 1F, 11F);
          g.DrawString("(оттиск календарного", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + tVV + 6F, origin.Y + 12F + 0.5F, sfmtCenterTop);
          g.DrawString("штемпеля ОПС места", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + tVV + 6F, origin.Y + 12F + 0.5F + tmpV, sfmtCenterTop);
          g.DrawString("оформления уведомления)", fnt, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F + tVV + 6F, origin.Y + 12F + 0.5F + tmpV * 2, sfmtCenterTop);
          g.DrawLine(blueLine, origin.X + 33 + tVV, origin.Y + 15F, origin.X + 33 + tVV + 65f, origin.Y + 15F);
          g.DrawString("(подпись руководителя объекта почтовой связи)", fnt, prnBrush, origin.X + 3F + (metrics.l3 + metrics.l4) / 2F + tVV, origin.Y + 15F, sfmtCenterTop);
        }

      }//print background

      // DestinationPersonAndAddress

      string whereString;

      int farSeek;
      int len;
      float fnW = metrics.PositionsFont2;
      // Start row for the data: three rows below the top line, on the recipient-name row.
      float textTop = top1 + 7F + 3F * fontH;

      //  Получатель

      whereString = m_Data.ToName.Trim();
      whereString = whereString.Replace(STRING_NEWLINE, " ");
      // One font fits the whole name into 209 mm; the first 88 mm go after the label, and the rest
      // goes on the next line from the box's left edge. The using releases the font returned by
      // GetFittingFont.
      using (Font fnt = GetFittingFont(g, fnW, whereString, 209, FontStyle.Regular)) {
        len = this.GetFitLength(g, fnt, 88, whereString);
        g.DrawString(whereString.Substring(0, len), fnt, Brushes.Black, ninoX + 35F, textTop + 2.7F, sfmtLeftBottom);
        // The guard keeps Substring in range when the whole name fitted on the first line.
        whereString = whereString.Substring(len < whereString.Length ? len : whereString.Length);
        textTop += fontH;

        if (whereString != string.Empty) {
          g.DrawString(whereString, fnt, Brushes.Black, ninoX, textTop, sfmtLeftBottom);
        }
      }
      whereString = m_Data.ToAddr.Trim();
      whereString = whereString.Replace(STRING_NEWLINE, " ");

      farSeek = whereString.Length + 1;

      if (m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString = whereString + "(" + m_Data.NoteForAddress.Trim();
      }

      textTop += fontH;

      // The address uses a 190 mm budget, 110 mm on the first line after the label and 80 mm on
      // the second.
      using (Font fnt = GetFittingFont(g, fnW, whereString, 190, FontStyle.Regular)) {
        len = this.GetFitLength(g, fnt, 110, whereString);

        if (len == whereString.Length && m_Data.NoteForAddress.Trim() != string.Empty) {
          whereString += ")";
          len++;
        }

        g.DrawString(whereString.Substring(0, len), fnt, Brushes.Black, right, textTop + 0.5F, sfmtLeftBottom);
        whereString = whereString.Substring(len < whereString.Length ? len : whereString.Length);
        textTop += fontH;
        // The second address line is raised 1 mm relative to the row step.
        textTop -= 1F;

        farSeek -= len;
        if (whereString != string.Empty) {
          len = this.GetFitLength(g, fnt, 80, whereString);
          farSeek -= len;

          whereString = whereString.Substring(0, len);
          if (m_Data.NoteForAddress.Trim() != string.Empty && farSeek < 0) {
            whereString += ")";
          }

          g.DrawString(whereString, fnt, Brushes.Black, ninoX, textTop + 1.5F, sfmtLeftBottom);
        }
      }

      //  Индекс получателя
      whereString = m_Data.ToIndex;

      for (int i = 0; i <= whereString.Length - 1; i++) {
        // Digits are centred in the cells drawn above, starting at ninoX + 85.5.
        float myNINOX = ninoX + 123F - 30F - 10F + 5F * i + 2.5F;
        //  Рисуем цифру
        g.DrawString(whereString.Substring(i, 1), FontZipDigit, Brushes.Black, myNINOX, textTop + 1F, sfmtCenterBottom);
      }
    }

    /// <summary>
    /// Form119 back side
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawForm119Back(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      // Back side of the original notification form; Form119_new is handed to its own layout.
      // Kamchatka and Irkutsk are routed elsewhere by DrawForm119 and do not reach this method.
      if (metrics.envelope == EnvelopeSize.Form119_new) {
        DrawForm119New(origin, g, metrics);
        return;
      }

      // The frame, ruled rows and captions are all relative to origin.Y − 68.5, the top of the
      // bold box.
      if (!this.isRealPrinter || Settings.GetInstance().ADrawFrames ) {
        float startX = origin.X - 2.5F;
        float topY = origin.Y - metrics.h1;
        float bottomY = origin.Y + 20f;
        g.DrawLine(redLine, startX, topY, startX, bottomY);

        // big bounds
        g.DrawRectangle(redLine, origin.X + 3f, origin.Y - 68.5F, -3f + metrics.l3 + metrics.l4, 45F);

        g.DrawLine(blueLine,
            origin.X + 6F, origin.Y - (68.5F) + 7F,
            origin.X + 50F, origin.Y - (68.5F) + 7F
            );
        g.DrawString("(вид и категория отправления)", fntGalririxTextBold, prnBrush, origin.X + 28F, origin.Y - 68.5F + 7F, sfmtCenterTop);
        g.DrawString("за №", fntGalririxText, prnBrush, origin.X + 52.5F, origin.Y - 68.5F + 7F, sfmtLeftBottom);
        g.DrawLine(blueLine,
            origin.X + metrics.l3 + metrics.l4 - 70F, origin.Y - 68.5F + 7.5F,
            origin.X + metrics.l3 + metrics.l4, origin.Y - 68.5F + 7.5F
            );

        // Fourteen 5 mm number cells stepping left from the right end of the top row.
        for (int i = 1; i <= 14; i++) {
          g.DrawLine(blueLine, origin.X + metrics.l3 + metrics.l4 - 5.0F * i, origin.Y - 68.5F + 7.5F, origin.X + metrics.l3 + metrics.l4 - 5.0F * i, origin.Y - 68.5F);
        }

        //  Строка даты
        g.DrawString("Дата приема: ", fntGalririxText, prnBrush, origin.X + 6F, origin.Y - 68.5F + 14F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 26F, origin.Y - 68.5F + 14F, origin.X + 64F, origin.Y - 68.5F + 14F);
        g.DrawString("Сумма", fntGalririxText, prnBrush, origin.X + 65F , origin.Y - 68.5F + 14F, sfmtLeftBottom);

        //  Строка суммы
        g.DrawLine(blueLine, origin.X + 75F, origin.Y - 68.5F + 14F, origin.X + 108F, origin.Y - 68.5F + 14F);

        g.DrawString("руб.", fntGalririxText, prnBrush, origin.X + 108.5F, origin.Y - 68.5F + 14F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 114F, origin.Y - 68.5F + 14F, origin.X + 124F, origin.Y - 68.5F + 14F);
        g.DrawString("коп.", fntGalririxText, prnBrush, origin.X + 124F, origin.Y - 68.5F + 14F, sfmtLeftBottom);

        //  Объявленная ценность
        g.DrawString("объявленная ценность на", fntGalririxText, prnBrush, origin.X + 6F, origin.Y - 68.5F + 21F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 39F, origin.Y - 68.5F + 21F, origin.X + 53F, origin.Y - 68.5F + 21F);
        g.DrawString("руб. наложенный платеж на", fntGalririxText, prnBrush, origin.X + 53.5F, origin.Y - 68.5F + 21F, sfmtLeftBottom);

        //  наложенный платеж
        g.DrawLine(blueLine, origin.X + 94.5F, origin.Y - 68.5F + 21F, origin.X + 108.5F, origin.Y - 68.5F + 21F);
        g.DrawString("руб.", fntGalririxText, prnBrush, origin.X + 108.5F, origin.Y - 68.5F + 21F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 114F, origin.Y - 68.5F + 21F, origin.X + 124F, origin.Y - 68.5F + 21F);
        g.DrawString("коп.", fntGalririxText, prnBrush, origin.X + 124F, origin.Y - 68.5F + 21F, sfmtLeftBottom);


        //  Наименование получателя
        g.DrawString("наименование адресата", fntGalririxText, prnBrush, origin.X + 6.0F, origin.Y - 68.5F + 28.0F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 44.0F, origin.Y - 68.5F + 28.0F, origin.X + metrics.l3 + metrics.l4 - 3F, origin.Y - 68.5F + 28.0F);


        //  Адрес
        g.DrawString("адрес", fntGalririxText, prnBrush, origin.X + 6f, origin.Y - 68.5F + 35.0F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 44.0F, origin.Y - 68.5F + 35.0F, origin.X + metrics.l3 + metrics.l4 - 3F, origin.Y - 68.5F + 35.0F);
        // индекс получателя
        g.DrawLine(blueLine, origin.X + 14F, origin.Y - 68.5F + 35F, origin.X + 44F, origin.Y - 68.5F + 35F);
  
        // Six postal-code cells between origin.X + 14 and + 44, 6.5 mm tall, on the address row;
        // the digits below are centred at origin.X + 16.5 + 5i.
        for (int i = 0; i <= 6; i++) {
          g.DrawLine(blueLine, origin.X + 14F + 5F * i, origin.Y - 68.5F + 35F, origin.X + 14F + 5F * i, origin.Y - 68.5F + 35 - 6.5f);
        }
        g.DrawLine(blueLine, origin.X + 14F, origin.Y - 68.5F + 35 - 6.5f, origin.X + 44F, origin.Y - 68.5F + 35 - 6.5f);

        g.DrawLine(blueLine, origin.X + 6.0F, origin.Y - 68.5F + 35.0F + 7.0F, origin.X + metrics.l3 + metrics.l4 - 3F, origin.Y - 68.5F + 35.0F + 7.0F);

        //  Положение вручен оплачен
        g.DrawString("Вручен, выплачен \"", fntGalririxText, prnBrush, origin.X + 3F, origin.Y - 16f, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 28F, origin.Y - 16F, origin.X + 34F, origin.Y - 16F);
        g.DrawString("\"", fntGalririxText, prnBrush, origin.X + 34.5F, origin.Y - 16F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 36F, origin.Y - 16F, origin.X + 58F, origin.Y - 16F);
        g.DrawString("20", fntGalririxText, prnBrush, origin.X + 58.5F, origin.Y - 16F, sfmtLeftBottom);
        g.DrawLine(blueLine, origin.X + 62F, origin.Y - 16F, origin.X + 66F, origin.Y - 16F);
        g.DrawString("г.", fntGalririxText, prnBrush, origin.X + 66.5F, origin.Y - 16F, sfmtLeftBottom);

        g.DrawString("лично", fntGalririxText, prnBrush, origin.X + 75F + 11F, origin.Y - 18.5F, sfmtCenterBottom);
        g.DrawLine(blueLine, origin.X + 75F, origin.Y - 18.5F, origin.X + 97F, origin.Y - 18.5F);
        g.DrawString("по доверенности", fntGalririxText, prnBrush, origin.X + 75F + 11F, origin.Y - 18.5F, sfmtCenterTop);

        g.DrawLine(blueLine, origin.X + 102F, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4, origin.Y - 16F);
        g.DrawString("(кому)", fntGalririxTextBold, prnBrush, origin.X + 115f + 3f, origin.Y - 16F, sfmtCenterTop);

        
        // Postmark captions are stacked using the printer's line height for the bold label font.
        this.DrawMarkArea(g, origin.X + 3F + 12.5F, origin.Y - 0.5F);
        g.DrawString("(оттиск КПШ ОПС места", fntGalririxTextBold, prnBrush, origin.X + 3F + 12.5F, origin.Y + 12F + 0.5F, sfmtCenterTop);
        g.DrawString("назначения и дня", fntGalririxTextBold, prnBrush, origin.X + 3F + 12.5F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold), sfmtCenterTop);
        g.DrawString("поступления отправления)", fntGalririxTextBold, prnBrush, origin.X + 3F + 12.5F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold) * 2, sfmtCenterTop);

        this.DrawMarkArea(g, origin.X + metrics.l3 + metrics.l4 - 12.5F, origin.Y - 0.5F);
        g.DrawString("(оттиск КПШ ОПС места", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F, origin.Y + 12F + 0.5F, sfmtCenterTop);
        g.DrawString("и дня оформления", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold), sfmtCenterTop);
        g.DrawString("уведомления)", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l4 - 12.5F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold) * 2, sfmtCenterTop);

        g.DrawLine(blueLine, origin.X + 3F + 25F + 10F, origin.Y + 15F, origin.X + metrics.l3 + metrics.l4 - 25F - 10F, origin.Y + 15F);
        g.DrawString("(подпись руководителя объекта почтовой связи)", fntGalririxTextBold, prnBrush, origin.X + 3F + (metrics.l3 + metrics.l4) / 2F, origin.Y + 15F, sfmtCenterTop);
      }

      Font font;
      string whoString = string.Empty;
      string whereString = string.Empty;
      float annB, annA, barType2Width;

      //  Получатель 
      //
      whoString = m_Data.ToName.Trim();

      //  Убираем перенос
      whoString = whoString.Replace(STRING_NEWLINE, " ");

      //  Текст заголовка
      barType2Width = g.MeasureString("наименование адресата", fntGalririxText).Width;  
      // The name must fit the block width minus 9 mm and the label; the font shrinks from
      // PositionsFont2 to no less than 7 pt.
      annB = metrics.l3 + metrics.l4 - 9F;

      //  Определяем размер шрифта
      font = FontZipDigit;

      float destlen = g.MeasureString(whoString, font).Width;
      annA = metrics.PositionsFont2;


      while (destlen > annB - barType2Width && annA > 7) {
        annA--;
        font = new Font("Verdana", annA, FontStyle.Regular, GraphicsUnit.Point);

        destlen = g.MeasureString(whoString, font).Width;
      }

      // без переноса (1 строка имени)
      g.DrawString(whoString, font, Brushes.Black, origin.X + 39.5F, origin.Y - 68.5F + 28.5F, sfmtLeftBottom);

      //  Адрес получателя
      //
      whereString = m_Data.ToAddr.Trim();

      whereString = whereString.Replace(STRING_NEWLINE, " ");
      // Same bracket bookkeeping as the other back sides: farSeek counts characters up to and
      // including "(", and a negative value after the second line closes the note.
      int farSeek = whereString.Length + 1;

      if (m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString = whereString + "(" + m_Data.NoteForAddress.Trim();
      }

      int len;
      // 44.5F - длина ключевого слова (куда или кому)
      barType2Width = 44.5F;
      annB = metrics.l3 + metrics.l4 - 10F;
      font = fntLogo;
      destlen = g.MeasureString(whereString, font).Width;
      annA = metrics.PositionsFont2;
      
      // The address budget is two lines of the block width minus 10 mm, less the fixed 44.5 mm
      // label allowance.
      while (destlen > annB * 2F - barType2Width && annA > 7) {
        annA--;
        font = new Font("Verdana", annA, FontStyle.Bold, GraphicsUnit.Point);

        destlen = g.MeasureString(whereString, font).Width;
      }

      len = this.GetFitLength(g, font, annB - barType2Width, whereString);
      farSeek -= len;

      if (len == whereString.Length && m_Data.NoteForAddress.Trim() != string.Empty) {
        whereString += ")";
        len++;
      }

      g.DrawString(whereString.Substring(0, len), font, Brushes.Black, origin.X + 45.5F, origin.Y - 68.5f + 35.5f, sfmtLeftBottom);
      whereString = whereString.Substring(len);
      whereString = whereString.Replace(STRING_NEWLINE, " ");

      if (whereString != string.Empty) {
        len = this.GetFitLength(g, font, annB , whereString);
        farSeek -= len;
        whereString = whereString.Substring(0, len);
        if (m_Data.NoteForAddress.Trim() != string.Empty && farSeek < 0) {
          whereString += ")";
        }
        g.DrawString(whereString, font, Brushes.Black, origin.X + 6f, origin.Y - 68.5F + 42.5F, sfmtLeftBottom);
      }


      //  Индекс получателя
      //
      whereString = m_Data.ToIndex;

      for (int i = 0; i <= whereString.Length - 1; i++) {
        float myNINOX = origin.X + 16.5F + 5.0F * i;
        g.DrawString(whereString.Substring(i, 1), FontZipDigit, Brushes.Black, myNINOX, origin.Y - 68.5F + 35F, sfmtCenterBottom);
      }//прорисовка символов индекса
    }//DrawForm119Back

    /// <summary>
    /// Dotted 50 × 15 mm rectangle drawn from 0.3 mm dots every 0.8 mm, placed above the sender
    /// block on the special notification fronts. The edges stop at the last step below the far
    /// corner.
    /// </summary>
    private void DrawDottedFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
      float x = origin.X - metrics.l2 - 2;
      float y = origin.Y - metrics.h2 - 27;
      float width = 50;
      float height = 15;
      float truba = 0.3f;
      Brush _prnBigBrush = Settings.GetInstance().ADrawFrames ? Brushes.Black : Brushes.Gray;
      for (float i = x; i < x + width; i += 0.8f) {
        g.FillEllipse(_prnBigBrush, i, y, truba, truba);
        g.FillEllipse(_prnBigBrush, i, y + height, truba, truba);
      }//for i

      for (float j = y; j < y + height; j += 0.8f) {
        g.FillEllipse(_prnBigBrush, x, j, truba, truba);
        g.FillEllipse(_prnBigBrush, x + width, j, truba, truba);
      }

    }

    /// <summary>
    /// Front side for the special Form119 variants
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawForm119NewFront(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      //
      float MIDDLE_BOX_X = origin.X - metrics.l2 + metrics.l5 / 2f - 12f;
      float MIDDLE_BOX_Y = origin.Y - 12F - 12.5F;
      //  Место куда клеят марку
      this.DrawMarkArea(g, MIDDLE_BOX_X, MIDDLE_BOX_Y);

      //  линия отделяющая клеевое меcто от марки
      g.DrawLine(redLine, origin.X + metrics.l3 + metrics.l4 + 3, origin.Y + 20f, origin.X + metrics.l3 + metrics.l4 + 3, origin.Y - metrics.h2 - 23f);

      // The dotted box uses its own offsets from the sender block and does not depend on the mark
      // square above.
      DrawDottedFrame(origin, g, metrics);
      //  Выводим Уведомление о вручении

      using (Font fnt = new Font("Times New Roman", (float)(4.5), FontStyle.Bold, GraphicsUnit.Millimeter)) {

        float trnsX1 = origin.X + metrics.l3 + 10;
        float trnsY1 = origin.Y - metrics.h2 - 7F;

        g.DrawString("УВЕДОМЛЕНИЕ", fnt, prnBrush, trnsX1, trnsY1 - 16F, sfmtCenterTop);
        g.DrawString("о вручении:", fnt, prnBrush, trnsX1, trnsY1 - 11F, sfmtCenterTop);
      }

      using (Font fnt = new Font("Times New Roman", 2.75f, FontStyle.Bold, GraphicsUnit.Millimeter)) {

        float trnsX2 = origin.X + metrics.l3 + 40;
        float trnsY2 = origin.Y - metrics.h2 - 8F;
        g.DrawString("Простое", fnt, prnBrush, trnsX2, trnsY2 - 16F, sfmtCenterTop);
        float shift = 12.8F;
        g.DrawLine(blueLine, trnsX2 - 5.5F, trnsY2 - shift, trnsX2 + 5.5F, trnsY2 - shift);
        g.DrawString("Заказное", fnt, prnBrush, trnsX2, trnsY2 - 12.7F, sfmtCenterTop);
      }
      using (Font fnt = new Font("Times New Roman", 2.0f, FontStyle.Bold, GraphicsUnit.Millimeter)) {

        float trnsX = origin.X + 114F;
        float trnsY = origin.Y + 11.5f;
        g.DrawString("ПОЧТА РОССИИ", fnt, prnBrush, trnsX, trnsY, sfmtCenterTop);

      }

      //  выводим надпись на этой стороне напишите свой адрес
      Font font = fntGalririxText;

      // Vertical text format so the hint runs along the right edge.
      StringFormat newLineFormat = new StringFormat(StringFormatFlags.DirectionVertical);

      g.DrawString("На этой стороне напишите свой адрес", font, prnBrush, origin.X + 125F, origin.Y - 60F, newLineFormat);

      //  Выводим название категории почтового отправления

      float x = origin.X;
      float y = origin.Y - metrics.h2 - 3F;

      using (Font fnt1 = new Font("Times New Roman", (float)(2.7), FontStyle.Regular, GraphicsUnit.Millimeter)) {

        // Checkbox grid: two rows 4 mm apart, with columns at 0, 20, 43, 68 and 95 mm from the
        // origin.
        this.DrawCheckBox(g, x, y, "Письмо", fnt1);

        this.DrawCheckBox(g, x, y + 4F, "Заказное(ая)", fnt1);

        this.DrawCheckBox(g, x + 20F, y, "Бандероль", fnt1);

        this.DrawCheckBox(g, x + 20F, y + 4F, "С объявленной", fnt1);
        g.DrawString("ценностью", fnt1, prnBrush,
            x + 24F, y + 7F, sfmtLeftBottom);


        this.DrawCheckBox(g, x + 43F, y, "Посылка", fnt1);

        this.DrawCheckBox(g, x + 43F, y + 4F, "Обыкновенная", fnt1);

        this.DrawCheckBox(g, x + 68F, y, "Почтовый перевод", fnt1);

        this.DrawCheckBox(g, x + 68F, y + 4F, "Ускоренный", fnt1);

        this.DrawCheckBox(g, x + 95F, y + 4F, "Простой", fnt1);

        //  Выводим надпись
        float height = m_Printer.GetHeight(fntGalririxTextBold);
        // Caption lines are spaced by the bold label font's height while drawn with fnt1.
        g.DrawString("(оттиск календарного", fnt1, prnBrush,
            MIDDLE_BOX_X, MIDDLE_BOX_Y + 13F, sfmtCenterTop);

        g.DrawString("штемпеля ОПС места", fnt1, prnBrush,
            MIDDLE_BOX_X, MIDDLE_BOX_Y + 13F + height, sfmtCenterTop);

        g.DrawString("вручения уведомления)", fnt1, prnBrush,
            MIDDLE_BOX_X, MIDDLE_BOX_Y + 13F + height * 2, sfmtCenterTop);

        g.DrawString("ф.119", fnt1, prnBrush,
            origin.X + metrics.l3 + metrics.l4 + 5.5f, origin.Y - metrics.h2 - 26.5f, sfmtCenterTop);

      }

      Type t = this.GetType();
      Assembly a = t.Assembly;
      // The embedded resource name must match the assembly's manifest name exactly; otherwise no
      // stream is returned and loading the image fails. The image is drawn in a 12 × 13 mm box.
      using (System.IO.Stream s = a.GetManifestResourceStream( "PrintEnvelope.post_logo.PNG" ))
      using (Image im = Image.FromStream( s ))
      {
          g.DrawImage(im, origin.X + 108f, origin.Y - 2f, 12f, 13f, false);
      }

    }//DrawForm119NewFront

    /// <summary>
    /// for all envelopes 119
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawForm119Front(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      // Front of the original notification form; the special layouts go to DrawForm119NewFront
      // instead.
      if (ForSpecialFormats(metrics.envelope))
      {
        DrawForm119NewFront(origin, g, metrics);
        return;
      }

      // A 25 mm postmark square centred on the sender block, 24.5 mm above the origin, with a
      // two-line caption under it.
      this.DrawMarkArea(g, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12F - 12.5F);
      g.DrawString("(оттиск КПШ ОПС места", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12F + 0.5F, sfmtCenterTop);
      g.DrawString("и дня вручения уведомления)", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold), sfmtCenterTop);

      //  линия отделяющая клеевое меcто от марки
      g.DrawLine(redLine, origin.X + metrics.l3 + metrics.l4 + 1.5F, origin.Y + 15F, origin.X + metrics.l3 + metrics.l4 + 1.5F, origin.Y - metrics.h2 - 15F);

      // Plain 50 × 15 mm box above the sender block, in place of the dotted one used by the newer
      // layout.
      g.DrawRectangle(blueLine, origin.X - metrics.l2, origin.Y - metrics.h2 - 3F - 15, 50F, 15F);

      using (Font fnt = new Font("Times New Roman", (float)(14F), FontStyle.Regular, GraphicsUnit.Point),
                  fnt1 = new Font("Times New Roman", (float)(12F), FontStyle.Regular, GraphicsUnit.Point)) {

        g.DrawString("УВЕДОМЛЕНИЕ", fnt, prnBrush,
                                                  origin.X + metrics.l3 + 10F, origin.Y - metrics.h2 - 16F, sfmtCenterTop);
        g.DrawString("о вручении:", fnt1, prnBrush,
                                                  origin.X + metrics.l3 + 10F, origin.Y - metrics.h2 - 11F, sfmtCenterTop);
        g.DrawString("Простое Заказное Ускоренное", fntGalririxText, prnBrush,
                                    origin.X + metrics.l3 + 10F, origin.Y - metrics.h2 - 5.5F, sfmtCenterTop);
      }

      // Two checkbox columns, at the origin and 32 mm right, in 4.5 mm steps starting 2 mm below
      // h2.
      this.DrawCheckBox(g, origin.X, origin.Y - metrics.h2 + 2F, "Письмо");

      this.DrawCheckBox(g, origin.X, origin.Y - metrics.h2 + 6.5F, "Бандероль");

      this.DrawCheckBox(g, origin.X, origin.Y - metrics.h2 + 11F, "Посылка");

      this.DrawCheckBox(g, origin.X, origin.Y - metrics.h2 + 15.5F, "Почтовый перевод");

      this.DrawCheckBox(g, origin.X + 32F, origin.Y - metrics.h2 + 2F, "Заказное(ая)");

      this.DrawCheckBox(g, origin.X + 32F, origin.Y - metrics.h2 + 6.5F, "С объявленной");
      g.DrawString("ценностью", fntGalririxText, prnBrush,
          origin.X + 32F + 4F, origin.Y - metrics.h2 + 6.5F + 2.5F, sfmtLeftBottom);

      this.DrawCheckBox(g, origin.X + 32F, origin.Y - metrics.h2 + 11F, "Обыкновенная");

      this.DrawCheckBox(g, origin.X + 32F, origin.Y - metrics.h2 + 15.5F, "Простой");

      this.DrawCheckBox(g, origin.X + 32F, origin.Y - metrics.h2 + 20F, "Ускоренный");

    }


    /// <summary>
    /// Parcel label
    /// </summary>
    /// <param name="origin"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawParcelLabel(PointF origin, IPrinter g, EnvelopeMetrics metrics) {

      // Parcel-label extras: a service box, a postmark square with caption, a heading, two
      // notification checkboxes, lines for value and cash-on-delivery, and weight, fee and
      // signature lines across the sender block.
      g.DrawRectangle(blueLine, origin.X - metrics.l2, origin.Y - metrics.h2 - 33F - 15F, 50F, 15F);
      //  Место куда клеят марку
      this.DrawMarkArea(g, origin.X - metrics.l2 + metrics.l1 + 7F - (25F / 2F), origin.Y - metrics.h1 - 9F + (25F / 2F));

      // The caption is centred under the 25 mm postmark square, 0.5 mm below its lower edge.
      g.DrawString("(Оттиск календарного", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + metrics.l1 + 7F - (25F / 2F), origin.Y - metrics.h1 - 9F + 25F + 0.5F, sfmtCenterTop);
      g.DrawString("штемпеля)", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + metrics.l1 + 7F - (25F / 2F), origin.Y - metrics.h1 - 9F + 25F + 0.5F + m_Printer.GetHeight(fntGalririxTextBold), sfmtCenterTop);

      // The heading font is created and disposed locally, so no per-envelope font changes.
      Font font = new Font("Times New Roman", 14, FontStyle.Regular, GraphicsUnit.Point);
      g.DrawString("ПОСЫЛКА", font, prnBrush, origin.X + metrics.l3 + 10f, origin.Y - metrics.h2 - 35F - 11f, sfmtCenterTop);
      font.Dispose();
      font = null;
      this.DrawCheckBox(
          g,
          origin.X + metrics.l3 - 32F + 17F,
          origin.Y - metrics.h2 - 30F - 6F,
          "Уведомление простое"
      );

      this.DrawCheckBox(
          g,
          origin.X + metrics.l3 - 32F + 17F,
          origin.Y - metrics.h2 - 30F - 2F,
          "Уведомление заказное"
      );

      g.DrawLine(blueLine,
          origin.X + metrics.l3, origin.Y - 32.5F - 16F,
          origin.X + metrics.l3 + metrics.l4, origin.Y - 32.5F - 16F
      );
      g.DrawString("(Сумма объявленной ценности)", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l4 / 2F, origin.Y - 32.5F - 16F, sfmtCenterTop);

      g.DrawLine(blueLine,
          origin.X + metrics.l3, origin.Y - 32.5F - 8F,
          origin.X + metrics.l3 + metrics.l4, origin.Y - 32.5F - 8F
      );
      g.DrawString("(Сумма наложенного платежа)", fntGalririxTextBold, prnBrush, origin.X + metrics.l3 + metrics.l4 / 2F, origin.Y - 32.5F - 8F, sfmtCenterTop);

      // Each answer line starts right after its measured label and ends at the sender postal-code
      // area (l5 − l8).
      float size = g.MeasureString("Вес ", fntGalririxText).Width;
      g.DrawString("Вес ", fntGalririxText, prnBrush, origin.X - metrics.l2, origin.Y - metrics.h2 + 6.5F, sfmtLeftBottom);
      g.DrawLine(blueLine,
          origin.X - metrics.l2 + size, origin.Y - metrics.h2 + 6.5F,
          origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 6.5F
      );

      size = g.MeasureString("Плата ", fntGalririxText).Width;

      g.DrawString("Плата ", fntGalririxText, prnBrush, origin.X - metrics.l2, origin.Y - metrics.h2 + 13F, sfmtLeftBottom);
      g.DrawLine(blueLine,
          origin.X - metrics.l2 + size, origin.Y - metrics.h2 + 13F,
          origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 13F
      );

      g.DrawLine(blueLine,
          origin.X - metrics.l2, origin.Y - metrics.h2 + 19.5F,
          origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 19.5F
      );
      g.DrawString("(подпись оператора)", fntGalririxTextBold, prnBrush, origin.X - metrics.l2 + (metrics.l5 - metrics.l8) / 2F, origin.Y - metrics.h2 + 19.5F, sfmtCenterTop);

    }

    /// <summary>
    /// Draws up to six postal-code digits as thick polylines from the digit table, 9 mm apart and 5
    /// × 10 mm each, with prnBigPen, so Begin_Print must have created the pen. Example: "123" puts
    /// digits at left, left + 9 and left + 18.
    /// </summary>
    public static void DrawBigDigits(IPrinter g, float left, float top, string sIndex) {

      // Trimming drops surrounding spaces, so " 12345" starts at the first cell.
      sIndex = sIndex.Trim( );

      int index;
      // At most six characters are drawn; shorter codes draw only as many as they have.
      int len = 6;// индекс всего состоит из 6 символов
      if (sIndex.Length < len) {
        len = sIndex.Length;
      }

      char[] c = sIndex.ToCharArray();

      // выводим поштучно линии
      for (int i = 0; i <= len - 1; i++) {

        // Character minus '0' gives the row index; any character outside '0'..'9' falls outside
        // 0..9.
        index = c[i] - ((byte)'0');

        // Non-digits draw nothing but still advance 9 mm, so the following digits stay in their
        // own cells.
        if (!(index < 0 || index > 9)) {

          PointF pointTmp = PointF.Empty;
          // Walks coordinate pairs; a segment is drawn from the previous point to each point after
          // the first.
          for (int j = 0; j <= aBigDigitsIndexTable.GetLength(1) - 1; j += 2) {

            // A −1 x value marks the end of a shorter polyline.
            if (aBigDigitsIndexTable[index, j] == -1) break;

            // Grid units scale by 5 mm: column 1, row 2 lies 5 mm right of and 10 mm below the
            // digit's top-left.
            PointF pointNext = new PointF(left + aBigDigitsIndexTable[index, j] * 5f, top + aBigDigitsIndexTable[index, j + 1] * 5f);

            if (j > 0) {
              g.DrawLine(prnBigPen, pointTmp, pointNext);
            }
            pointTmp = pointNext;

          }//for j

        }//if

        // The 9 mm step matches the stencil cells drawn by DrawZipDottedFrames.
        left += 9F;

      }//for i

    }//DrawBigDigits
    /// <summary>
    /// Default postmark square: half-size 12.5, which gives 25 mm.
    /// </summary>
    private void DrawMarkArea(IPrinter g, float xbox, float ybox) {
      this.DrawMarkArea(g, xbox, ybox, 12.5F);
    }//DrawMarkArea

    /// <summary>
    /// Draws a square of side 2 × halfsize centred on (xbox, ybox) with the blue pen.
    /// </summary>
    private void DrawMarkArea(IPrinter g, float xbox, float ybox, float halfsize) {
      g.DrawLine(blueLine, xbox - halfsize, ybox - halfsize, xbox + halfsize, ybox - halfsize);
      g.DrawLine(blueLine, xbox - halfsize, ybox + halfsize, xbox + halfsize, ybox + halfsize);
      g.DrawLine(blueLine, xbox - halfsize, ybox - halfsize, xbox + halfsize, ybox - halfsize);
      g.DrawLine(blueLine, xbox - halfsize, ybox - halfsize, xbox - halfsize, ybox + halfsize);
      g.DrawLine(blueLine, xbox + halfsize, ybox - halfsize, xbox + halfsize, ybox + halfsize);
    }

    /// <summary>
    /// Returns the widest rendered width among the strings, measured with the given font; an empty
    /// array gives 0.
    /// </summary>
    private float GetMaxWidth(string[] textarr, Font fnt, Graphics g) {

      float max = 0;

      foreach (string val in textarr) {
        float width = g.MeasureString(val, fnt).Width;
        if (width > max) {
          max = width;
        }
      }

      return max;

    }

    /// <summary>
    /// Get dimensions for reproduction image with given width and height
    /// So sizes fit in given frame with maximization of occupied space and keep proportion
    /// </summary>
    /// <param name="img_width"></param>
    /// <param name="img_height"></param>
    /// <param name="width">Given maximum</param>
    /// <param name="height">Given maximum</param>
    public static void NormalizeProportion(float img_width,float img_height, ref float width, ref float height) {
      // Fits an image's aspect ratio inside width × height, keeping the largest size that fits.
      // Example: a 100 × 50 image in 60 × 40 gives 80 > 60, so the result is 60 × 30; in 100 × 40
      // the result is 80 × 40.
      double proportion = img_width / img_height;

      // Width needed to use the full height; if it is smaller than the box, height limits the
      // size, otherwise width does.
      float new_width = (float)(height * proportion);
      if (new_width < width) {
        width = new_width;
      }
      else {
        height = (float)(width / proportion);
      }
    }

    /// <summary>
    /// Sizes and aligns the logo image, then draws it. In fill mode it can keep proportions within
    /// the logo area; otherwise it can use the image's own size. Alignment settings then override
    /// the position passed in.
    /// </summary>
    private void DrawLogoImage(float xmain, float ymain, EnvelopeMetrics metrics, float xpos, float ypos, float width, float height, Image img) {
        Settings settings = Settings.GetInstance();

        //  Расчитываем размеры картинки если она должна их сохранять
        if (settings.ALogoFill) {
            if (settings.ALogoKeepProportion) {
                // Pixels are turned into millimetres by dividing by 3.8, about 96 pixels per inch
                // (96 / 25.4 ≈ 3.78); a 380-pixel image becomes 100 mm.
                float img_width = (float)(img.Width / 3.8);
                float img_height = (float)(img.Height / 3.8);
                NormalizeProportion(img_width, img_height, ref width, ref height);
            }
        }
        else if (settings.ALogoUseImageSize) {
          width = (float)(img.Width / 3.8);
          height = (float)(img.Height / 3.8);
        }

        //  Вычисляем выравнивания
        AlignMode mode_h = settings.ALogoAligmnentH;
        // None keeps the position given by DrawLogo; Left, Right and Middle place the image
        // against or within the format's logo area.
        if (mode_h != AlignMode.None) {
            switch (mode_h) {
                case AlignMode.Left:
                    xpos = xmain + metrics.LogoAreaX;
                    break;
                case AlignMode.Right:
                    xpos = xmain + metrics.LogoAreaX + metrics.LogoAreaWidth - width;
                    break;
                case AlignMode.Middle:
                    xpos = xmain + metrics.LogoAreaX + (metrics.LogoAreaWidth - width) / 2f;
                    break;
            }
        }

        // For the vertical axis, Left means top of the logo area, Right means bottom and Middle
        // means centred.
        AlignMode mode_v = settings.ALogoAligmnentV;
        if (mode_v != AlignMode.None) {
            switch (mode_v) {

                case AlignMode.Left:
                    ypos = ymain + metrics.LogoAreaY;
                    break;
                case AlignMode.Right:
                    ypos = ymain + metrics.LogoAreaY + metrics.LogoAreaHeight - height;
                    break;
                case AlignMode.Middle:
                    ypos = ymain + metrics.LogoAreaY + (metrics.LogoAreaHeight - height) / 2f;
                    break;

            }//switch
        }

        //  Выводим картинку
        m_Printer.DrawImage(img, xpos, ypos, width, height, false);

    }

    /// <summary>
    /// Draws the logo file when it exists. A missing file shows a green crossed box in preview
    /// only, and loading or drawing errors are logged rather than raised.
    /// </summary>
    private void DrawLogoFile(float xmain, float ymain, EnvelopeMetrics metrics, float xpos, float ypos, float width, float height, string logofilename)
    {
      try
      {
        if (File.Exists(logofilename))
        {
          // The image is disposed once drawn; it is reloaded from disk for every envelope.
          using (Image img = Image.FromFile(logofilename))
          {
            DrawLogoImage(xmain, ymain, metrics, xpos, ypos, width, height, img);
          }
        }
        else
        {
          if (!isRealPrinter)
          {
            using (Pen pen = new Pen(Brushes.Green, 0.1f))
            {
              m_Printer.DrawRectangle(
                          pen,
                          xpos,
                          ypos,
                          width,
                          height);
              m_Printer.DrawLine(pen, xpos, ypos, xpos + width, ypos + height);
              m_Printer.DrawLine(pen, xpos, ypos + height, xpos + width, ypos);
            }
          }
        }
      }
      catch (Exception e)
      {
        log.Error("error in DrawLogo", e);
      }
    }

    /// <summary>
    /// Chooses the logo box: in fill mode the format's logo area relative to the origin, otherwise
    /// the absolute position and size from the settings.
    /// </summary>
    private void DrawLogo(float xmain, float ymain, EnvelopeSize envelope, string logofilename)
    {
        EnvelopeMetrics metrics = Factory.Metrics(envelope);
        Settings settings = Settings.GetInstance();

        float xpos;
        float ypos;
        float width;
        float height;

        if ((settings).ALogoFill)
        {
            xpos = xmain + metrics.LogoAreaX;
            ypos = ymain + metrics.LogoAreaY;
            width = metrics.LogoAreaWidth;
            height = metrics.LogoAreaHeight;
        }
        else
        {
            xpos = settings.ALogoX;
            ypos = settings.ALogoY;
            width = settings.AWidthLogo;
            height = settings.AHeightLogo;
        }

        this.DrawLogoFile(xmain, ymain, metrics, xpos, ypos, width, height, logofilename);

    }

    /// <summary>
    /// count text measures
    /// </summary>
    /// <param name="g"></param>
    /// <param name="items"></param>
    /// <param name="width"></param>
    /// <param name="height"></param>
    /// <param name="first_line_height"></param>
    private void MeasureText(IPrinter g, IEnumerable<TextItem> items, out float width, out float height, out float first_line_height) {

      // Measures a list of chunks split into lines by LineBreak items. Width is the longest line,
      // height is the sum of each line's tallest chunk, and first_line_height is the first line's
      // height. Example: widths 20 + 30, a break, then 40, with height 2.1 each, give 50 × 4.2 and
      // 2.1.
      height = 0;
      width = 0;
      first_line_height = 0;

      float line = 0, cur_y = 0;

      foreach (TextItem item in items) {

        TextChunk txt = item as TextChunk;
        if (txt != null) {
          line += txt.GetWidth( g );
          if (txt.GetHeight( g ) > cur_y) {
            cur_y = txt.GetHeight( g );
          }
        } else {

          // A line break closes the current line: its width competes for the maximum, and its
          // height is added.
          if (line > width) {
            width = line;
          }
          height = height + cur_y;
          if (0 == first_line_height) {
            first_line_height = cur_y;
          }

          cur_y = 0;
          line = 0;
        }
      }
      // The last line has no closing break, so it is added after the loop.
      height = height + cur_y;
      if (line > width) {
        width = line;
      }
      // With a single line, the first line's height is the whole height.
      if (0 == first_line_height) {
        first_line_height = height;
      }
    }

    /// <summary>
    /// Draw text string constructed in items
    /// </summary>
    /// <param name="g"></param>
    /// <param name="items"></param>
    /// <param name="x"></param>
    /// <param name="y"></param>
    private void DrawText(IPrinter g, IEnumerable<TextItem> items, float x, float y) {

      // Draws chunks left to right, each bottom-aligned (Far) at the current y. A LineBreak
      // returns to x and moves down by the tallest chunk of the line just drawn.
      Brush black_brush = Brushes.Black;
      StringFormat fmt = new StringFormat(StringFormatFlags.NoWrap);
      // Bottom alignment means y is the text's bottom edge, which is why DrawGALRIRIXLogoText
      // passes the first line's bottom.
      fmt.LineAlignment = StringAlignment.Far;

      float cur_x = x;
      float cur_y = y;
      float cur_y_dif = 0;

      foreach (TextItem item in items) {

        TextChunk txt = item as TextChunk;

        // A non-chunk item is treated as a line break.
        if( txt == null){//then it is new string
          cur_x = x;
          cur_y += cur_y_dif;
          cur_y_dif = 0;

        } else {

          g.DrawString(txt.Body, txt.Font, black_brush, cur_x, cur_y, fmt);
          cur_x += txt.GetWidth(g);

          if (txt.GetHeight(g) > cur_y_dif) {
            cur_y_dif = txt.GetHeight(g);
          }
        }

      }

    }//DrawText

    /// <summary>
    /// надпись о программе
    /// </summary>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    /// <param name="env"></param>
    /// <param name="xmain"></param>
    /// <param name="ymain"></param>
    private void DrawGALRIRIXLogoText(IPrinter g, EnvelopeMetrics metrics, float xmain, float ymain, EnvelopeSize env) {

      // Builds and draws the program caption: an opening phrase that depends on the format, the
      // bold program name, then version text either on the same line or on a second line. The
      // block's bottom edge lands at ymain.
      Font fnt = new Font("Verdana", metrics.SizeFontGALRIRIXText, FontStyle.Regular, GraphicsUnit.Point);
      Font fnt_bold = new Font("Verdana", metrics.SizeFontGALRIRIXText, FontStyle.Bold, GraphicsUnit.Point);

      // The custom-blank notify case needs a current index of 0 or more as well; && binds tighter
      // than ||.
      bool is_form119 = metrics.IsForm119() || CustomBlank.Manager.Instance.CurrentIndex >= 0 && CustomBlank.Manager.Instance.CurrentIsNotify;

      List<TextItem> list = new List<TextItem>();

      // Letters, parcel labels and notification forms each get their own opening words; any other
      // format starts directly with the program name.
      if (metrics.IsLetter()) {

        list.Add(new TextChunk(fnt, "Конверт"));
        list.Add(new TextChunk(fnt, "напечатан"));
        list.Add(new TextChunk(fnt, "в"));
        list.Add(new TextChunk(fnt, "программе"));
      } else if (env == EnvelopeSize.FormJaF7p) {

        list.Add(new TextChunk(fnt, "Ярлык напечатан в программе"));
      }
      else if (is_form119) {
        list.Add(new TextChunk(fnt, "Уведомление напечатано в программе"));
      }

      list.Add(new TextChunk(fnt_bold, "«Печать конвертов!»"));

      // Exactly one version label keeps the caption's tail on the same line; any other value adds
      // a line break and the version text.
      if (m_version == "Домашняя версия") {
        list.Add(new TextChunk(fnt, ", www.envelope-printing.example"));
      } else {
        list.Add(new LineBreak());
        list.Add(new TextChunk(fnt, m_version + ". Подробнее — www.envelope-printing.example"));
      }

      float width, height, text_h1;
      // Sizes are measured first so the block can be positioned from its bottom edge.
      this.MeasureText(g, list, out width, out height, out text_h1);

      // On non-notification formats a white backing hides any frame lines under the caption.
      if (!metrics.IsForm119()) {
        float delta = 0;
        g.FillRectangle(Brushes.White, xmain - delta, ymain - height - delta, width + delta * 2f, height + delta * 2f);
      }

      this.DrawText(g, list, xmain, ymain - height + text_h1);
    }

    /// <summary>
    /// A 2.5 mm square whose bottom edge is at ybox, with the label 4 mm to its right, vertically
    /// centred on the square.
    /// </summary>
    private void DrawCheckBox(IPrinter g, float xbox, float ybox, string s) {
      g.DrawRectangle(blueLine, xbox, ybox - 2.5F, 2.5F, 2.5F);
      StringFormat fmt = new StringFormat(StringFormatFlags.NoWrap);
      fmt.LineAlignment = StringAlignment.Center;
      g.DrawString(s, fntGalririxText, prnBrush, xbox + 4F, ybox - (2.5F / 2F), fmt);

    }

    /// <summary>
    /// The same checkbox with a 3 mm-wide box and a caller-supplied font; the caller keeps
    /// ownership of the font.
    /// </summary>
    private void DrawCheckBox(IPrinter g, float xbox, float ybox, string s, Font f) {
      g.DrawRectangle(blueLine, xbox, ybox - 2.5F, 3, 2.5F);
      StringFormat fmt = new StringFormat(StringFormatFlags.NoWrap);
      fmt.LineAlignment = StringAlignment.Center;
      g.DrawString(s, f, prnBrush, xbox + 4F, ybox - (2.5F / 2F), fmt);

    }

    /// <summary>
    /// Return symbol number which can fit in  MaxWidth
    /// </summary>
    /// <param name="g"></param>
    /// <param name="fnt"></param>
    /// <param name="MaxWidth"></param>
    /// <param name="s"></param>
    /// <returns></returns>
    private int GetFitLength(IPrinter g, Font fnt, float MaxWidth, string s) {
      // Returns how many leading characters of s fit in MaxWidth when cutting only at break points
      // (stop symbols, or before start symbols, spaces and line breaks). The count includes the
      // break character. An empty string returns 0. If even the first run is too wide, that run is
      // returned anyway, so callers always make progress.
      if (s == string.Empty) {
        return 0;
      }

      float aWidth = 0;
      int len = 0;
      int prevlen = 0;
      int count = s.Length - 1;
      char[] chars = s.ToCharArray();
      // Each pass extends len to the next break point and measures; the last fitting break is kept
      // in prevlen.
      while (aWidth <= MaxWidth) {
        prevlen = len;
        int i;
        // Scans forward from len + 1; it stops at a stop symbol, or just before a start symbol,
        // space or CR/LF.
        for (i = len + 1; i <= count; ++i) {
          len = i;

          // Example: for "ab cd", the first pass stops at 'b' because a space follows, so len = 1.
          if (STRING_STOPSYMBOLS.IndexOf(chars[i]) >= 0
              || (i < count && STRING_STARTSYMBOLS.IndexOf(chars[i + 1]) >= 0)
              || (i < count && STRING_NEWLINE.IndexOf(chars[i + 1]) >= 0)
              ) {

            break;
          }
        }
        // The measured prefix runs up to, but not including, the character at len; the returned
        // count (len + 1) includes it.
        string ss = s.Substring(0, len);
        aWidth = g.MeasureString(ss, fnt).Width;

        // The first run is already too wide: it is returned anyway rather than 0. Example: "ab cd"
        // with a tiny width returns 1, so just "a" is printed.
        if (prevlen == 0 && aWidth > MaxWidth) {
          return len + 1;
        }
        // Stops before an embedded line break when the text up to it fits.
        if ((len < count) && (aWidth <= MaxWidth) && (STRING_NEWLINE.IndexOf(chars[len + 1]) >= 0)) {
          return len + 1;
        }
        // Too wide: fall back to the previous break. For "ab cd" in a width that fits "a" but not
        // "ab c", the result is 2, printing "ab".
        if (aWidth > MaxWidth) {
          return (prevlen + 1);
        }
        // The scan reached the end and everything fits, so the whole length is returned (len + 1
        // equals s.Length).
        if (len == count) {
          return len + 1;
        }
      }
      return len + 1;
    }

    #region Form119 Ukraine

    /// <summary>
    /// Ukrainian notification form; the side is chosen by page parity exactly as in DrawForm119.
    /// The front background respects the frame setting here, and the back checks it itself.
    /// </summary>
    private void DrawUkrainianForm119(PointF orig, IPrinter g, EnvelopeMetrics metrics) {

      if ((m_PageNo % 2 == 1 && m_allPage) || (m_PageOdd && !m_allPage)) {

        if (!isRealPrinter || Settings.GetInstance().ADrawFrames) {
          DrawUkrainianForm119Front(orig, g, metrics);
        }
        
      }

      if ((m_PageNo % 2 == 0 && m_allPage) || (m_PageEven && !m_allPage)) {

        DrawUkrainianForm119Back(orig, g, metrics);

      }

    }

    /// <summary>
    /// Сторона с адресом отправителя
    /// </summary>
    /// <param name="orig"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawUkrainianForm119Front(PointF orig, IPrinter g, EnvelopeMetrics metrics) {


      // Sender side. Within the frame setting it draws an embedded logo, separator, service box,
      // address lines and headings. It always prints the notification return address, sender name
      // and postal code into the right-hand lines, 5 mm apart.
      PointF origin = new PointF(orig.X, orig.Y);

      // The whole Ukrainian layout sits 5 mm left of the common origin.
      origin.X -= 5f;
      if (!isRealPrinter || Settings.GetInstance().ADrawFrames)
      {

      Type t = this.GetType();
      Assembly a = t.Assembly;

      // The resource name must match the embedded image's manifest name for the stream to load.
      using (System.IO.Stream s = a.GetManifestResourceStream( "PrintEnvelope.post_logo_uk.jpg" ))
      using (Image im = Image.FromStream( s ))
      {
      g.DrawImage(im, origin.X+63F, origin.Y-67F, 14F, 8F, false);

      }

      g.DrawLine(redLine, origin.X + 5 + 1F, origin.Y + 25F - 5F, origin.X + 5 + 1, origin.Y - 68 - 5F);
      g.DrawRectangle(blueLine, origin.X + 10F, origin.Y - 30F, 40F, 15F);

      g.DrawLine(blueLine, origin.X + 62F, origin.Y + 1F, origin.X + 126F, origin.Y + 1F);
      g.DrawLine(blueLine, origin.X + 62F, origin.Y + 6F, origin.X + 126F, origin.Y + 6F);
      g.DrawLine(blueLine, origin.X + 62F, origin.Y + 11F, origin.X + 126F, origin.Y + 11F);
      g.DrawLine(blueLine, origin.X + 62F, origin.Y + 16F, origin.X + 126F, origin.Y + 16F);
      g.DrawLine(blueLine, origin.X + 62F, origin.Y + 21F, origin.X + 126F, origin.Y + 21F);

      //  (служебные отметки)
      g.DrawString("(службовi вiдмiтки)", fntGalririxTextBold, prnBrush, origin.X + 30.5F, origin.Y - 14.5F, sfmtCenterTop);

      //  Ф. 119
      g.DrawString("ф.119", fntGalririxText, prnBrush, origin.X + 125F, origin.Y - 64F, sfmtLeftBottom);

      using (Font font = new Font("Times", 10F, FontStyle.Bold, GraphicsUnit.Point)) {
        //  Подлежит возврату
        g.DrawString("Пiдлягає поверненню", font, prnBrush, origin.X + 78F, origin.Y - 11F, sfmtLeftBottom);
      }

      using (Font font = new Font("Times", 8F, FontStyle.Regular, GraphicsUnit.Point)) {
        //  Наименование
        g.DrawString("Найменування вiдправника поштового вiдправлення", font, prnBrush, origin.X + 62F, origin.Y - 7F, sfmtLeftBottom);
        g.DrawString("його адреса, поштовий iндекс", font, prnBrush, origin.X + 62F, origin.Y - 4F, sfmtLeftBottom);
      }

      using (Font font = new Font("Times", 14F, FontStyle.Bold, GraphicsUnit.Point)) {
        //  ПОВІДОМЛЕННЯ
        g.DrawString("ПОВIДОМЛЕННЯ", font, prnBrush, origin.X + 48F, origin.Y - 49F, sfmtLeftBottom);
      }

      using (Font font = new Font("Times", 12F, FontStyle.Regular, GraphicsUnit.Point)) {
        g.DrawString("про вручення поштового вiдправлення", font, prnBrush, origin.X + 34F, origin.Y - 43F, sfmtLeftBottom);
      }

      using (Font font = new Font("Times", 11F, FontStyle.Regular, GraphicsUnit.Point)) {
      g.DrawString("(просте,рекомендоване)", font, prnBrush, origin.X + 51F, origin.Y - 39F, sfmtLeftBottom);
      }

      using (Font font = new Font("Times", 9F, FontStyle.Regular, GraphicsUnit.Point)) {
        g.DrawString("(потрiбне пiдкреслити)", font, prnBrush, origin.X + 56F, origin.Y - 36F, sfmtLeftBottom);
      }

      }
      //  Адресаты
      //
      float lineWidth = 64F;

      // The sender lines start 62 mm right of the shifted origin and are 64 mm wide.
      float left = origin.X + 62F;

      string str;
      int len;
      int t4;

      // The font for each block shrinks from PositionsFont2 so the text fits two 64 mm lines.
      float startfont = metrics.PositionsFont2;
      //  Отправитель
      //

      float topLine = 1.5f;

      // The return address takes up to two lines; the name follows on the next free lines and the
      // postal code after that.
      str = m_Data.NotifyAddrFrom.Trim();
      str = str.Replace(STRING_NEWLINE, " ");

      // The font is released by using; the name block below builds its own font.
      using (Font font = GetFittingFont(g, startfont, str, lineWidth * 2, FontStyle.Regular)) {

        t4 = 0;

        // At most two lines per block; the first line sits 1.5 mm below the origin, and each next
        // one is 5 mm lower.
        while (str != string.Empty && t4 < 2) {
          len = this.GetFitLength(g, font, lineWidth, str);
          g.DrawString(str.Substring(0, len), font, Brushes.Black, left, origin.Y + topLine + 0.5F, sfmtLeftBottom);
          topLine += 5F;
          // The remainder starts one character past the returned count, and the Substring guard
          // keeps the index within the string.
          len++;
          t4++;
          str = str.Substring(len < str.Length ? len : str.Length);
        }
      }

      str = m_Data.FromName.Trim();
      str = str.Replace(STRING_NEWLINE, " ");

      using (Font font1 = GetFittingFont(g, startfont, str, lineWidth * 2, FontStyle.Regular)) {
        t4 = 0;

        while (str != string.Empty && t4 < 2) {
          len = this.GetFitLength(g, font1, lineWidth, str);
          g.DrawString(str.Substring(0, len), font1, Brushes.Black, left, origin.Y + topLine + 0.5F, sfmtLeftBottom);
          topLine += 5F;
          len++;
          t4++;
          str = str.Substring(len < str.Length ? len : str.Length);
        }

        // The postal code is drawn on the line after the name, with the name's font and no
        // wrapping.
        str = m_Data.NotifyIndexFrom.Trim();
        str = str.Replace(STRING_NEWLINE, " ");
        
        g.DrawString(str, font1, Brushes.Black, left, origin.Y + topLine, sfmtLeftBottom);
      }

    }

    /// <summary>
    /// Возвращает шрифт, умещающийся в рамки
    /// </summary>
    /// <param name="g"></param>
    /// <param name="startfont"></param>
    /// <param name="s"></param>
    /// <param name="len"></param>
    /// <returns></returns>
    private Font GetFittingFont(IPrinter g, float startfont, string s, float len, System.Drawing.FontStyle fontStyle) {

      // Returns a new Verdana font, starting one point below startfont, reduced 1 pt at a time
      // until s fits within len. Once the size is 7 or less it is returned even if the text is
      // still too wide. The caller must dispose the result.
      do {

        // The decrement comes first, so startfont itself is never tried; starting at 11, the first
        // try is 10.
        startfont--;
          //  Создаем шрифт
        Font ret = new Font("Verdana", startfont, fontStyle, GraphicsUnit.Point);

        //  Проверяем влезает строчка или нет
        float maxLN = g.MeasureString(s, ret).Width;
        // A failed size is disposed before the next attempt, so only the returned font stays
        // alive.
        if (maxLN > len && startfont > 7F) {
          ret.Dispose( );
          continue;
        }

        return ret;

      } while (true);
    }

    /// <summary>
    /// Сторона с адресом получателя
    /// </summary>
    /// <param name="orig"></param>
    /// <param name="g"></param>
    /// <param name="metrics"></param>
    private void DrawUkrainianForm119Back(PointF orig, IPrinter g, EnvelopeMetrics metrics) {

      // Recipient side of the Ukrainian form. It draws a rotated glue caption, separator, stepped
      // red outline and ruled fields, then prints the recipient name and address with the optional
      // bracketed note.
      PointF origin = new PointF(orig.X, orig.Y);
      origin.X -= 5f;


      if (!isRealPrinter || Settings.GetInstance().ADrawFrames)
      {

        //  Место наклеивания
        using (Font font = new Font("Times New Roman", 3, FontStyle.Regular, GraphicsUnit.Millimeter, this.fntGalririxText.GdiCharSet, true)) {
          // Text drawn under a 180° rotation, so the point is negated, and the saved state is
          // restored right after.
          float x = origin.X + 142f;
          float y = origin.Y - 24f;
          object oo = g.SaveGraphicState();

          // RotateTransformNotAppend applies the turn so that negated coordinates map back onto
          // the intended point.
          g.RotateTransformNotAppend(180F);
          StringFormat sfmt = new StringFormat(StringFormatFlags.DirectionVertical);
          sfmt.Alignment = StringAlignment.Center;
          g.DrawString("МIСЦЕ НАКЛЕЮВАННЯ", font, prnBrush, -x, -y, sfmt);

          g.RestoreGraphicState(oo);

        }

        //  Дополнительная черта
        g.DrawLine(redLine, origin.X + 137f, origin.Y - 72F, origin.X + 137f, origin.Y + 20f);

        //  Рамка
        PointF[] points = {
                              new PointF(origin.X + 9F, origin.Y - 72F),
                              new PointF(origin.X + 9F, origin.Y - 25F),
                              new PointF(origin.X + 134F, origin.Y - 25F),
                              new PointF(origin.X + 134F, origin.Y - 64F),
                              new PointF(origin.X + 96F, origin.Y - 64F),
                              new PointF(origin.X + 96F, origin.Y - 72F)
                          };
        // Six-point outline: the top-right 38 × 8 mm corner is cut out for the receipt-number
        // field.
        g.DrawPolygon(redLine, points);

        // Both fonts are built from the format's first two position sizes and released by using.
        using (Font font = new Font("Times New Roman", metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point),
                    font0 = new Font("Times New Roman", metrics.PositionsFont1, FontStyle.Regular, GraphicsUnit.Point)) {

          g.DrawLine(blueLine, origin.X + 10 + 4F, origin.Y - 64F, origin.X + 53 + 4F, origin.Y - 64F);
          g.DrawLine(blueLine, origin.X + 57 + 4F, origin.Y - 64F, origin.X + 90 + 4F, origin.Y - 64F);
          g.DrawString("(вид вiдправлення)", font0, prnBrush, origin.X + 30 + 4F, origin.Y - 63.5F, sfmtCenterTop);
          g.DrawString("з", font, prnBrush, origin.X + 54 + 4F, origin.Y - 64f, sfmtLeftBottom);

          g.DrawLine(blueLine, origin.X + 53 + 4F, origin.Y - 56F, origin.X + 53 + 48 + 4, origin.Y - 56F);
          g.DrawString("оголошеною цiннiстю на", font, prnBrush, origin.X + 10 + 4F, origin.Y - 56F, sfmtLeftBottom);
          g.DrawString("з пiсляплатою", font, prnBrush, origin.X + 101 + 4F, origin.Y - 56F, sfmtLeftBottom);

          g.DrawLine(blueLine, origin.X + 15 + 4F, origin.Y - 49F, origin.X + 54 + 4F, origin.Y - 49F);
          g.DrawLine(blueLine, origin.X + 75 + 4F, origin.Y - 49F, origin.X + 125F + 4F, origin.Y - 49F);
          g.DrawString("на", font, prnBrush, origin.X + 10F + 4F, origin.Y - 49F, sfmtLeftBottom);
          g.DrawString("вiдправлене", font, prnBrush, origin.X + 54F + 4F, origin.Y - 49F, sfmtLeftBottom);
          g.DrawString("(число,мiсяць,рiк)", font0, prnBrush, origin.X + 92f + 4F, origin.Y - 48.5F, sfmtCenterTop);

          g.DrawLine(blueLine, origin.X + 21 + 4F, origin.Y - 42F, origin.X + 125 + 4F, origin.Y - 42F);
          g.DrawString("на iм'я", font, prnBrush, origin.X + 10F + 4F, origin.Y - 42F, sfmtLeftBottom);

          g.DrawLine(blueLine, origin.X + 29 + 4F, origin.Y - 34F, origin.X + 125 + 4F, origin.Y - 34F);
          g.DrawString("за адресою", font, prnBrush, origin.X + 10F + 4F, origin.Y - 34F, sfmtLeftBottom);

          g.DrawLine(blueLine, origin.X + 9 + 4F, origin.Y - 27F, origin.X + 125 + 4F, origin.Y - 27F);

          g.DrawLine(blueLine, origin.X + 104 + 4F, origin.Y - 68F, origin.X + 131 + 4F, origin.Y - 68F);
          g.DrawString("за №", font, prnBrush, origin.X + 94 + 4, origin.Y - 68F, sfmtLeftBottom);
          g.DrawString("(касового чека(квитанцiї))", font0, prnBrush, origin.X + 116 + 4, origin.Y - 67.5F, sfmtCenterTop);

          g.DrawLine(blueLine, origin.X + 22 + 4F, origin.Y - 20F, origin.X + 30 + 4F, origin.Y - 20F);
          g.DrawLine(blueLine, origin.X + 32.5F + 4F, origin.Y - 20F, origin.X + 51 + 4F, origin.Y - 20F);
          g.DrawLine(blueLine, origin.X + 53 + 4F, origin.Y - 20F, origin.X + 61.5F + 4F, origin.Y - 20F);
          g.DrawLine(blueLine, origin.X + 83.5F + 4F, origin.Y - 20F, origin.X + 125.5F + 4F, origin.Y - 20F);

          g.DrawString("Вручено\"", font, prnBrush, origin.X + 5F + 4F, origin.Y - 20F, sfmtLeftBottom);
          g.DrawString("\"", font, prnBrush, origin.X + 30.2f + 4F, origin.Y - 20f, sfmtLeftBottom);
          g.DrawString("р. особисто", font, prnBrush, origin.X + 61.5F + 4F, origin.Y - 20F, sfmtLeftBottom);
          g.DrawString("за довiренiстю", font, prnBrush, origin.X + 63F + 4F, origin.Y - 16F, sfmtLeftBottom);

          g.DrawLine(blueLine, origin.X + 28 + 4F, origin.Y, origin.X + 102 + 4F, origin.Y);
          g.DrawString("(пiпдис керiвника виробничого пiдроздiлу", font0, prnBrush, origin.X + 67 + 4F, origin.Y + 0.5F, sfmtCenterTop);
          g.DrawString("(начальника вiддiлення поштового зв'язку))", font0, prnBrush, origin.X + 67 + 4F, origin.Y + 2F, sfmtCenterTop);

          //  Ниже ящичек и его описание
          g.DrawRectangle(blueLine, origin.X + 114 + 4F, origin.Y - 14F, 14F, 14F);
          g.DrawString("(вiдбиток календ. шт.", font0, prnBrush, origin.X + 121.5F + 4F, origin.Y + 0.5F, sfmtCenterTop);
          g.DrawString("мiсця вiдправляння", font0, prnBrush, origin.X + 121.5F + 4F, origin.Y + 2F, sfmtCenterTop);
          g.DrawString("повiдомлення)", font0, prnBrush, origin.X + 125.5F, origin.Y + 4F, sfmtCenterTop);

          //  Обведенное жирной...
          g.DrawString("Обведене жирною лiнiсю заповнюсться вiдправником", font0, prnBrush, origin.X + 5 + 4F, origin.Y + 11F, sfmtLeftBottom);
        }

      }

      //  Получатель и его адрес
      //
      Font font1;
      Font font2;
      string str;
      float annA, annB, labelWidth;

      // The name must fit the block width minus 9 mm and the label; the font shrinks from
      // PositionsFont2 to no less than 7 pt, with no wrapping.
      str = m_Data.ToName.Trim();
      str = str.Replace(STRING_NEWLINE, " ");

      // The label is measured with the common label font, although the ruled labels use the form's
      // local font.
      labelWidth = g.MeasureString("на iм'я", fntGalririxText).Width;
      annB = metrics.l3 + metrics.l4 - 9F;

      font1 = FontZipDigit;
      float destlen = g.MeasureString(str, font1).Width;
      annA = metrics.PositionsFont2;

      // Each shrink step creates a new font object.
      while (destlen > annB - labelWidth && annA > 7) {
        annA--;
        font1 = new Font("Verdana", annA, FontStyle.Regular, GraphicsUnit.Point);

        destlen = g.MeasureString(str, font1).Width;
      }

      g.DrawString(str, font1, Brushes.Black, origin.X + 27F, origin.Y - 41F, sfmtLeftBottom);

      //  Адрес
      str = m_Data.ToAddr.Trim();
      str = str.Replace(STRING_NEWLINE, " ");

      // Bracket bookkeeping as on the other back sides: a negative farSeek after the second line
      // appends the note's closing bracket.
      int farSeek = str.Length + 1;

      if (m_Data.NoteForAddress.Trim() != string.Empty) {
        str = str + "(" + m_Data.NoteForAddress.Trim();
      }

      // Fixed widths: 44.5 mm for the label on the first line, and 140 mm per line for a two-line
      // budget.
      float keyWidth = 44.5F;
      float lineWidth = 140F;
      font2 = fntLogo;

      destlen = g.MeasureString(str, font2).Width;
      annA = metrics.PositionsFont2;

      // The bold font shrinks until the address fits two 140 mm lines minus the label allowance,
      // or reaches 7 pt.
      while (destlen > lineWidth * 2F - keyWidth && annA > 7) {
        annA--;
        font2 = new Font("Verdana", annA, FontStyle.Bold, GraphicsUnit.Point);

        destlen = g.MeasureString(str, font2).Width;
      }

      // The first line starts after the label; the remainder goes on one more line from the left
      // edge, and anything beyond it is dropped.
      int len = this.GetFitLength(g, font2, lineWidth - keyWidth, str);
      farSeek -= len;

      if (len == str.Length && m_Data.NoteForAddress.Trim() != string.Empty) {
        str += ")";
        len++;
      }

      g.DrawString(str.Substring(0, len), font2, Brushes.Black, origin.X + 33F, origin.Y - 33F, sfmtLeftBottom);
      str = str.Substring(len);
      str = str.Replace(STRING_NEWLINE, " ");

      if (str != string.Empty) {

        len = this.GetFitLength(g, font2, lineWidth, str);

        farSeek -= len;
        str = str.Substring(0, len);
        if (m_Data.NoteForAddress.Trim() != string.Empty && farSeek < 0) {
          str += ")";
        }

        g.DrawString(str, font2, Brushes.Black, origin.X + 12F, origin.Y - 68.5F + 42.5F, sfmtLeftBottom);
      }

    }//DrawUkrainianForm119Back

    #endregion 

    /// <summary>
    /// True when the selected format has two sides (a Form119 variant or a two-page custom blank)
    /// and both even and odd pages are printed, that is, when each record needs two printer pages.
    /// </summary>
    public bool Print2PagesPerEnvelope(EnvelopeSize envelope) {
      return (envelope == EnvelopeSize.Form119 || envelope == EnvelopeSize.Form119_new || envelope == EnvelopeSize.Form119_ua || 
          envelope == EnvelopeSize.Form119_Kamch || envelope == EnvelopeSize.Form119_Irkutsk || CustomBlank.Manager.Instance.CurrentIndex >= 0 
          && CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2) && m_allPage;
    }

    #region LabelWidths class

    /// <summary>
    /// Widths of the address labels with their trailing spaces, measured once per envelope in the
    /// label font. Frame lines and address text start at these widths so they clear the labels.
    /// </summary>
    private class LabelWidths {
      public float ToWidth;
      public float WhereWidth;
      public float FromWhoWidth;
      public float FromWhereWidth;
      public float AddressWidth;

      /// <summary>
      /// Needs the label font from ConstructFontsAndFormats, so it must be built after it.
      /// </summary>
      public LabelWidths(IPrinter g, Font font) {
        this.ToWidth = g.MeasureString("Кому ", font).Width;
        this.WhereWidth = g.MeasureString("Куда ", font).Width;
        FromWhoWidth = g.MeasureString("От кого ", font).Width;
        FromWhereWidth = g.MeasureString("Откуда ", font).Width;
        this.AddressWidth = g.MeasureString("адрес", font).Width;
      }
    }

    #endregion

    #region Text item classes

    /// <summary>
    /// Common base for caption items; DrawText and MeasureText treat anything other than a
    /// TextChunk as a line break.
    /// </summary>
    internal class TextItem {
    }

    /// <summary>
    /// Marks the start of a new line
    /// </summary>
    internal class LineBreak : TextItem {
      public LineBreak() {
      }
    }

    /// <summary>
    /// One run of text in one font. Its width and height are measured on first request and cached.
    /// </summary>
    internal class TextChunk : TextItem {

      /// <summary>
      /// The cache is never cleared, so Body and Font must be final before the first GetWidth or
      /// GetHeight call.
      /// </summary>
      private float? width;
      private float? height;
      private string body;
      private Font font;

      /// <summary>
      /// Line text to draw
      /// </summary>
      internal string Body {
        get {
          return body;
        }
        set {
          body = value;
        }
      }

      /// <summary>
      /// Rendering font
      /// </summary>
      internal Font Font {
        get {
          return font;
        }
        set {
          font = value;
        }
      }

      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="f"></param>
      /// <param name="txt"></param>
      internal TextChunk(Font f, string txt) {
        Body = txt;
        Font = f;
      }

      /// <summary>
      /// Width of text
      /// </summary>
      /// <param name="g"></param>
      /// <returns></returns>
      internal float GetWidth(IPrinter g) {
        // Measured with the printer passed on the first call; later calls return the cached value
        // whatever printer they pass.
        if (!width.HasValue) {
          width = g.MeasureString(Body, Font).Width;
        }
        return width.Value;
      }

      /// <summary>
      /// Height of text
      /// </summary>
      /// <param name="g"></param>
      /// <returns></returns>
      internal float GetHeight(IPrinter g) {
        if (!height.HasValue) {
          // Font.Height is in pixels, and 25.4 / 96 turns it into millimetres assuming 96 pixels
          // per inch. Example: 16 px gives about 4.23 mm.
          height = 25.4f * Font.Height / 96f;
        }
        return height.Value;
      }
    }

    #endregion
  }

  #endregion

}
