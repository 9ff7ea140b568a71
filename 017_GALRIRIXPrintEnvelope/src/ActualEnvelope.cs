using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;
using log4net;
using System;
using System.Text;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Актуальный класс печати конвертов
	/// </summary>
	class ActualEnvelope: PrintEnvelopeManager
	{
		/// <summary>
		/// Takes the printer, data array, banner flag and version straight to the base manager;
		/// print handlers are attached separately through SetPrintHandlers.
		/// </summary>
		public ActualEnvelope(IPrinter printer, Data[] dataarr, bool textGALRIRIX, string versionPEP): base(printer, dataarr, textGALRIRIX, versionPEP) {}

		#region Типы, вложенные типы, в том числе делегатные, делегаты и их события

		/// <summary>
		/// Receives the page count reported at end of print; for two-page envelope sizes the count
		/// is already halved.
		/// </summary>
		public delegate void EndPrintDelegate(int count);

		#endregion
		
		#region Данные

		/// <summary>
		/// Событие, вызываемое по завершении печати
		/// </summary>
		EndPrintDelegate _endPrint = null;
		/// <summary>
		/// Set by SetPrintHandlers and read by every handler, so handlers must not fire before that
		/// call.
		/// </summary>
		protected PrintDocument _pdoc = null;
		#endregion

		#region События, вложенные типы, не вложенные делегаты, статические методы и поля

		/// <summary>
		/// When set, overrides the document's default paper size for every page; left null, the
		/// document's own paper size is used.
		/// </summary>
		public PaperSize m_DefaultPaperSize = null;

		#endregion

		#region Открытые методы

		/// <summary>
		/// Установить обработчики печати для документа
		/// (подписаться "обработчик = функция" на события печати документа)
		/// </summary>
		/// <param name="printDoc">Документ, который будем печатать</param>
		public void SetPrintHandlers(PrintDocument printDoc) 
		{
			// Stored before subscribing because PrintPage and EndPrint read the print controller
			// and page settings from this field.
			_pdoc = printDoc;	
			printDoc.BeginPrint	+= new PrintEventHandler(PrintDocument1_BeginPrint);
			printDoc.PrintPage	+= new PrintPageEventHandler(PrintDocument1_PrintPage);
			printDoc.EndPrint	+= new PrintEventHandler(PrintDocument1_EndPrint);
		}

		public void SetEndPrintDelegate(EndPrintDelegate d)
		{
			_endPrint = d;
		}
		#endregion //Открытые методы
		
		#region Обработчики печати

		/// <summary>
		/// Первая инициализация печати документа
		/// </summary>
		// <br/> Событие инициализации документа <br/>
		void PrintDocument1_BeginPrint(object sender, PrintEventArgs e)
		{
			Settings settings = Settings.GetInstance();
			if(settings.APrintReversed)
			{ // Печатаем в обратном порядке
				m_PrintReversed = true;
				// Reverses the caller's array in place; EndPrint reverses it back, so an exception
				// between the two leaves the data reversed.
				Array.Reverse(m_DataArr);
			}

			// Runs after the reversal so it works on the already reversed order; EndPrint calls it
			// again to undo it.
			if(settings.APrintReversed && settings.APrintSomeEnv)
			{
				this.PrepareForReversedAndPrintSomeEnv();
			}

			Begin_Print();
		}

		/// <summary>
		/// Вывод документа для печати
		/// </summary>
		// <br/> Обработчик события печати страницы конверта <br/>
		void PrintDocument1_PrintPage(object sender, PrintPageEventArgs ev) 
		{
			log.Debug("PrintDocument1_PrintPage {");

			// Инициализация
			RealGraphicPrinter pr = (RealGraphicPrinter)m_Printer;
			Graphics lpp = ev.Graphics;
			pr.SetGraphics(lpp);	// Установить графический контекст
			PrintController pc 			= _pdoc.PrintController;
			// Looked up by reflection so this works with any controller; when the property is
			// absent, a page wider than the visible clip is taken as real paper.
			PropertyInfo isPreview 		= pc.GetType().GetProperty("IsPreview");

			if(isPreview == null)
				pr.PrinterParams.IsRealPrinter = ((ev.PageBounds.Width > lpp.VisibleClipBounds.Width));
			else
				pr.PrinterParams.IsRealPrinter = !(bool)(isPreview.GetValue(pc,null));

			Settings settings = Settings.GetInstance();
			EnvelopeSize envSize = settings.AEnvelopeSize;
			SetHeightAndWidthToPrinter(pr);

			// Both even and odd pages selected means every page is printed, which HasMorePages
			// treats as two-sided output.
			m_allPage = settings.APageEven && settings.APageOdd;
			
			// проверяем включен ли логгин папучей страницы
			if(RealGraphicPrinter.PrintLogIsEnabled == false)
			{
				Print_Page();
			}
			else
			{
				// The log files are named after the executing assembly and placed in the logs
				// folder, so each print overwrites the previous picture and log.
				Uri assemLocation = new Uri(Assembly.GetExecutingAssembly().CodeBase);

				string filename = Path.Combine(Settings.DirectoryLogs, Path.GetFileName(assemLocation.LocalPath));
				PrinterOutToImage img = new PrinterOutToImage(pr.PrinterParams, filename + ".pe.png");
				// Разбираем
				try
				{
					// The image output is added only around this one Print_Page call, so the page
					// is drawn to the printer and to the picture at once.
					pr.outputs.Add(img);
					try{Print_Page();}
					finally
					{
						log.Debug("before pr.outputs.Remove(img);");
						// Removed in finally so a failing page never leaves the image output
						// attached for later pages.
						pr.outputs.Remove(img);
						log.Debug("after pr.outputs.Remove(img);");
					}		
				}
				finally
				{
					// Dispose writes the PNG file, so the picture is saved even when Print_Page
					// throws.
					if(img!=null) img.Dispose();
				}
				log.Debug("PrintDocument1_PrintPage 1");
				// Written after the image is saved; if Print_Page threw, this line is not reached.
				WriteLog(filename, settings, pr);

				log.Debug("PrintDocument1_PrintPage }");
			}

			// Decided after the page is drawn, using the page counter advanced by the base class.
			ev.HasMorePages = HasMorePages();
		}

		/// <summary>
		/// Признак двухсторонней печати и принудительной
		/// печати страниц в четном количестве
		/// </summary>
		/// <returns>исло страниц больше чем нужно
		/// для печати кол-ва конв. в списке данных </returns>
		private bool HasMorePages()
		{
			Settings settings = Settings.GetInstance();
			EnvelopeSize envSize = settings.AEnvelopeSize;

			// Adds one page for a partly filled last page, for example 7 envelopes at 2 per page
			// gives 7/2 + 1 = 4 pages.
			int quantityForMod = this.m_DataArr.Length % m_CountEnvOnPage == 0 ? 0 : 1;

			bool twoSided = m_allPage;
			// Only these blank forms print a back side; every other size is single-sided even with
			// all pages selected.
			switch(envSize)
			{
				case EnvelopeSize.Form119:
				case EnvelopeSize.Form119_new:
				case EnvelopeSize.Form119_ua:
				case EnvelopeSize.Form119_Kamch:
				case EnvelopeSize.Form119_Irkutsk:
				case EnvelopeSize.CustomBlank:
					break;
				default:
					twoSided = false;
					break;
			}

			if(twoSided)
			{
				// Two sides per sheet doubles the limit, for example 4 sheets allow page numbers
				// up to 7 before printing stops.
				return (this.m_DataArr.Length / m_CountEnvOnPage + quantityForMod) * 2 > m_PageNo;
			}
			else
			{
				return this.m_DataArr.Length / m_CountEnvOnPage + quantityForMod > m_PageNo;
			}
		}

		///	<summary>
		/// Устанавливает высоту и ширину в пикселах драйверу принтера
		///	</summary>
		///	<param name="pr"> драйвер </param>
		private void SetHeightAndWidthToPrinter(RealGraphicPrinter pr)
		{
			// Установка для драйвера формата бумаги
			if(m_DefaultPaperSize != null)
			{
				log.Debug(string.Format("pr.PrinterParams.PaperSize= m_DefaultPaperSize= {0};",
					m_DefaultPaperSize.PaperName));
				pr.PrinterParams.PaperSize = m_DefaultPaperSize;
				string s = pr.PaperSize.PaperName;
				log.Debug(string.Format("new value of pr.PrinterParams.PaperSize is {0};", s));
			}
			else
			{
				log.Debug(string.Format("pr.PrinterParams.PaperSize= m_PrintDoc.DefaultPageSettings.PaperSize= {0};",
					(this._pdoc.DefaultPageSettings.PaperSize == null ?
					"null" :
					this._pdoc.DefaultPageSettings.PaperSize.PaperName)));
				pr.PrinterParams.PaperSize = _pdoc.DefaultPageSettings.PaperSize;
			}

			// The setter copies each size into a list, so calling this on every page keeps adding
			// the same sizes again.
			pr.PrinterParams.PaperSizes = _pdoc.PrinterSettings.PaperSizes;
		}

		private void WriteLog(string filename, Settings settings, RealGraphicPrinter pr)
		{
			// Open the file using a StreamWriter so we can use "using" (similar to Dispose)
			using (StreamWriter writer = new StreamWriter(filename + ".pe.log.txt", false, Encoding.Default))
			{
				// Overwrites the previous log file and uses the system ANSI code page.
				writer.WriteLine("Принтер : " + this._pdoc.DefaultPageSettings.PrinterSettings.PrinterName);
				if(m_Data!=null)
				{
					writer.WriteLine("------------- Данные для конверта:");
					m_Data.WriteToText(writer);
				}
				writer.WriteLine("------------- Настройки печати:");
				settings.SaveToWriter(writer);
				pr.SaveLog(writer);
			}
		}


		/// <summary>
		/// Обработчик завершения печати документа
		/// </summary>
		void PrintDocument1_EndPrint(object sender, PrintEventArgs e)
		{
			// Восстанавливаем порядок данных
			var settings = Settings.GetInstance();
			if(settings.APrintReversed && settings.APrintSomeEnv)
			{
				this.PrepareForReversedAndPrintSomeEnv();
				// Resets the index so the next print job starts from the first envelope again.
				this.indexArrayForPrintReversedAdnEnv = 0;
			}

			if(m_PrintReversed)
			{
				m_PrintReversed = false;
				Array.Reverse(m_DataArr);				
			}

			End_Print();

			// For envelopes printed on two pages each, the count reports envelopes rather than
			// physical pages.
			int countPage = Print2PagesPerEnvelope(settings.AEnvelopeSize) ? 
				this.m_PageNo / 2 : this.m_PageNo;

			// Вызываем делегат для сообщения формы-предка о завершении печати
			_endPrint(countPage);
		}


		#endregion
	}//class ActualEnvelope
}//namespace GALRIRIX.PrintEnvelope
