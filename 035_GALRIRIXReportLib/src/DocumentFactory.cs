/*
 * Maps document keys to types and keeps per-document meta info read from meta-inf.xml in the
 * template directory, through a single shared instance. LoadDocumentMetainfo first reads that
 * index, expanding XInclude elements, and records id, name, form, blank and engine for each
 * document, registering it under the Document type. It then reads each document's element ids from
 * an XML file named after its form. Produce looks a key up and creates the type through Activator,
 * throwing when the key is unregistered. The static GetDocumentElementKeys overloads also scan
 * Word or Excel files through editors, quitting the editor whether or not the scan fails.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

using log4net;

using System.IO;

using Mvp.Xml.XInclude;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Фабрика создания документов.
	/// </summary>
	public sealed class DocumentFactory: IDocumentFactory
	{
		/// <summary>
		/// фабрика документов - singleton
		/// </summary>
		public static readonly DocumentFactory TheInstance = new DocumentFactory();
		/// <summary>
		/// Shared by the static scanning methods as well as by the instance methods.
		/// </summary>
		private static ILog log = LogManager.GetLogger("DocFactory");
		
		/// <summary>
		/// имя файла метаинформации о документах
		/// </summary>
		private const string meta_inf_file_name = "meta-inf.xml";
		
		/// <summary>
		/// Document key to Type; filled by Register and read by both Produce overloads.
		/// </summary>
		private Hashtable _documents;
		
		/// <summary>
		/// Document ids in the order they were added; LoadDocumentMetainfo walks this list.
		/// </summary>
		private ArrayList _documentids;
		/// <summary>
		/// meta-info about supported docs
		/// </summary>
		private Hashtable _metaInfoTable;

		/// <summary>
		/// сброс используемых внутренних коллекций
		/// </summary>
		public void Reset()
		{
			_documents = new Hashtable();
			_documentids = new ArrayList();
			_metaInfoTable = new Hashtable();
		}
		
		/// <summary>
		/// конструктор
		/// </summary>
		private DocumentFactory()
		{
			Reset();
		}
		
		/// <summary>
		/// процедура регистрации (добавления) нового документа в фабрику документов под определенным ключом key
		/// </summary>
		/// <param name="key"> ключ, по которому этот документ будет идентифицироваться в фабрике</param>
		/// <param name="documentType"> тип документа вида typeof(Document)</param>
		public void Register(string key, Type documentType)
		{
			// The indexer replaces any type already registered under the same key instead of
			// throwing.
			_documents[key] = documentType;
		}
		
		/// <summary>
		/// функция, если передается ключ документа, который зарегистрирован, то возвращается объект, если нет то выкидывается исключение
		/// </summary>
		/// <returns> IDocument</returns>
		/// <param name="key">Documents key</param>
		public IDocument Produce(string key)
		{
			// A missing key gives null from the Hashtable, which ValidateDocumentType turns into
			// an ApplicationException.
			Type documentType = (Type) _documents[key];
			ValidateDocumentType(documentType, key);
			return (IDocument) Activator.CreateInstance(documentType);
		}

		public IDocument Produce(string key, object context)
		{
			Type documentType = (Type)_documents[key];
			ValidateDocumentType(documentType, key);
			// The registered type needs a constructor taking the key and the context, in that
			// order.
			return (IDocument)Activator.CreateInstance(documentType, new object[] { key, context });
		}

		private void ValidateDocumentType(Type docType, string key)
		{
			if (docType == null)
			{
				log.ErrorFormat("Request for non existing document '{0}'", key);
				throw new ApplicationException(String.Format("Document '{0}' not registered in factory", key));
			}
		}
		
		/// <summary>
		/// Функция которая должна быть вызвана перед работой с документом зарегистрированным в фабрике
		/// </summary>
		public void LoadDocumentMetainfo()
		{
			LoadDocumentList();
			// LoadDocumentList must run first because it fills DocumentIdList and the meta info
			// read here.
			foreach (string documentId in DocumentIdList)
			{
				LoadElementListForDocument(documentId);
			}
		}
		
		/// <summary>
		/// загрузка списка документов с их описаниями - вызывается перед всеми остальными операциями, в противном случае невозможно получить список объектов
		/// </summary>
		internal void LoadDocumentList()
		{
			log.Debug("loading document list ...");
			string fnIndex = Path.Combine(Config.TheInstance.TplDir, meta_inf_file_name);
			
			if (!File.Exists(fnIndex))
				throw new NotFoundDocumentListException(string.Format("Document list not found: file '{0}' don't exist", fnIndex));
			XmlTextReader textReader = new XmlTextReader(fnIndex);
			// Setting XmlResolver to null keeps the reader from fetching external resources while
			// parsing the index.
			textReader.XmlResolver = null;
			XmlReader indexReader = new XIncludingReader(textReader);
			XmlDocument indexDom = new XmlDocument();
			
			indexDom.Load(indexReader);
			
			foreach (XmlElement node in indexDom.GetElementsByTagName("document"))
			{
				DocumentMetaInfo meta = new DocumentMetaInfo();
				meta._id = node.GetAttribute("id");
				meta._name = node.GetAttribute("name");
				
				foreach (XmlNode child in node.ChildNodes)
				{
					// Child text is trimmed, and children other than form, blank and engine are
					// ignored; form and blank become paths under TplDir.
					string ivalue = child.InnerText.Trim();
					switch (child.Name)
					{
						case "form":
							meta._form = Path.Combine(Config.TheInstance.TplDir, ivalue);
							break;
						
						case "blank":
							meta._blank = Path.Combine(Config.TheInstance.TplDir, ivalue);
							break;
						
						case "engine":
							meta._engine = ivalue;
							break;
					}
				}
				
				// A duplicate id makes Hashtable.Add throw, stopping the load after the earlier
				// documents were already added.
				AddMetaInfo(meta);
				
				// Every listed document is registered under the same Document type, so Produce
				// creates Document for any of them.
				Register(meta._id, typeof(Document));
			}
		}
		
		/// <summary>
		/// для каждого документа читаем список полей
		/// </summary>
		/// <param name="documentId">документ</param>
		internal void LoadElementListForDocument(string documentId)
		{
			DocumentMetaInfo meta = GetMetaInfo(documentId);
			// A document with no form gets no element list.
			if (String.IsNullOrEmpty(meta.Form))
				return;
			ArrayList keys = GetDocumentElementKeys(documentId, meta.Form);
			
			foreach (string key in keys)
				meta._Add(key);
		}
		
		public static ArrayList GetDocumentElementKeys(string documentId, string form)
		{
			ArrayList keys = new ArrayList();
			XmlDocument formDom = new XmlDocument();
			formDom.XmlResolver = null;
			
			// Example: form "tpl/act.doc" gives the element file "tpl/act.xml"; if that file is
			// missing, the key list stays empty.
			string fn = Path.Combine(Path.GetDirectoryName(form), Path.GetFileNameWithoutExtension(form) + ".xml");
			log.DebugFormat("document_id = '{0}'; elements file name = {1}; exists = {2}", documentId, fn, File.Exists(fn));
			
			if (File.Exists(fn))
			{
				formDom.Load(fn);
				foreach (XmlElement elementnode in formDom.GetElementsByTagName("element"))
				{
					// Ids are lower-cased; an element without an id attribute adds an empty-string
					// key.
					string key = elementnode.GetAttribute("id").ToLower();

					keys.Add(key);
					log.DebugFormat("    * element id = '{0}'", key);
				}
			}
			
			return keys;
		}
		
		public static ArrayList GetDocumentElementKeys(IDocument doc)
		{
			return GetDocumentElementKeys(doc, null);
		}
		
		public static ArrayList GetDocumentElementKeys(IDocument doc, ArrayList fields)
		{
			ArrayList keys = new ArrayList();
			List<CustomParam> customKeys = null;
			// The custom parameters found by the scan are discarded here.
			GetDocumentElementKeys(doc, fields, out keys, out customKeys);

			return keys;
		}

		public static void GetDocumentElementKeys(IDocument doc, ArrayList fields, out ArrayList keys, out List<CustomParam> custom_keys)
		{
			log.Debug("Scanning document for elements...");
			keys = new ArrayList();
			custom_keys = new List<CustomParam>();
			
			// Engines other than WORD_DOC and EXCEL_XLS leave both output lists empty.
			if (doc.Engine == "WORD_DOC")
			{
				MSWordEditor editor = new MSWordEditor();
				
				try
				{
					// Form and Blank are scanned into the same lists; the field list is filled
					// only when the caller passes one.
					editor.ScanAllFields(doc.Form, keys, custom_keys, false);
					editor.ScanAllFields(doc.Blank, keys, custom_keys, false);

					if (fields != null)
					{
						editor.ScanFields(doc.Form, fields, true);
						editor.ScanFields(doc.Blank, fields, true);
					}
				}
				catch (Exception res)
				{
					throw new ApplicationException("Не удалось получить параметры документа.", res);
				}
				finally
				{
					// Runs after success or failure alike, so the Word instance is closed in both
					// cases.
					editor.Quit();
				}
			}
			else
			{
				if (doc.Engine == "EXCEL_XLS")
				{
					MSExcelEditor editor = new MSExcelEditor();
				
					try
					{
						// Only the Blank is scanned for Excel, and custom_keys stays empty.
						editor.ScanCells(doc.Blank, keys, false);
						
						if (fields != null)
							editor.ScanCells(doc.Blank, fields, true);
					}
					catch (Exception res)
					{
						throw new ApplicationException("Не удалось получить параметры документа.", res);
					}
					finally
					{
						editor.Quit();
					}
				}
			}
		}
		
		public void AddMetaInfo(DocumentMetaInfo meta)
		{
			_documentids.Add(meta._id);
			// The id is appended to the list before this insert, which throws ArgumentException
			// for an id already present.
			_metaInfoTable.Add(meta._id, meta);
		}
		
		public DocumentMetaInfo GetMetaInfo(string documentId)
		{
			// Returns null for an id that was never added.
			return (DocumentMetaInfo) _metaInfoTable[documentId];
		}
		
		public ArrayList DocumentIdList
		{
			get
			{
				return _documentids;
			}
		}
	}
	
	public class NotFoundDocumentListException : ApplicationException
	{
		public NotFoundDocumentListException(string message) : base(message)
		{
		}
	}
}
