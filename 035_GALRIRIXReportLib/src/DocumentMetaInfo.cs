/*
 * Describes one kind of document: id, display name, engine key, blank and form paths, description
 * and an ordered list of element ids. The defaults describe a generic Word XSLT document. Fields
 * are protected internal so Document's constructor can copy them from registered metadata.
 * Instances are created, and filled through _Add, only from inside this library.
 */
using log4net;

using System.Collections;
using System.Xml.Xsl;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for DocumentMetaInfo.
	/// </summary>
	public class DocumentMetaInfo: IDocumentMetaInfo {
	//==================================
		static protected log4net.ILog _log = log4net.LogManager.GetLogger("Document");
		protected internal const string _pfx = "DOC\t\t";
		
		protected internal string _id = "generic";
		public string Id { get { return this._id; } }

		protected internal string _name = "Новый документ";
		public string Name { get { return this._name; } }
		
		protected internal string _engine = EngineFactory.WORD_XSLT_ENGINE;
		public string Engine { get { return this._engine; } }

		protected internal string _blank = "";
		public string Blank { get { return this._blank; } }

		protected internal string _form = "";
		public string Form { get { return this._form; } }

		protected internal string _desc = "";
		
	//----------
		protected internal ArrayList _elemIds = null;
		public ArrayList ElementIdList { get { return _elemIds; } }

	//----------
		internal DocumentMetaInfo() {
			this._elemIds = new ArrayList();
		}

		internal void _Add(string id) {
			this._elemIds.Add(id);
		}
	}
}
