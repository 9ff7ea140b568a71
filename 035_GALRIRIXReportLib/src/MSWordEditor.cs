/*
 * Drives a Word instance through COM interop to turn report templates into documents. It opens or
 * creates a document, indexes its merge fields by name, and replaces them with text, pictures or
 * tables. It can also insert other files at bookmarks or at file fields, then save, show or close
 * the result. One application object and one document are held in _wordApp and _wordDoc, so a load
 * or open call must come before any edit. IndexFields must run before SetField and InsertFiles,
 * which read the caches it builds; Disjoin drops the COM references, and Quit also closes Word.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Collections;
using System.Xml;
using word = Microsoft.Office.Interop.Word;
using log4net;
using System.Text.RegularExpressions;
using System.Drawing;
using System.Collections.Generic;

namespace GALRIRIX.ReportLib
{
	public class MSWordEditor:IDocumentEditor
	{
		/// <summary>
		/// Префикс имени поля, который обозначает что в данном поле надо вставить содержимое документа
		/// </summary>
		public const string AppPrefixFile = "ШАБЛОН";
		
		/// <summary>
		/// Префикс имени поля, который обозначает что данное поле - пользовательское и в нём содержаться пользовательские данные
		/// </summary>
		public const string AppPrefixParam = "ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";
		
		/// <summary>
		/// Passed by ref for every optional COM parameter left unset, so Word applies its own
		/// default for that argument.
		/// </summary>
		public static object MISSING = Missing.Value;

		/// <summary>
		/// Объект word.
		/// </summary>
		protected word.ApplicationClass _wordApp;
		/// <summary>
		/// Объект doc
		/// </summary>
		protected word.Document _wordDoc;
		
		protected static ILog _log = LogManager.GetLogger("MSWordEditor");
		
		/// <summary>
		/// Splits a field code on runs of whitespace; for example "MERGEFIELD A.B \* MERGEFORMAT"
		/// becomes the four tokens "MERGEFIELD", "A.B", "\*" and "MERGEFORMAT".
		/// </summary>
		protected static Regex _regex = new Regex(@"\s+");
		
		/// <summary>
		/// Кэш полей, что бы не бегать по циклу
		/// </summary>
		protected Hashtable _fields;
		
		/// <summary>
		/// Holds the merge fields named exactly AppPrefixFile, which InsertFiles replaces with
		/// another file's content; IndexFields rebuilds it, and the _fields cache it builds maps
		/// each name to an ArrayList of Field objects.
		/// </summary>
		protected ArrayList _fieldsFile;
		
		/// <summary>
		/// Read only by OpenHtml, where it decides whether the converted document is reopened for
		/// the user or Word is quit.
		/// </summary>
		bool _showDocument = true;

		public bool ShowDocument {
			get { return _showDocument; }
			set { _showDocument = value; }
		}
		
		/// <summary>
		/// Инициализация приложения. Создание объекта microsoft word.
		/// </summary>
		private void InitMsWord(bool flgInit)
		{
			// Each call starts a new Word instance and overwrites the _wordApp reference; with
			// flgInit set, pagination and screen updating are turned off until ViewDocument turns
			// them back on.
			try
			{
				_log.Debug("Activating new MS Word instance...");
				_wordApp = new word.ApplicationClass();
				if ( flgInit ){
					_wordApp.Options.Pagination = false; // Отключение вычисления паг. разбивки.
					_wordApp.ScreenUpdating = false; // Блокирование обновления экрана.
				}
				_log.Debug("Activating MS Word instance DONE");
			}catch(Exception ex)
			{
				// Any creation failure surfaces as ApplicationException, with the COM error kept
				// as the inner exception.
				throw new System.ApplicationException("Не удалось создать объект Word. Проверьте что Microsoft Word корректно установлен на данной машине.", ex);
			}
		}
		#region Методы документов word
		/// <summary>
		/// Загружает документ в объект microsoft word.
		/// </summary>
		/// <param name="template">Fisical file document</param>
		public void LoadDoc(string template, bool freadonly)
		{
			_log.DebugFormat("Loading document {0}", template);

			// Unlike the other open methods, this one reuses a running instance and starts one
			// only when none is held.
			if ( _wordApp == null )
				InitMsWord(true);
			
			object file = template;
			object readOnly = freadonly;
			// The result replaces _wordDoc; only the path and the read-only flag are given, and
			// every other Open argument is left at Word's default.
			_wordDoc = _wordApp.Documents.Open(ref file, ref MISSING, ref readOnly, ref MISSING, 
			                                   ref MISSING, ref MISSING, ref MISSING, ref MISSING,
			                                   ref MISSING, ref MISSING, ref MISSING, ref MISSING);
		}
		
		/// <summary>
		/// Загружается только шаблон, а содержимое формируется динамически XML данными
		/// </summary>
		/// <param name="template">Fname of Word template</param>
		/// <param name="content">Fname of content XML template</param>
		/// <param name="caption">Caption</param>
		/// <param name="dstFileName">Fname for result document</param>
		public void OpenDoc(string template, string content, string caption, string dstFileName) 
		{
			_log.DebugFormat("Openning of document teplate '{0}' content '{1}'", template, content);

			// Always starts a fresh instance, with pagination and screen updating off until Save
			// or Show.
			InitMsWord(true);

			// An empty destination means a generated unused file name is used instead.
			string tmpFileName = dstFileName != string.Empty ? dstFileName : Document.GetUnusedFileName("doc", "doc");
			
			// The template is copied to the target so that edits never touch the template file
			// itself; an existing target is deleted first because File.Copy does not overwrite.
			if ( File.Exists(tmpFileName) ) File.Delete(tmpFileName);
			File.Copy(template, tmpFileName);
			FileInfo f = new FileInfo(tmpFileName);
			// The XOR runs only when the read-only bit is set, so it clears that bit and leaves
			// the other attributes alone; otherwise Word could not save the copy.
			if ( ( f.Attributes & FileAttributes.ReadOnly ) == FileAttributes.ReadOnly   ) 
				f.Attributes ^= FileAttributes.ReadOnly;
			
			LoadDoc(tmpFileName, false);
			
			// The content file goes into the "BODY" bookmark; if that bookmark is absent nothing
			// is inserted, and if the file is absent the bookmark's text is cleared.
			InsertFileContent("BODY", content);

			_wordDoc.ActiveWindow.View.Type = word.WdViewType.wdNormalView;
			_wordDoc.ActiveWindow.Caption = caption;
			
			_log.Debug("Document openned OK");
		}
		
		/// <summary>
		/// Saves this instance.
		/// </summary>
		public void Save()
		{
			if(_wordDoc != null)
			{
				// ViewDocument also uses _wordApp, so an application must be held as well as a
				// document.
				ViewDocument();
				_wordDoc.Save();
			}
		}
		
		/// <summary>
		/// Сохраняет документ в формате html.
		/// </summary>
		public void SaveAsHtml(string fname)
		{
			// Convenience form of SaveAs, with the HTML format value from WdSaveFormat cast to
			// int.
			this.SaveAs(fname, (int)word.WdSaveFormat.wdFormatHTML);
		}
		
		/// <summary>
		/// format is a WdSaveFormat value passed as int; the save uses empty passwords, adds the
		/// file to Word's recent list and turns off read-only recommendation, font embedding and
		/// forms-data saving.
		/// </summary>
		public void SaveAs(string fname, int format )
		{
			object path = fname;
			object oformat = format;
			object lockcomments = false;
			object password = "";
			object addtorecent = true;
			object writepass = "" ;
			object readonlyrecommonded =  false;
			object embedtrue =  false;
			object savenativepicturefor = false;
			object savenationalpicturesware = false;
			object saveformsdata =  false;
			_wordDoc.SaveAs(ref path,
			                ref oformat, 
			                ref lockcomments,
			                ref password,
			                ref addtorecent,
			                ref writepass,
			                ref readonlyrecommonded,
			                ref embedtrue,
			                ref savenativepicturefor,
			                ref savenationalpicturesware,
			                ref saveformsdata);
		}
		/// <summary>
		/// Открывает шаблон документа.
		/// </summary>
		/// <param name="template">Имя шаблона.</param>
		public void OpenTemplate(string template, string caption)
		{
			// Documents.Add makes a new unsaved document based on the template, so the template
			// file stays unchanged.
			object ptemplate=template;
			// Инициализация
			InitMsWord(true);
			// Создание документа с заранее определенным шаблоном.
			_wordDoc = _wordApp.Documents.Add(ref ptemplate, ref MISSING, ref MISSING, ref MISSING);

			_wordDoc.ActiveWindow.View.Type= word.WdViewType.wdNormalView;
			_wordDoc.ActiveWindow.Caption=caption;
		}

		public static void EditTemplate(string template)
		{
			// The shell opens the file with its associated application, separately from any
			// instance held by this editor.
			ProcessStartInfo procStartInfo=new ProcessStartInfo(template);
			procStartInfo.UseShellExecute=true;
			Process.Start(procStartInfo);

		}
		
		public void EditTemplateHooked(string template, word.ApplicationEvents2_DocumentBeforeSaveEventHandler onsave)
		{
			// Opens the file itself rather than a copy, and InitMsWord(false) keeps pagination and
			// screen updating at Word's defaults for interactive editing.
			object ptemplate=template;
			// Инициализация
			InitMsWord(false);
			// Создание документа с заранее определенным шаблоном.
			_wordDoc = _wordApp.Documents.Open(ref ptemplate, ref MISSING, ref MISSING, ref MISSING, 
			                                   ref MISSING, ref MISSING, ref MISSING, ref MISSING,
			                                   ref MISSING, ref MISSING, ref MISSING, ref MISSING);
			
			// The handler is attached to the application, so it fires for every document saved in
			// this Word instance.
			if ( onsave != null )
				_wordApp.DocumentBeforeSave += onsave;
			// Изначально документ показываем
			_wordDoc.ActiveWindow.View.Type=word.WdViewType.wdPrintView;
			_wordApp.Visible=true;
			_wordApp.Activate();
		}

		/// <summary>
		/// Открывает документ в формате html.
		/// </summary>
		/// <param name="tmpFileName">Имя html файла.</param>
		public void OpenHtml(string tmpFileName, string dstFileName, string caption)
		{
			// Converts an HTML file to a .doc file: it opens the HTML, saves it in Word format,
			// closes it, then either reopens the result for the user or quits Word.
			object missing = Missing.Value;
			// Создается новый документ. 
			InitMsWord(false);
			// Word receives a full path built from the possibly relative tmpFileName.
			object file = Path.GetFullPath(tmpFileName);
			_wordDoc = _wordApp.Documents.Open(ref file, ref missing, ref missing, ref missing, 
			                                   ref missing, ref missing, ref missing, ref missing,
			                                   ref missing, ref missing, ref missing, ref missing);
			
			// Сохранение документа в формате doc.
			object fname = dstFileName != string.Empty ? dstFileName : Document.GetUnusedFileName("doc", "doc"); 
			// After SaveAs, _wordDoc refers to the new .doc file rather than the HTML source.
			object format = (int)word.WdSaveFormat.wdFormatDocument;
			object readOnly = false;
			_wordDoc.SaveAs(
				ref fname, //FileName 
				ref format,//FileFormat
				ref missing,//LockComments
				ref missing,//Password
				ref missing,//AddToRecentFiles
				ref missing,//WritePassword 
				ref missing,//ReadOnlyRecommended
				ref missing,//EmbedTrueTypeFonts 
				ref missing,//SaveNativePictureFormat 
				ref missing,//SaveFormsData 
				ref missing);//SaveAsAOCELetter   
			
			//'Закрытие только что созданного html документа.
			object saveChanges = false;
			// Closes without saving, so the HTML file on disk is left as it was.
			_wordDoc.Close(ref saveChanges,
			               ref missing,
			               ref missing);
			//'Открытие ранее сохраненного doc документа.
			if ( ShowDocument )
				
			{ 
				// With a destination, the saved file is opened for editing and marked as saved.
				// Without one, Documents.Add builds an unsaved document based on the temporary
				// .doc file, which is marked unsaved so Word asks where to save it. This leaves
				// the temporary file free to be deleted.
				if ( dstFileName != string.Empty ) 
					_wordDoc = _wordApp.Documents.Open(ref fname,
					                                   ref missing,
					                                   ref readOnly,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing,
					                                   ref missing);
				
				else                     
					_wordDoc = _wordApp.Documents.Add(ref fname, ref missing, ref missing, ref missing);

				// 'Document caption' as possible
				_wordDoc.ActiveWindow.Caption = caption;
				
				// Документ уже сохранен, поэтому меняем статус
				// заодно по его наличию можно будет определить был ли сохранен новый документ
				_wordDoc.Saved = dstFileName != string.Empty;
				
				// Makes Word visible and brings it forward, handing the document to the user.
				_wordApp.Visible = true;
				_wordApp.Activate();
			}else{
				// When the document is not to be shown, Quit closes Word without saving and
				// releases the references.
				this.Quit();
			}

			// Drops the COM references while a shown Word stays open; after Quit the references
			// are already null and this does nothing.
			Disjoin();
			
			// Удаление временного файла (обязательно после закрытия doc файла).
			try
			{
				// The temporary .doc file is deleted only when no destination was given, and only
				// after the references are released; a failure is logged at debug level and
				// ignored.
				if ( dstFileName == string.Empty) File.Delete(fname.ToString());
			}catch(Exception ex)
			{
				_log.Debug("Ошибка при удалении временного файла", ex);
			}
			
		}
		
		/// <summary>
		/// Disjoins this instance.
		/// </summary>
		public void Disjoin()
		{
			// Releases the document reference before the application reference; neither the
			// document nor Word is closed here.
			this.ReleaseDocument();
			this.ReleaseApplication();
		}
		
		/// <summary>
		/// Releases the document.
		/// </summary>
		private void ReleaseDocument(){
			if(_wordDoc != null)
			{
				// ReleaseComObject lowers the runtime wrapper's reference count, and nulling the
				// field makes repeated calls do nothing.
				if (System.Runtime.InteropServices.Marshal.IsComObject(_wordDoc)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_wordDoc);
				_wordDoc = null;
			}
		}
		
		/// <summary>
		/// Releases the application.
		/// </summary>
		private void ReleaseApplication(){
			if(_wordApp != null)
			{
				if (System.Runtime.InteropServices.Marshal.IsComObject(_wordApp)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_wordApp);
				_wordApp = null;
			}
		}
		
		/// <summary>
		/// Used by the scan methods after their read-only LoadDoc.
		/// </summary>
		internal void CloseDoc()
		{
			if(_wordDoc != null)
			{
				// Discards changes, then releases and clears the reference.
				object saveChanges = false;
				_wordDoc.Close(ref saveChanges,
				               ref MISSING,
				               ref MISSING);
				if (System.Runtime.InteropServices.Marshal.IsComObject(_wordDoc)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_wordDoc);
				_wordDoc = null;
			}
		}
		
		/// <summary>
		/// Отображает документ.
		/// </summary>
		private void ViewDocument()
		{
			// Switches to print layout and undoes the speed settings that InitMsWord(true)
			// applied.
			_wordDoc.ActiveWindow.View.Type=word.WdViewType.wdPrintView;
			// Включение возможности вычисления разбивки страниц
			_wordApp.Options.Pagination = true;
			// Включение обновления страницы
			_wordApp.ScreenUpdating = true;
		}

		/// <summary>
		/// Показывает объект.
		/// </summary>
		public void Show()
		{
			// After showing the document, Disjoin drops both references; Word stays open, but this
			// editor can no longer reach that document.
			ViewDocument();
			_wordApp.Visible = true;
			_wordApp.Activate();
			Disjoin();
		}

		/// <summary>
		/// Закрывает объект microsoft word.
		/// </summary>
		public void Quit()
		{
			// Quits Word without saving and then releases the references. Errors from Word are
			// logged at debug level and swallowed; if Quit throws, the references are kept.
			try
			{
				if(_wordApp != null)
				{
					object saveChanges = false;
					_wordApp.Quit(ref saveChanges, ref MISSING, ref MISSING); 
					Disjoin();
				}
			}catch(Exception ex)
			{
				_log.Debug("Ошибка при закрытии объекта Word.Application", ex);
			}
		}
		#endregion

		#region Конкретные методы работы со словом
		/// <summary>
		/// Заменяет одну строку другой.
		/// </summary>
		/// <param name="fieldName">Строка поиска.</param>
		/// <param name="Value">Строка замены.</param>
		public void ReplaceField(string fieldName, string Value)
		{
			// Uses the application's Selection.Find, so the search starts at the current
			// selection. It matches the literal text, case-sensitive and whole-word, replaces
			// every match found going forward, and does not wrap past the end.
			word.Find oFind = _wordApp.Selection.Find;
			oFind.ClearFormatting();
			oFind.Replacement.ClearFormatting();
			oFind.Text = fieldName;
			oFind.Replacement.Text = Value;
			oFind.Forward = true;
			oFind.Wrap = word.WdFindWrap.wdFindStop;
			oFind.Format = false;
			oFind.MatchCase = true;
			oFind.MatchWholeWord = true;
			oFind.MatchWildcards = false;
			oFind.MatchSoundsLike = false;
			oFind.MatchAllWordForms = false;
			object replace = word.WdReplace.wdReplaceAll;
			oFind.Execute(ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
			              ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
			              ref MISSING, ref MISSING, ref replace, 
			              ref MISSING, ref MISSING, ref MISSING, ref MISSING);
		}
		
		public bool FindText(string Value)
		{
			// Case-insensitive and whole-word, and it wraps around the document. It returns
			// Execute's result; on a match Word moves the selection onto the found text.
			word.Find oFind = _wordApp.Selection.Find;
			oFind.ClearFormatting();
			oFind.Text = Value;
			oFind.Replacement.Text = "";
			oFind.Forward = true;
			oFind.Wrap = word.WdFindWrap.wdFindContinue;
			oFind.Format = false;
			oFind.MatchCase = false;
			oFind.MatchWholeWord = true;
			oFind.MatchWildcards = false;
			oFind.MatchSoundsLike = false;
			oFind.MatchAllWordForms = false;

			if (oFind.Execute(ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
			              ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING, 
			              ref MISSING, ref MISSING, ref MISSING, ref MISSING, ref MISSING))
			{
				return true;
			}
		return false;
		}
			
			
		public void HideFields()
		{
			
		}

		/// <summary>
		/// Заменяет значение закладки.
		/// </summary>
		/// <param name="fieldName">Имя закладки.</param>
		/// <param name="Value">Строка замены.</param>
		public void SetBookmarkedField(object fieldName, string Value)
		{
			// A name with no bookmark is ignored; fieldName is an object because Bookmarks.Item
			// takes its index by ref.
			if(_wordDoc.Bookmarks.Exists(fieldName.ToString()) )
				_wordDoc.Bookmarks.Item(ref fieldName).Range.Text = Value;
		}
		
		/// <summary>
		/// Sets the field.
		/// </summary>
		/// <param name="fieldName">Name of the field.</param>
		/// <param name="Value">The value.</param>
		public void SetField(string fieldName, object Value)
		{
			// _fields must have been built by IndexFields, and fieldName must match a key exactly;
			// plain keys arrive uppercased from GetFieldName.
			_log.DebugFormat("Request for replacing field {0}", fieldName);
			if(_fields.ContainsKey(fieldName))
			{
				// Почему-то если после пасты логотипа мы раскадруем поле и уберём из хеш таблицы
				// то можно потом ещё с ним рабоать, хрен с ними удаляем из листов
				ArrayList fr = new ArrayList();
				// Processed fields are gathered in fr and removed after the loop, because an
				// ArrayList cannot change while foreach walks it.
				foreach (word.Field o in (ArrayList) _fields[fieldName])
				{
					try
					{
						if(o != null)
						{
							_log.DebugFormat("\t\\_replacing field {0} in word mergfield {1}", fieldName, o.Code.Text.Trim());
							// The type of Value chooses the output: a Bitmap becomes an inline
							// picture, a DataTable becomes a Word table, and anything else is
							// written as its ToString text.
							if ( Value is Bitmap ) {
								PasteLogo((Bitmap)Value, o);
							}else if ( Value is DataTable) {
								DataTable wtable = Value as DataTable;
								object startRange = o.Result.Start;
								object endRange = o.Result.End;
								// The result range is rebuilt from its start and end positions,
								// and a table of Rows.Count by Columns cells is added there and
								// filled by GetHeaderDocument.
								o.Result = _wordDoc.Range(ref startRange, ref endRange);
								o.Result.Tables.Add(o.Result, wtable.Rows.Count, wtable.Columns, ref MISSING, ref MISSING);
								GetHeaderDocument(o.Result, wtable);
							}
							else
								o.Result.Text = Value.ToString();

							o.ShowCodes = false;
							
							// Unlink turns the field into its current result, so the inserted
							// content stays as static text and is not rebuilt on a later field
							// update.
							o.Unlink();
						
							fr.Add(o);
						}
					} catch (Exception ex)
					{
						// A failure is logged and the loop goes on; the failed field stays in the
						// list, so a later SetField for that name tries it again.
						_log.Error( string.Format("Error replacing field '{0}'", fieldName), ex );
					}
				}
				
				// Удаление уже заполненных полей из списка, что бы не парсить их ещё раз
				foreach (word.Field o in fr)
					((ArrayList) _fields[fieldName]).Remove(o);
			}
		}

		/// <summary>
		/// Clears the field's result and saves the bitmap to an unused .png file. The picture is
		/// then inserted from that file into the result range, and the file is deleted.
		/// </summary>
		public static word.Field PasteLogo(Bitmap value, word.Field field)
		{
			field.Result.Text = string.Empty;
			string fileName = Document.GetUnusedFileName(string.Empty, ".png");
			value.Save(fileName);
			field.Result.InlineShapes.AddPicture(fileName, ref MISSING, ref MISSING, ref MISSING);
			File.Delete(fileName);
			return field;
		}
		
		public static word.Tables GetHeaderDocument(word.Range range, DataTable tableHeader)
		{
			// Tables.Count as a 1-based index picks the last table in the range, the one SetField
			// has just added.
			int countTable = range.Tables.Count;
			for (int i = 0; i < tableHeader.Rows.Count; i++)
			{
				for (int j = 0; j < tableHeader.Rows[i].Count; j++)
				{
			      CellRow cell = tableHeader.Rows[i][j];
				// Word's table cells are 1-based, so list position (i, j) maps to cell (i+1, j+1).
				range.Tables.Item(countTable).Cell(i+1,j+1).Range.Text = cell.TextItem;
					// A row holding fewer items than Columns is stretched by merging its last
					// listed cell through the last column. For example, with Columns 4 and a row
					// of 2 items, cell 2 of that row is merged with cell 4.
					if (cell.MergeAllCells == true)
					{//if number of elements not equal number of columns
						word.Cell mergeCell;
						mergeCell = range.Tables.Item(countTable).Cell(i+1, tableHeader.Rows[i].Count);
						mergeCell.Merge(range.Tables.Item(countTable).Cell(mergeCell.RowIndex, tableHeader.Columns));
					}
					StyleCellTable(range.Tables,  cell, i+1, j+1);
				}
			}
			return range.Tables;
		}
		
		/// <summary>
		/// Styles one cell of the last table in wt; row and columns are 1-based cell coordinates.
		/// </summary>
		public static word.Tables StyleCellTable(word.Tables wt, CellRow cell, int row, int columns)
		{
			int countTable = wt.Count;
			
			// The first row gets 10 points of top padding, and bold, italic and font size come
			// from the CellRow.
			if (row == 1)
			  wt.Item(countTable).Cell(row, columns).TopPadding = 10f;  
			
			wt.Item(countTable).Cell(row, columns).Range.Bold = cell.BoldTextItem;
			wt.Item(countTable).Cell(row, columns).Range.Font.Size = cell.FontItem.Size;
			wt.Item(countTable).Cell(row, columns).Range.Italic = cell.ItalicTextItem;
			
			// A cell with DrawingLine gets a single bottom border and 7 points of space on both
			// sides of it, on this cell's bottom and on the same column's cell in the next row if
			// one exists. Without a line, a cell in the last row gets 20 points of bottom padding.
			if ( cell.DrawingLine == true )
			{
				wt.Item(countTable).Cell(row, columns).Borders.Item(word.WdBorderType.wdBorderBottom).LineStyle = word.WdLineStyle.wdLineStyleSingle;
				wt.Item(countTable).Cell(row, columns).BottomPadding = 7f;
				if (row < wt.Item(countTable).Rows.Count)
					wt.Item(countTable).Cell(row+1, columns).TopPadding = 7f;
			}
			else if (row == wt.Item(countTable).Rows.Count)
			{
			  wt.Item(countTable).Cell(row, columns).BottomPadding = 20f;
			}
			
			// Only the three Middle alignments are mapped; any other ContentAlignment keeps Word's
			// existing paragraph alignment.
			switch (cell.Alignment)
			{
				case ContentAlignment.MiddleLeft:
					wt.Item(countTable).Cell(row, columns).Range.ParagraphFormat.Alignment = word.WdParagraphAlignment.wdAlignParagraphLeft;
					break;    
				case ContentAlignment.MiddleRight:
					wt.Item(countTable).Cell(row, columns).Range.ParagraphFormat.Alignment = word.WdParagraphAlignment.wdAlignParagraphRight;
					break;                    
				case ContentAlignment.MiddleCenter:
					wt.Item(countTable).Cell(row, columns).Range.ParagraphFormat.Alignment = word.WdParagraphAlignment.wdAlignParagraphCenter;
					break;
			}
		  return wt;
		}  
		
		public static string GetFieldName(word.Field fld)
		{
			// Needs more than two tokens and returns the second, uppercased. For example
			// "MERGEFIELD report.name \* MERGEFORMAT" gives "REPORT.NAME", while "MERGEFIELD X"
			// has only two tokens and gives an empty string.
			string[] fld_text = _regex.Split( fld.Code.Text.Trim() );
			if ( fld_text.Length > 2 )
				return fld_text[1].ToUpper();
			else
				return string.Empty;
		}
		
		public static string GetFieldValue(word.Field fld)
		{
			// Needs more than three tokens and returns the third, uppercased. For example
			// "MERGEFIELD X y.doc \* MERGEFORMAT" gives "Y.DOC"; InsertFiles uses this as a file
			// name.
			string[] fld_text =  _regex.Split( fld.Code.Text.Trim() );
			if ( fld_text.Length > 3 )
				return fld_text[2].ToUpper();
			else
				return string.Empty;
		}
		
		/// <summary>
		/// Возвращает имя пользовательского параметра, если оно существует.
		/// </summary>
		public static string GetCustomParamName(word.Field fld)
		{
			// Reads the field's displayed result, not its code, and trims spaces and the « »
			// marks, so "«Total sum»" gives "Total sum".
			if ( fld == null || fld.Result == null || fld.Result.Text == null) 
				return string.Empty;
			
			return fld.Result.Text.Trim(new char[] {' ','«','»'});
		}

		public static string GetCustomParamFullName(word.Field fld)
		{
			// Joins the field name and the cleaned display text with a dot. In the text, spaces
			// become underscores, non-word characters are removed and everything is uppercased.
			// For example a name "A.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР.TEXT" with result "«Total sum!»"
			// gives "A.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР.TEXT.TOTAL_SUM".
			return string.Format("{0}.{1}",
			                     GetFieldName(fld),
			                     Regex.Replace(GetCustomParamName(fld).Replace(" ", "_"), @"\W", "").ToUpper()
			                    ).Trim();
		}
		
		/// <summary>
		/// Проверяет расположение пользовательского параметра
		/// </summary>
		public static string GetCustomParamType(word.Field fld)
		{
			// The field name must split into exactly three dot-separated parts with AppPrefixParam
			// in the middle, and the third part is returned. For example
			// "A.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР.DATE" gives "DATE", and anything else gives an empty
			// string.
			string[] tmp = GetFieldName(fld).Split('.');
			
			if ( tmp.Length == 3 && tmp[1].ToUpper() == AppPrefixParam )
				return tmp[2].ToUpper().Trim();

			return string.Empty;
		}

		#endregion
		
		#region Индексация полей
		/// <summary>
		/// Индексация полей.
		/// </summary>
		public void IndexFields()
		{
			_log.Debug("Starting of word fields indexation...");
			// Both caches are rebuilt from scratch on each call, and only merge fields are
			// considered. A custom parameter is keyed by its full name, so two fields with the
			// same code but different display text get separate keys. Other fields are keyed by
			// their name, except AppPrefixFile fields, which go to _fieldsFile. Fields whose code
			// has fewer than three tokens are skipped.
			_fields = new Hashtable();
			_fieldsFile = new ArrayList();
			
			foreach (word.Field o in _wordDoc.Fields)
			{
				if(o.Type == word.WdFieldType.wdFieldMergeField)//Если поле имеет тип MergeField
				{
					string fieldName = string.Empty;
					string pType = GetCustomParamType(o);

					if ( !string.IsNullOrEmpty(pType) )
					{
						fieldName = GetCustomParamFullName(o);
						
						if(!string.IsNullOrEmpty(fieldName) )
						{
							if(!_fields.ContainsKey(fieldName))
								_fields.Add(fieldName, new ArrayList());
							
							((ArrayList)_fields[fieldName]).Add(o);
						}
					}else{
						
						fieldName = GetFieldName(o);
						if(fieldName != string.Empty)
						{
							if(!fieldName.Equals(MSWordEditor.AppPrefixFile))//Если простое добавление текста
							{
								if(!_fields.ContainsKey(fieldName))
									_fields.Add(fieldName, new ArrayList());
								
								((ArrayList)_fields[fieldName]).Add(o);
							}else{//Если вставка другого файла
								_fieldsFile.Add(o);
							}
						}
					}
				}
			}
			
			// Debug-only dump of both caches; it has no effect on their contents.
			if ( _log.IsDebugEnabled )
			{
				_log.Debug("");
				foreach (string s in _fields.Keys)
				{
					_log.DebugFormat("-- List fields for key '{0}'", s);
					foreach ( word.Field o in (ArrayList) _fields[s])
						_log.DebugFormat("    - Field '{0}'", o.Code.Text.Trim());
				}
				
				_log.DebugFormat("-- List fields for files");
				foreach ( word.Field o in _fieldsFile)
					_log.DebugFormat("    - Field '{0}'", o.Code.Text.Trim());
				
				_log.Debug("");
			}
		}

		/// <summary>
		/// Сканирует поля регуляркой.
		/// </summary>
		/// <returns></returns>
		public ArrayList ScanFields()
		{
			return ScanFields(false);
		}
		/// <summary>
		/// Returns distinct names from the document's merge fields. If the part before the first
		/// dot equals Config.TheInstance.AppPrefix, all keeps the whole name, while otherwise only
		/// the second part is kept; so "P.A.B" with prefix P gives "P.A.B" or "A". An AppPrefixFile
		/// field adds its name, a colon and its uppercased third token.
		/// </summary>
		public ArrayList ScanFields(bool all)
		{
			ArrayList sf = new ArrayList();
			foreach(word.Field o in _wordDoc.Fields)
			{
				if(o.Type == word.WdFieldType.wdFieldMergeField)//Если поле имеет тип MergeField
				{
					string[] fld_text = _regex.Split( o.Code.Text.Trim() );
					if ( fld_text.Length > 2 )
					{
						string har = fld_text[1].ToUpper();

						// Для DOC и для XML
						string[] fldHerar = har.Split('.');
						if ( fldHerar.Length > 1 && fldHerar[0] == Config.TheInstance.AppPrefix )
						{
							string _fld = all ? har : fldHerar[1];
							if ( !sf.Contains( _fld) ) sf.Add( _fld );
						} else
						// Для документов
						if ( har.Equals( MSWordEditor.AppPrefixFile ) )
						{
							string _fld = har + ":" + fld_text[2].ToUpper();
							if ( !sf.Contains( _fld ) ) sf.Add( _fld );
						}
					}
				}
			}
			return sf;
		}
		
		public void ScanFields(string fname, ArrayList keys, bool all)
		{
			// A missing file is skipped silently. Otherwise the file is opened read-only, its
			// names are merged into the caller's keys without duplicates, and the document is
			// closed without saving.
			if ( File.Exists(fname) )
			{
				LoadDoc(fname, true);
				foreach( string k in ScanFields(all) )
				{
					if ( !keys.Contains(k) ) keys.Add(k);
				}
				CloseDoc();
			}
		}
		
		public List<CustomParam> ScanCustomFields()
		{
			// Duplicates are filtered with List.Contains, so they depend on CustomParam's
			// equality; fields whose full name or display name is empty are skipped.
			List<CustomParam> sf = new List<CustomParam>();
			foreach(word.Field o in _wordDoc.Fields)
			{
				if(o.Type == word.WdFieldType.wdFieldMergeField)//Если поле имеет тип MergeField
				{
					if ( !string.IsNullOrEmpty(GetCustomParamType(o)) )
					{
						string par_code = GetCustomParamFullName(o);
						string par_name = GetCustomParamName(o);

						if ( !string.IsNullOrEmpty(par_code) && 
						    !string.IsNullOrEmpty(par_name) )
						{
							CustomParam par = new CustomParam(par_code, par_name);
							if ( !sf.Contains(par) )
								sf.Add( par );
						}
					}
				}
			}
			return sf;
		}
		
		public void ScanAllFields(string fname, ArrayList keys, List<CustomParam> custom_keys, bool all)
		{
			// Same as the file form of ScanFields, but fills custom_keys from ScanCustomFields as
			// well, using one read-only open of the file.
			if ( File.Exists(fname) )
			{
				LoadDoc(fname, true);
				foreach( CustomParam k in ScanCustomFields() )
				{
					if ( !custom_keys.Contains(k) ) custom_keys.Add(k);
				}
				foreach( string k in ScanFields(all) )
				{
					if ( !keys.Contains(k) ) keys.Add(k);
				}
				CloseDoc();
			}
		}
		#endregion
		
		#region Вставка файлов
		/// <summary>
		/// Вставляет содержимое файла в файл.
		/// </summary>
		/// <param name="fileName">Путь к файлу.</param>
		public void InsertFileContent(object fieldName, string fileName)
		{
			// A missing bookmark makes this a no-op. If the file exists, its content is inserted
			// at the bookmark's range with ConfirmConversions set to false, so Word does not
			// prompt about conversion. If the file is absent, the bookmark's text is cleared.
			if( _wordDoc.Bookmarks.Exists(fieldName.ToString()) )
			{
				_log.DebugFormat("Starting of insertion in filed {0} file {1}", fieldName, fileName);
				word.Bookmark bookmarkObj = _wordDoc.Bookmarks.Item(ref fieldName);
				
				object result;
				word.Range range = bookmarkObj.Range;
				
				result = false;
				if ( File.Exists(fileName) )
					range.InsertFile(fileName, ref MISSING,
					                 ref result,
					                 ref MISSING,
					                 ref MISSING);
				else range.Text = string.Empty;
				
				_log.Debug("Insertion completed OK");
			}
		}

		public void InsertFileContent(word.Field fld, string fileName)
		{
			// Places a collapsed bookmark named "FILE" one position before the field code, the
			// same name on every call, and inserts the file there through the bookmark form.
			object start = fld.Code.Start - 1;
			object range = _wordDoc.Range(ref start, ref start);
			word.Bookmark bm = _wordDoc.Bookmarks.Add("FILE", ref range);
			InsertFileContent("FILE", fileName);
		}
		
		/// <summary>
		/// Замещение xml данными
		/// </summary>
		internal void InsertXmlData(IGenerationController controller, object fieldName, IElement elem)
		{
			// Если закладка не существует то работа с ней невозможна
			if( !_wordDoc.Bookmarks.Exists(fieldName.ToString()) ) return;

			// The bookmark must cover a table whose first row is a template. Each cell of that row
			// holds an uppercase placeholder "[ELEMENT_ATTRIBUTE]", and each child element adds
			// one filled row.
			word.Range fieldRange = _wordDoc.Bookmarks.Item(ref fieldName).Range;
    	   
			if ( fieldRange.Rows.Count > 0 && elem.HasChildElements() )
			{
				word.Row templateRow = fieldRange.Rows.Item(1);
				string[] template = fieldRange.Text.Replace("\u0007",string.Empty).Split('\r');
				int tCountCol = templateRow.Cells.Count; 
				
				// Для соответствия 'DataItem' (0, '.', NameElement, '_', Name ,'_', '.') будем действовать так:
				// Берем очередной объект
				//   берем его первый атрибут
				//     выполняем цикл по ячейкам (инкрементируем счетчик)
				//       в пред.цикле двигаемся по элементам массива template (activeParams)
				//         находим нужный атрибут
				//           присваиваем значение ячейки атрибуту
				foreach(IElement xmlDocElement in elem.GetChildElements())
				{
					// Adding with no argument appends the new row at the end of the table.
					word.Row tRow = fieldRange.Rows.Add(ref MISSING);
					foreach(IAttribute xmlDocAttr in xmlDocElement.GetAttributes())
					{
						// Element "ROW" with attribute "id" builds "[ROW_id]", whose uppercase
						// form "[ROW_ID]" is compared; the template text itself is not uppercased,
						// so placeholders must be written in upper case.
						string activeParam = "[" + xmlDocElement.Name + "_" + xmlDocAttr.Name + "]";
						for (int r = 0; r <= tCountCol - 1; r++)
							if ( template[r] == activeParam.ToUpper() ) 
								tRow.Cells.Item(r + 1).Range.Text = xmlDocAttr.Value.ToString();
					}
					
					// On interruption the method returns before the template row is deleted,
					// leaving the rows filled so far and the template row in place.
					if ( controller.IsInterrupted() ) return;
				}
				
				templateRow.Delete();
			}
		}
		
		public void InsertFiles(XmlDocument xmldom)
		{
			// Needs _fieldsFile from IndexFields. Each file field is filled from its own template
			// file in turn, and the field is removed in every case.
			_log.Debug("Starting of file substitution...");
			foreach (word.Field o in _fieldsFile)
			{
				try
				{
					// The directory and the uppercased third code token are concatenated directly,
					// so TplDir must end with a path separator.
					string fName = Config.TheInstance.TplDir + GetFieldValue(o);//Получение имени файла.
					
					_log.DebugFormat("Inserting file {0}...", fName);
					// A missing file skips only this field, and finally still removes this
					// field.
					if(!File.Exists(fName))
						continue;

					// The unused HTML name is passed with the template file and the XML to
					// Document.GenerateHTML, and that HTML file is then inserted just before the
					// field.
					string tempDoc = Document.GetUnusedFileName("html","html");
					
					Document.GenerateHTML(tempDoc, fName, xmldom);
					
					InsertFileContent(o, tempDoc);
					
					_log.DebugFormat("Inserting of file {0} DONE", fName);
				}
				catch (Exception e)
				{
					// A failure is logged and the loop moves on to the next field.
					_log.Error("Error insert file", e);
				}
				finally
				{
					// Удаление поля
					int pos = o.Code.Start;
					o.Delete();
					
					object range_start = pos - 2;
					object range_end = pos;
					
					word.Range r = _wordDoc.Range(ref range_start, ref range_end);
					r.Text = "";
				}
			}
		}

		#endregion
	}
}
