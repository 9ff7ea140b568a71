/*
 * Turns a document's metadata, its elements and an external context object into output files. When
 * the document is built, its elements are produced by id from ElementFactory. They are then
 * written into an XML tree with the root elements. That tree is passed through the XSLT stylesheet
 * named by Form to make an HTML file. When SkeletonMode is on, the same tree is also saved next to
 * the output. Temporary file names are made from Config.TmpDir, a prefix and the current tick
 * count.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Xsl;
using System.Collections;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Document is instantiation each of template with specified context.
	/// </summary>
	public class Document: DocumentMetaInfo, IDocument {
	//================================================	
		protected ArrayList _elems;

		/// <summary>
		/// Shared by every document, both for HTML output and for skeleton files. Default is the
		/// system's ANSI code page.
		/// </summary>
		public static System.Text.Encoding Encoding = System.Text.Encoding.Default;
		
		/// <summary>
		/// Type.Missing, not null, is what a document built without a context carries.
		/// </summary>
		protected object _context = Type.Missing; // Context -- External source of data
		public object Context { get { return this._context; } }

		public Document() {
			this._Init();
		}
		
		public Document(object context) {
			this._context = context;
			this._Init();
		}
	
		public Document(string id, object context) {
			this._context = context;
			// Copies each field from the registered metadata. _elemIds is assigned by reference,
			// so this document and the metadata share one ArrayList.
			DocumentMetaInfo meta = DocumentFactory.TheInstance.GetMetaInfo(id);
			if (meta == null) throw new ApplicationException(String.Format("Configuration error: meta data of document id='{0}' not found.", id));
			this._id = meta._id;
			this._name = meta._name;
			this._engine = meta._engine;
			this._form = meta._form;
			this._blank = meta._blank;
			this._desc = meta._desc;
			this._elemIds = meta._elemIds;
			this._Init();
		}
		
		private void _Init() {
			// The list must exist before InitElements runs, because that method adds to it.
			this._elems = new ArrayList();
 			this.InitElements();
		}

      	/// <summary>
      	/// An id whose production throws ArgumentNullException is skipped, and the document is
      	/// built without that element. Any other exception is thrown on.
      	/// </summary>
      	protected virtual void InitElements() {
			ArrayList list = new ArrayList();
			foreach(string id in this.ElementIdList) {
				try {
					this.AddElement(ElementFactory.TheInstance.Produce(id));
				} catch(ArgumentNullException) {
					list.Add(id);
				} catch(Exception e) {
					throw e;
				}
			}
		}
		
	//--- Operations
		public void AddElement(IElement elem) {
			this._elems.Add(elem);
		}

		public ICollection GetElements() {
			return _elems; // имеет смысл только для просмотра элементов
		}
		
		public bool IsInteractive() {
			// Becomes true at the first USER element. A document with no elements, or with none of
			// that kind, is not interactive.
			bool interactive = false;
			foreach(IElement elem in _elems) {
				if (elem.Kind == ElementKind.USER) {
					interactive = true;
					break;
				}
			}
			return interactive;
		}
		
		public virtual XmlDocument ConvertToXmlDom() {
			XmlDocument xmldom = new XmlDocument();
			// The root elements gets one child per element, in list order.
			xmldom.AppendChild(xmldom.CreateXmlDeclaration("1.0", "windows-1251", null));
			XmlElement root = xmldom.CreateElement("elements");
			xmldom.AppendChild(root);
			foreach(IElement elem in this._elems) {
				root.AppendChild(elem.ConvertToXmlElement(xmldom));
			}
			return(xmldom);
		}

		static internal string _CreateTmpFileName(string pfx, string sfx) {
			// Joins prefix, current ticks, a dot and the suffix under TmpDir. For example, prefix
			// "rep", ticks 12345 and suffix "html" give "rep12345.html". The suffix must have no
			// leading dot here, or the name gets two dots.
			return Path.Combine(Config.TheInstance.TmpDir, String.Format("{0}{1}.{2}", pfx, DateTime.Now.Ticks, sfx));
		}

		/// <summary>
		/// A temporary file name that no file has yet; the tick-based name is taken again until
		/// one is free.
		/// </summary>
		public static string GetUnusedFileName(string pfx, string sfx) {
			// Leading dots are removed, so ".html" and "html" give the same name. The tick count
			// moves on between tries, so the loop ends once a name is free.
			string fname = _CreateTmpFileName(pfx, sfx.TrimStart('.'));
			while (File.Exists(fname)) fname = _CreateTmpFileName(pfx, sfx.TrimStart('.'));
			return fname;
		}

		public static string MakeTempFileName(string pfx, string sfx) { return GetUnusedFileName(pfx, sfx); }

		public static string GetSkeletonFileName(string pfx, string sfx) { return GetUnusedFileName(pfx, sfx); }

		internal string _CreateHtmlContent() {
			// Uses a tick-based name directly, without the existence check that GetUnusedFileName
			// makes.
			return SaveAsHtml(_CreateTmpFileName("", "html"));
		}
		
		public string SaveAsHtml(string fname) {
			XmlDocument xmldom = this.ConvertToXmlDom();
			Document.GenerateHTML(fname, this.Form, xmldom);
			WriteSkeleton(fname);
			return(fname);
		}

		public static void GenerateHTML(string fname, string fileStyle, XmlDocument xmldom) {
			StreamWriter handle = new StreamWriter(fname, false, Document.Encoding);
			XslCompiledTransform transf = new XslCompiledTransform();
			// The document() function is off and embedded script blocks are on.
			XsltSettings settings = new XsltSettings(false, true);
			// Form is the stylesheet's path. XmlUrlResolver resolves any includes or imports
			// relative to it.
			transf.Load(fileStyle, settings, new XmlUrlResolver());
			XmlTextWriter html = new XmlTextWriter(handle);
			html.Formatting = Formatting.Indented;
			transf.Transform(xmldom, null, html);
			handle.Close();
		}
		
		public void WriteSkeleton(string fname) {
			if (Config.TheInstance.SkeletonMode) {
				DocumentMetaInfo._log.DebugFormat("Writing skeleton to file {0}", fname);
				// Writes to the output name plus ".skeleton", for example "a.html.skeleton".
				// ConvertToXmlDom is called again, so a second tree is built.
				StreamWriter handle = new StreamWriter(fname+".skeleton", false, Document.Encoding);
				ConvertToXmlDom().Save(handle);
				handle.Close();
			}
		}
	}
}
