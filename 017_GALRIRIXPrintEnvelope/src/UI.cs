/*
 * Static entry points that open the envelope print preview. Every ShowPrintPreview overload ends
 * in the seven-argument one. It fills the shared Manager singleton with the image path, the merged
 * blanks and the wrap types, then calls CheckFirstRun to pick the envelope size and blank index
 * from Settings. After that it sizes the page, wires ActualEnvelope's print handlers into a
 * PrintDocument, shows FormPrintPreview modally and saves settings. The static flags DataChange
 * and PrintNotification are shared state read during that call, and PrintNotification switches
 * everything between the notify and envelope spec lists.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.GridView;

using GALRIRIX.PrintEnvelope.CustomBlank;

using log4net;

namespace GALRIRIX.PrintEnvelope
{
	public sealed class UI
	{
		private static ILog log=LogManager.GetLogger(typeof(UI));

		/// <summary>
		/// When false, the preview dialog is told to disable data changes before it is shown.
		/// </summary>
		public static bool DataChange = true;

        /// <summary>
        /// Selects notification mode, so the notify spec list and notification defaults are used
        /// instead of the envelope ones.
        /// </summary>
        public static bool PrintNotification = false;
      
        /// <summary>
        /// Set only by the eight-argument overload and passed to ActualEnvelope; other overloads
        /// reuse whatever value was last stored.
        /// </summary>
        public static string versionPEP = string.Empty;

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr)
		{
			UI.ShowPrintPreview(owner, dataarr, false);
		}

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX)
		{
			UI.ShowPrintPreview(owner, dataarr, textGALRIRIX, null, string.Empty, WrapType.Word, WrapType.Word);
		}

		/// <summary>
		/// Returns true if the current size and blank index match a standard spec in the active
		/// list. Otherwise, for CustomBlank size, it returns true only if the index lies within
		/// Blanks and, in notification mode, that blank is a notify blank. For example, index 3
		/// with two blanks gives false.
		/// </summary>
		internal static bool EnvelopeSpecPresent()
		{
			Settings settings = Settings.GetInstance();
			Manager manager = Manager.Instance; 
			
            IList specs = PrintNotification ? 
                settings.StandardNotifyBlankSpecs : settings.StandardEnvelopeBlankSpecs;
            
            foreach(EnvelopeSpec spec in specs)
            {
                if(spec.Type == settings.AEnvelopeSize && spec.iCustomBlank == manager.CurrentIndex)
                {				
                    return true;
                }
            }

			if (settings.AEnvelopeSize == EnvelopeSize.CustomBlank && 0 <= manager.CurrentIndex && manager.CurrentIndex < manager.Blanks.Length)
            {
                ICustomBlank blank = manager.Blanks[manager.CurrentIndex];
                return !PrintNotification || blank.TypeBlank == ETypeBlank.Notify;
            }
            else
            {
                return false;
            }
			
		}

		internal static void SetStandardEnvelopeSpec()
		{
			Settings settings = Settings.GetInstance();
			Manager manager = Manager.Instance;
            
            IList specs = PrintNotification ?
                settings.StandardNotifyBlankSpecs : settings.StandardEnvelopeBlankSpecs;
			
            // The first spec is the fallback, so the active list must not be empty.
            EnvelopeSpec spec = (EnvelopeSpec)specs[0];
            
            settings.AEnvelopeSize = spec.Type;
            manager.CurrentIndex = spec.iCustomBlank;
			
		}

		/// <summary>
		/// Loads the saved size and blank index for the current mode and falls back to the first
		/// standard spec if that pair is not valid. It then records the blank count and resets
		/// offsets for the chosen size.
		/// </summary>
		internal static void CheckFirstRun()
		{
			Settings settings = Settings.GetInstance();
			Manager manager = Manager.Instance;
            
			if(PrintNotification)
			{
				settings.AEnvelopeSize = settings.ADefaultForm119Size;
				manager.CurrentIndex = settings.ACustomBlankNotificationIndex;
			}
			else
			{
				settings.AEnvelopeSize = settings.ADefaultEnvelopeSize;
				manager.CurrentIndex = settings.ACustomBlankIndex;
			}
			

			if(!UI.EnvelopeSpecPresent())
				UI.SetStandardEnvelopeSpec();
	
            // A null blank array counts as zero blanks.
            settings.ACountBlank = (manager.Blanks == null) ? 0 : manager.Blanks.Length;

            Settings.DefaultEnvOffset(settings, settings.AEnvelopeSize);

            log.DebugFormat("settings.AEnvelopeSize={0}", settings.AEnvelopeSize);
            log.DebugFormat("manager.CurrentIndex={0}", manager.CurrentIndex);
            log.DebugFormat("blanks.Length={0}", manager.Blanks == null ? "null" : manager.Blanks.Length.ToString());
            log.DebugFormat("settings.ACountBlank={0}", settings.ACountBlank);
		}

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX, string version, ICustomBlank[] blanks,
				string sourceImgPath, WrapType wrapTypeAddress, WrapType wtype)
		{
			UI.versionPEP = version;
			UI.ShowPrintPreview(owner, dataarr, textGALRIRIX, blanks, sourceImgPath, wrapTypeAddress, wtype);
		}

        public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX, ICustomBlank[] blanks,
             string sourceImgPath, WrapType wrapTypeAddress, WrapType wtype)
		{
			Settings settings = Settings.GetInstance();
			
            Manager manager = Manager.Instance;
            manager.ImgPath = sourceImgPath;
            // Blanks are rebuilt on every call from the internal container merged with the
            // caller's blanks, before CheckFirstRun validates the index against them.
            manager.Blanks = Manager.MergeCustomBlank(manager.InternalContainerBlanks, blanks);
			manager.WrapType = wtype;
			manager.WrapTypeAddress = wrapTypeAddress;

            UI.CheckFirstRun();
			
			using(System.Drawing.Printing.PrintDocument print_doc = new System.Drawing.Printing.PrintDocument())
			{
				// The page must be sized after CheckFirstRun so it uses the envelope size that was
				// just chosen.
				UI.SetEnvelopePageSettings(print_doc.DefaultPageSettings, settings.AEnvelopeSize, settings.ATranspose);

				RealGraphicPrinter printer = new RealGraphicPrinter();
				ActualEnvelope print_doc_handler = new ActualEnvelope(printer, dataarr, textGALRIRIX, versionPEP);
				print_doc_handler.SetPrintHandlers(print_doc);
				
				Data.FixNotifyParams(dataarr);
				
				FormPrintPreview dlg = new FormPrintPreview();
				dlg.print_manager = print_doc_handler;
				dlg.Document = print_doc;
				dlg.DataArr = dataarr;
				if(!DataChange)
					dlg.DisableDataChange();

				dlg.ShowDialog();
				
				print_doc_handler = null;
			}

			// Runs after the dialog closes, so choices made in the preview persist; it is skipped
			// if an exception escapes the using block.
			settings.SaveSettings();
		}

		public static void ShowPrintPreview(IWin32Window owner, Data envelopeData)
		{
			UI.ShowPrintPreview(owner, new Data[1]{envelopeData}, false);
		}

		public static void ShowPrintPreviewWithRITtext(IWin32Window owner, Data[] dataarr)
		{
			UI.ShowPrintPreview(owner, dataarr, true);
		}

		public static void ShowPrintPreviewWithRITtext(IWin32Window owner, Data envelopeData)
		{
			UI.ShowPrintPreview(owner, new Data[1]{envelopeData}, true);
		}

		public static void ShowPrintPreviewWithSampleData()
		{
			Settings settings = Settings.GetInstance();
			UI.ShowPrintPreview(null, settings.CreateEnvelopeData());
		}

		public static void ShowPrintPreviewWithRITtextAndSampleData()
		{
			Settings settings = Settings.GetInstance();
			UI.ShowPrintPreview(null, new Data[1]{settings.CreateEnvelopeData()}, true);
		}

		public static void SetEnvelopePageSettings(System.Drawing.Printing.PageSettings real_settings, EnvelopeSize envelope, bool transpose)
		{
			// Landscape is the default, and transpose turns it off.
			real_settings.Landscape = !transpose;
			
			// EnvelopeNone keeps the printer's current paper size; any other size gets a paper
			// size matched from the printer's list through the envelope metrics.
			if(envelope != EnvelopeSize.EnvelopeNone)
			{
				EnvelopeMetrics m = Factory.Metrics(envelope);
				System.Drawing.Printing.PaperSize ps = FormPrintPreview.FixPaperSize(m, real_settings.PrinterSettings.PaperSizes);
				
				real_settings.PaperSize = ps;
			}
		}
	}
}
