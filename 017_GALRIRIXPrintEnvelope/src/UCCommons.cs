/*
 * Holds the common envelope printing options: the envelope type list, what to draw, which pages to
 * print, what to highlight, and an embedded placement control. DataLoad copies values from the
 * Settings singleton into the controls and DataSave writes them back, while several handlers also
 * write to Settings directly as the user works. The check boxes and the envelope list raise
 * ChangeEvent. Handlers stop reversed printing and printing both odd and even pages from being on
 * together for envelopes that have a second page. The static BuildEnvelopeString overloads build
 * the envelope list text from the envelope's paper and the chosen sizing options.
 */
using PaperTools;
using GALRIRIX.Commons;
using GALRIRIX.PrintEnvelope.CustomBlank;
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	public class UCCommons : UserControl
	{
		public delegate void ChangeHandler();

		private Label lEnvelope;

		private Label lPrint;

		private CheckBox checkFrames;

		private CheckBox checkIndex;

		private CheckBox checkFrom;

		public CheckBox checkDrawLogo;

		private UCEnvelopePlacement ucEnvelopePlacement;

		private ComboBox cboxEnvelope;

		private CheckBox checkShowPage;

		private CheckBox checkShowPrintableArea;

		private Label lHighlight;

		private CheckBox checkIgnoreSize;

		private CheckBox checkPageOdd;

		private CheckBox checkPageEven;

		private Label lOddEven;

		public CheckBox checkShowFieldsArea;

		private Container components;

		/// <summary>
		/// May stay null, in which case BuildEnvelopeString skips every paper lookup.
		/// </summary>
		public IEnumerable m_PaperSizes;

		private CheckBox checkFixSizeA4;

		private ChangeHandler changeEvent;

		public bool PrintSomeEnv
		{
			get
			{
				return this.ucEnvelopePlacement.PrintSomeEnv;
			}
			set
			{
				this.ucEnvelopePlacement.PrintSomeEnv = value;
			}
		}

		public event ChangeHandler ChangeEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.changeEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.changeEvent -= value;
			}
		}

		public UCCommons()
		{
			this.InitializeComponent();
			// Attached after InitializeComponent, so the designer's initial assignments to the
			// placement control are made before this handler is attached.
			this.ucEnvelopePlacement.ChangeEvent += new UCEnvelopePlacement.ChangeHandler(this.ucEnvelopePlacement_ChangeEvent);
		}

		public void DataLoad()
		{
			Settings instance = Settings.GetInstance();
			// The two paper-size boxes are set before FillBlankList because it reads them. Setting
			// checkFixSizeA4 also raises its CheckedChanged, which refills the list and raises
			// ChangeEvent.
			this.checkIgnoreSize.Checked = instance.AIgnoreSize;
			this.checkFixSizeA4.Checked = instance.AFixSizeA4;
			this.FillBlankList();
			this.ucEnvelopePlacement.DataLoad();
			this.checkDrawLogo.Checked = instance.ADrawLogo;
			// Needs an envelope selected in the list, because its enum value is the index into the
			// per-size frame flags.
			int index = Convert.ToInt32(this.GetCurrentEnvelopeSize());
			this.checkFrames.Checked = instance.arrayADrawFrames[index];
			this.checkIndex.Checked = instance.ADrawBigDigits;
			this.checkFrom.Checked = instance.ADrawFrom;
			this.checkShowPage.Checked = instance.AHighlightPage;
			this.checkShowPrintableArea.Checked = instance.AHighlightPrintableArea;
			this.checkPageEven.Checked = instance.APageEven;
			this.checkPageOdd.Checked = instance.APageOdd;
			this.checkShowFieldsArea.Checked = instance.AShowFieldsArea;
			this.PrintSomeEnv = instance.APrintSomeEnv;
		}

		public void DataSave()
		{
			Settings instance = Settings.GetInstance();
			instance.ADrawLogo = this.checkDrawLogo.Checked;
			instance.ADrawBigDigits = this.checkIndex.Checked;
			instance.ADrawFrom = this.checkFrom.Checked;
			instance.AHighlightPage = this.checkShowPage.Checked;
			instance.AHighlightPrintableArea = this.checkShowPrintableArea.Checked;
			instance.AIgnoreSize = this.checkIgnoreSize.Checked;
			instance.AFixSizeA4 = this.checkFixSizeA4.Checked;
			instance.APageEven = this.checkPageEven.Checked;
			instance.APageOdd = this.checkPageOdd.Checked;
			instance.APrintSomeEnv = this.PrintSomeEnv;
			// Stored first because SaveAEnvDrawFrames is passed this same size as the slot for the
			// frame flag.
			instance.AEnvelopeSize = this.GetCurrentEnvelopeSize();
			instance.SaveAEnvDrawFrames(this.checkFrames.Checked, instance.AEnvelopeSize);
			instance.AShowFieldsArea = this.checkShowFieldsArea.Checked;
			this.ucEnvelopePlacement.DataSave();
		}

		public EnvelopeSize GetCurrentEnvelopeSize()
		{
			EnvelopeSpec envelopeSpec = (EnvelopeSpec)this.cboxEnvelope.SelectedItem;
			return envelopeSpec.Type;
		}

		private static string BuildEnvelopeString(string EnvelopeName, string PaperName, IEnumerable PaperSizes)
		{
			// Only A3 paper is checked against the available sizes. If no size of kind A3 is
			// found, the text names A4 paper with a note added, and any other paper name is shown
			// as given.
			bool flag = PaperSizes != null && PaperName == "A3";
			if (flag)
			{
				PaperSize paperSize = PaperSizeFinder.FindByKind(PaperKind.A3, PaperSizes);
				if (paperSize == null)
				{
					return string.Format("{0} - на листе \"A4\" (всё равно не поместится)", EnvelopeName);
				}
			}
			return string.Format("{0} - на листе \"{1}\"", EnvelopeName, PaperName);
		}

		public static string BuildEnvelopeString(EnvelopeSize envs, IEnumerable PaperSizes, bool IgnoreSize, bool FixSizeA4)
		{
			EnvelopeMetrics envelopeMetrics = Factory.Metrics(envs);
			PaperSize paperSize = envelopeMetrics.PaperSize;
			PaperSize paperSize2 = null;
			if (PaperSizes != null)
			{
				paperSize2 = PaperSizeFinder.FindSimilar(paperSize, PaperSizes);
			}
			// Picks the paper to show. It uses the similar available size only when neither option
			// is set and one was found; otherwise it uses the envelope's PaperSizeA, or the fixed
			// A4 size when FixSizeA4 is set. For example, IgnoreSize on and FixSizeA4 off gives
			// PaperSizeA, and FixSizeA4 on gives A4 whatever IgnoreSize says.
			PaperSize paperSize3 = (!IgnoreSize && !FixSizeA4 && paperSize2 != null) ? paperSize2 : ((!FixSizeA4) ? envelopeMetrics.PaperSizeA : PrintEnvelopeManager.PaperSizeA4);
			return UCCommons.BuildEnvelopeString(paperSize.PaperName, paperSize3.PaperName, PaperSizes);
		}

		public static string BuildEnvelopeString(EnvelopeSize envs, IEnumerable PaperSizes)
		{
			// Reads the stored sizing options, not the current check boxes, so changes on the form
			// that DataSave has not yet written are not reflected here.
			Settings instance = Settings.GetInstance();
			bool iIgnoreSize = instance.AIgnoreSize;
			bool fixSizeA = instance.AFixSizeA4;
			return UCCommons.BuildEnvelopeString(envs, PaperSizes, iIgnoreSize, fixSizeA);
		}

		private void FillBlankList()
		{
			Fix.EnvelopeSpecFix.FillEnvelopeCombo(this.cboxEnvelope, this.m_PaperSizes, this.checkIgnoreSize.Checked, this.checkFixSizeA4.Checked);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void OnChange()
		{
			if (this.changeEvent != null)
			{
				this.changeEvent();
			}
		}

		private void InitializeComponent()
		{
			this.lEnvelope = new Label();
			this.lPrint = new Label();
			this.checkFrames = new CheckBox();
			this.checkIndex = new CheckBox();
			this.checkFrom = new CheckBox();
			this.checkDrawLogo = new CheckBox();
			this.cboxEnvelope = new ComboBox();
			this.checkShowPage = new CheckBox();
			this.checkShowPrintableArea = new CheckBox();
			this.lHighlight = new Label();
			this.checkIgnoreSize = new CheckBox();
			this.checkPageOdd = new CheckBox();
			this.checkPageEven = new CheckBox();
			this.lOddEven = new Label();
			this.checkShowFieldsArea = new CheckBox();
			this.checkFixSizeA4 = new CheckBox();
			this.ucEnvelopePlacement = new UCEnvelopePlacement();
			this.SuspendLayout();
			this.lEnvelope.FlatStyle = FlatStyle.System;
			this.lEnvelope.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lEnvelope.Location = new Point(8, 6);
			this.lEnvelope.Name = "lEnvelope";
			this.lEnvelope.Size = new Size(60, 20);
			this.lEnvelope.TabIndex = 0;
			this.lEnvelope.Text = "Конверт:";
			this.lEnvelope.TextAlign = ContentAlignment.MiddleLeft;
			this.lPrint.FlatStyle = FlatStyle.System;
			this.lPrint.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lPrint.Location = new Point(8, 50);
			this.lPrint.Name = "lPrint";
			this.lPrint.Size = new Size(64, 16);
			this.lPrint.TabIndex = 3;
			this.lPrint.Text = "Печатать:";
			this.checkFrames.FlatStyle = FlatStyle.System;
			this.checkFrames.Location = new Point(20, 72);
			this.checkFrames.Name = "checkFrames";
			this.checkFrames.Size = new Size(76, 16);
			this.checkFrames.TabIndex = 4;
			this.checkFrames.Text = "Разметку";
			this.checkFrames.Click += new EventHandler(this.checkFrames_Click);
			this.checkIndex.FlatStyle = FlatStyle.System;
			this.checkIndex.Location = new Point(20, 96);
			this.checkIndex.Name = "checkIndex";
			this.checkIndex.Size = new Size(76, 16);
			this.checkIndex.TabIndex = 5;
			this.checkIndex.Text = "Индекс";
			this.checkIndex.Click += new EventHandler(this.checkIndex_Click);
			this.checkFrom.FlatStyle = FlatStyle.System;
			this.checkFrom.Location = new Point(100, 72);
			this.checkFrom.Name = "checkFrom";
			this.checkFrom.Size = new Size(136, 16);
			this.checkFrom.TabIndex = 6;
			this.checkFrom.Text = "\"От кого\" и \"Откуда\"";
			this.checkFrom.Click += new EventHandler(this.checkFrom_Click);
			this.checkDrawLogo.FlatStyle = FlatStyle.System;
			this.checkDrawLogo.Location = new Point(100, 96);
			this.checkDrawLogo.Name = "checkDrawLogo";
			this.checkDrawLogo.Size = new Size(136, 16);
			this.checkDrawLogo.TabIndex = 7;
			this.checkDrawLogo.Text = "Логотип";
			this.checkDrawLogo.Click += new EventHandler(this.checkDrawLogo_CheckedChanged);
			this.cboxEnvelope.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboxEnvelope.Location = new Point(72, 4);
			this.cboxEnvelope.MaxDropDownItems = 20;
			this.cboxEnvelope.Name = "cboxEnvelope";
			this.cboxEnvelope.Size = new Size(420, 21);
			this.cboxEnvelope.TabIndex = 1;
			this.cboxEnvelope.SelectedIndexChanged += new EventHandler(this.cboxEnvelope_SelectedIndexChanged);
			this.checkShowPage.FlatStyle = FlatStyle.System;
			this.checkShowPage.Location = new Point(312, 96);
			this.checkShowPage.Name = "checkShowPage";
			this.checkShowPage.Size = new Size(180, 16);
			this.checkShowPage.TabIndex = 13;
			this.checkShowPage.Text = "область за конвертом";
			this.checkShowPage.Click += new EventHandler(this.checkShowPage_Click);
			this.checkShowPrintableArea.FlatStyle = FlatStyle.System;
			this.checkShowPrintableArea.Location = new Point(312, 72);
			this.checkShowPrintableArea.Name = "checkShowPrintableArea";
			this.checkShowPrintableArea.Size = new Size(180, 16);
			this.checkShowPrintableArea.TabIndex = 12;
			this.checkShowPrintableArea.Text = "непропечатываемую область";
			this.checkShowPrintableArea.Click += new EventHandler(this.checkShowPrintableArea_Click);
			this.lHighlight.FlatStyle = FlatStyle.System;
			this.lHighlight.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
			this.lHighlight.Location = new Point(300, 50);
			this.lHighlight.Name = "lHighlight";
			this.lHighlight.Size = new Size(92, 16);
			this.lHighlight.TabIndex = 11;
			this.lHighlight.Text = "Подсвечивать:";
			this.checkIgnoreSize.FlatStyle = FlatStyle.System;
			this.checkIgnoreSize.Location = new Point(72, 30);
			this.checkIgnoreSize.Name = "checkIgnoreSize";
			this.checkIgnoreSize.Size = new Size(234, 16);
			this.checkIgnoreSize.TabIndex = 2;
			this.checkIgnoreSize.Text = "Игнорировать точный размер бумаги";
			this.checkIgnoreSize.Click += new EventHandler(this.checkIgnoreSize_CheckedChanged);
			this.checkPageOdd.FlatStyle = FlatStyle.System;
			this.checkPageOdd.Location = new Point(100, 120);
			this.checkPageOdd.Name = "checkPageOdd";
			this.checkPageOdd.Size = new Size(70, 16);
			this.checkPageOdd.TabIndex = 10;
			this.checkPageOdd.Text = "нечётные";
			this.checkPageOdd.Click += new EventHandler(this.checkPageOdd_Click);
			this.checkPageEven.FlatStyle = FlatStyle.System;
			this.checkPageEven.Location = new Point(176, 120);
			this.checkPageEven.Name = "checkPageEven";
			this.checkPageEven.Size = new Size(60, 16);
			this.checkPageEven.TabIndex = 9;
			this.checkPageEven.Text = "чётные";
			this.checkPageEven.Click += new EventHandler(this.checkPageEven_Click);
			this.lOddEven.FlatStyle = FlatStyle.System;
			this.lOddEven.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.lOddEven.Location = new Point(20, 120);
			this.lOddEven.Name = "lOddEven";
			this.lOddEven.Size = new Size(80, 16);
			this.lOddEven.TabIndex = 8;
			this.lOddEven.Text = "Печатать стр.:";
			this.checkShowFieldsArea.FlatStyle = FlatStyle.System;
			this.checkShowFieldsArea.Location = new Point(312, 120);
			this.checkShowFieldsArea.Name = "checkShowFieldsArea";
			this.checkShowFieldsArea.Size = new Size(180, 16);
			this.checkShowFieldsArea.TabIndex = 15;
			this.checkShowFieldsArea.Text = "заполняемые поля";
			this.checkShowFieldsArea.Click += new EventHandler(this.checkShowFieldsArea_Click);
			this.checkFixSizeA4.FlatStyle = FlatStyle.System;
			this.checkFixSizeA4.Location = new Point(312, 30);
			this.checkFixSizeA4.Name = "checkFixSizeA4";
			this.checkFixSizeA4.Size = new Size(163, 16);
			this.checkFixSizeA4.TabIndex = 16;
			this.checkFixSizeA4.Text = "Зафиксировать размер A4";
			this.checkFixSizeA4.CheckedChanged += new EventHandler(this.checkFixSizeA4_CheckedChanged);
			this.ucEnvelopePlacement.AlignX = AlignMode.Right;
			this.ucEnvelopePlacement.AlignY = AlignMode.Right;
			this.ucEnvelopePlacement.EvenOdd = false;
			this.ucEnvelopePlacement.Location = new Point(3, 136);
			this.ucEnvelopePlacement.Name = "ucEnvelopePlacement";
			this.ucEnvelopePlacement.PrintReversed = false;
			this.ucEnvelopePlacement.PrintSomeEnv = false;
			this.ucEnvelopePlacement.Size = new Size(475, 141);
			this.ucEnvelopePlacement.TabIndex = 14;
			this.ucEnvelopePlacement.Transpose = false;
			this.ucEnvelopePlacement.X = 999f;
			this.ucEnvelopePlacement.Y = 999f;
			base.Controls.Add(this.checkFixSizeA4);
			base.Controls.Add(this.checkShowFieldsArea);
			base.Controls.Add(this.lOddEven);
			base.Controls.Add(this.checkPageEven);
			base.Controls.Add(this.checkPageOdd);
			base.Controls.Add(this.checkIgnoreSize);
			base.Controls.Add(this.lHighlight);
			base.Controls.Add(this.checkShowPrintableArea);
			base.Controls.Add(this.checkShowPage);
			base.Controls.Add(this.cboxEnvelope);
			base.Controls.Add(this.ucEnvelopePlacement);
			base.Controls.Add(this.checkDrawLogo);
			base.Controls.Add(this.checkFrom);
			base.Controls.Add(this.checkIndex);
			base.Controls.Add(this.checkFrames);
			base.Controls.Add(this.lPrint);
			base.Controls.Add(this.lEnvelope);
			base.Name = "UCCommons";
			base.Size = new Size(500, 280);
			this.ResumeLayout(false);
		}

		private void ucEnvelopePlacement_ChangeEvent()
		{
			// When reversed printing is switched on for a two-page envelope while both page kinds
			// are checked, even pages are dropped from the form and from Settings at once.
			if (this.ucEnvelopePlacement.PrintReversed)
			{
				EnvelopeSpec envelopeSpec = (EnvelopeSpec)this.cboxEnvelope.SelectedItem;
				Settings instance = Settings.GetInstance();
				bool flag = this.checkPageEven.Checked && this.checkPageOdd.Checked && EnvelopeMetrics.HasSecondPage(envelopeSpec.Type);
				if (flag)
				{
					this.checkPageEven.Checked = false;
					instance.APageEven = false;
				}
			}
			this.OnChange();
		}

		private void checkFrames_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkFrom_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkIndex_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkDrawLogo_CheckedChanged(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkShowPrintableArea_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkShowPage_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void cboxEnvelope_SelectedIndexChanged(object sender, EventArgs e)
		{
			Settings instance = Settings.GetInstance();
			EnvelopeSpec envelopeSpec = (EnvelopeSpec)this.cboxEnvelope.SelectedItem;
			// Two-page envelopes default to odd pages only, and all others to both.
			if (EnvelopeMetrics.HasSecondPage(envelopeSpec.Type))
			{
				this.checkPageOdd.Checked = true;
				this.checkPageEven.Checked = false;
			}
			else
			{
				this.checkPageOdd.Checked = true;
				this.checkPageEven.Checked = true;
			}
			Manager instance2 = Manager.Instance;
			// The selected entry's custom blank index is passed to the Manager and stored in
			// Settings right away, not only on DataSave.
			instance2.CurrentIndex = envelopeSpec.iCustomBlank;
			instance.ACustomBlankIndex = instance2.CurrentIndex;
			int index = Convert.ToInt32(this.GetCurrentEnvelopeSize());
			// The offsets and the frame flag come from per-size arrays indexed by the envelope
			// enum value, so each envelope type keeps its own values.
			this.ucEnvelopePlacement.X = instance.arrayAXEnvOffset[index];
			this.ucEnvelopePlacement.Y = instance.arrayAYEnvOffset[index];
			int index2 = (int)envelopeSpec.Type;
			this.checkFrames.Checked = instance.arrayADrawFrames[index2];
			instance.AEnvelopeSize = (this.cboxEnvelope.SelectedItem as EnvelopeSpec).Type;
			this.OnChange();
		}

		private void checkIgnoreSize_CheckedChanged(object sender, EventArgs e)
		{
			// Refills the envelope list because its texts depend on this option.
			this.FillBlankList();
			this.OnChange();
		}

		private void checkPageOdd_Click(object sender, EventArgs e)
		{
			EnvelopeSpec envelopeSpec = (EnvelopeSpec)this.cboxEnvelope.SelectedItem;
			Settings instance = Settings.GetInstance();
			// Mirrors the placement handler: when a click leaves both page kinds checked on a
			// two-page envelope with reversed printing on, reversed printing is switched off in
			// the form and in Settings. Click is not raised when code sets Checked, so
			// programmatic changes skip this rule.
			bool flag = this.checkPageEven.Checked && this.checkPageOdd.Checked && this.ucEnvelopePlacement.PrintReversed && EnvelopeMetrics.HasSecondPage(envelopeSpec.Type);
			if (flag)
			{
				instance.APrintReversed = false;
				this.ucEnvelopePlacement.PrintReversed = false;
			}
			this.OnChange();
		}

		private void checkPageEven_Click(object sender, EventArgs e)
		{
			EnvelopeSpec envelopeSpec = (EnvelopeSpec)this.cboxEnvelope.SelectedItem;
			Settings instance = Settings.GetInstance();
			// Applies the same rule as the odd-page box.
			bool flag = this.checkPageEven.Checked && this.checkPageOdd.Checked && this.ucEnvelopePlacement.PrintReversed && EnvelopeMetrics.HasSecondPage(envelopeSpec.Type);
			if (flag)
			{
				instance.APrintReversed = false;
				this.ucEnvelopePlacement.PrintReversed = false;
			}
			this.OnChange();
		}

		private void checkShowFieldsArea_Click(object sender, EventArgs e)
		{
			this.OnChange();
		}

		private void checkFixSizeA4_CheckedChanged(object sender, EventArgs e)
		{
			// A fixed A4 size overrides the ignore-size option in BuildEnvelopeString, so that box
			// is disabled while A4 is fixed.
			this.checkIgnoreSize.Enabled = !this.checkFixSizeA4.Checked;
			this.FillBlankList();
			this.OnChange();
		}
	}
}
