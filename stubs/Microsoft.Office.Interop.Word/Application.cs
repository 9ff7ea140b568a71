// Stand-in for Word's application objects (Microsoft.Office.Interop.Word; also built as the older
// namespace "Word"). No Word runs here: the application keeps its open documents (see Document),
// shows no window and prints through CUPS (see Document.PrintOut); what Word would draw (views,
// toolbars, colours) is kept as plain values.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
#if OLD_NAMESPACE
using WordApplication = Word.Application;
#else
using WordApplication = Microsoft.Office.Interop.Word.Application;
#endif

#if OLD_NAMESPACE
namespace Word
#else
namespace Microsoft.Office.Interop.Word
#endif
{
	public delegate void ApplicationEvents2_DocumentBeforeSaveEventHandler(Document Doc, ref bool SaveAsUI, ref bool Cancel);

	public class Options { public bool Pagination { get; set; } public bool ConfirmConversions { get; set; } }
	public class Template { public bool Saved { get; set; } }
	public class View { public WdViewType Type { get; set; } }
	public class Window { public string Caption { get; set; } public View View { get; } = new View(); }

	/// <summary>Word's old macro interface: the printer chosen, which Document.PrintOut prints on.</summary>
	public class WordBasic
	{
		public string Printer { get; private set; }
		public void FilePrintSetup(object Printer = null, object DoNotSetAsSysDefault = null) { this.Printer = Printer as string; }
	}

	public class Application
	{
		private readonly Documents _documents;
		private Selection _selection;
		public Application() { _documents = new Documents(this); }
		public Documents Documents { get { return _documents; } }
		public Document ActiveDocument
		{
			get { if (_documents.Count == 0) throw new COMException("No document is open."); return _documents.Active; }
		}
		public Selection Selection
		{
			get
			{
				Document doc = ActiveDocument;
				if (_selection == null || _selection.Document != doc) _selection = new Selection(doc);
				return _selection;
			}
		}
		public Options Options { get; } = new Options();
		public Template NormalTemplate { get; } = new Template();
		public WordBasic WordBasic { get; } = new WordBasic();
		public Microsoft.Office.Core.CommandBars CommandBars { get; } = new Microsoft.Office.Core.CommandBars();
		public bool Visible { get; set; }
		public bool ScreenUpdating { get; set; }
		public WdAlertLevel DisplayAlerts { get; set; }
		public string Version { get { return "0"; } }
		public string Build { get { return "0"; } }
		public string Path { get { return AppDomain.CurrentDomain.BaseDirectory; } }
		/// <summary>No Word is installed, so there is no product code.</summary>
		public string ProductCode() { return string.Empty; }
		public void Activate() { }
		public event ApplicationEvents2_DocumentBeforeSaveEventHandler DocumentBeforeSave;

		internal bool BeforeSave(Document doc)
		{
			bool saveAsUI = false, cancel = false;
			if (DocumentBeforeSave != null) DocumentBeforeSave(doc, ref saveAsUI, ref cancel);
			return !cancel;
		}

		/// <summary>Closes every document, saving them only when SaveChanges is true. One method with optional
		/// ByRef arguments, as Word's own: Visual Basic calls it without arguments, C# with ref (by value: the extension at the end).</summary>
		public void Quit([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
		{
			foreach (Document doc in new List<Document>(_documents.All)) doc.Close(SaveChanges);
		}
	}

#if !OLD_NAMESPACE
	[ProgId("Word.Application")]
#endif
	public class ApplicationClass : Application { }

	public class Documents : IEnumerable
	{
		private readonly Application _app;
		internal readonly List<Document> All = new List<Document>();
		internal Documents(Application app) { _app = app; }
		internal Document Active { get { return All[All.Count - 1]; } }
		public int Count { get { return All.Count; } }
		public IEnumerator GetEnumerator() { return All.ToArray().GetEnumerator(); }
		internal void Remove(Document doc) { All.Remove(doc); }

		public Document Open(ref object FileName, ref object ConfirmConversions, ref object ReadOnly, ref object AddToRecentFiles,
		                     ref object PasswordDocument, ref object PasswordTemplate, ref object Revert, ref object WritePasswordDocument,
		                     ref object WritePasswordTemplate, ref object Format, ref object Encoding, ref object Visible)
		{
			return Open(FileName, ConfirmConversions, ReadOnly);
		}

		public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
		                     object PasswordDocument = null, object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null,
		                     object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null,
		                     object OpenAndRepair = null, object DocumentDirection = null, object NoEncodingDialog = null, object XMLTransform = null)
		{
			string path = System.IO.Path.GetFullPath((string)FileName);
			if (!File.Exists(path)) throw new COMException("Word cannot find the file " + path);
			Document doc = new Document(_app, path, path);
			doc.ReadOnly = ReadOnly is bool && (bool)ReadOnly;
			All.Add(doc);
			return doc;
		}

		public Document Add(ref object Template, ref object NewTemplate, ref object DocumentType, ref object Visible) { return Add(Template); }

		/// <summary>A new unsaved document holding a copy of the template file's content, or an empty one.</summary>
		public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
		{
			string template = Template as string;
			Document doc = new Document(_app, template == null ? null : System.IO.Path.GetFullPath(template), null);
			All.Add(doc);
			return doc;
		}
	}
}

/// <summary>Quit with its arguments by value, as C# passes them where Word's interop would take them so;
/// outside any namespace, so that a caller finds it without a using.</summary>
#if OLD_NAMESPACE
public static class WordQuitExtension
#else
public static class InteropWordQuitExtension
#endif
{
	public static void Quit(this WordApplication application, object SaveChanges, object OriginalFormat, object RouteDocument)
	{
		application.Quit(ref SaveChanges, ref OriginalFormat, ref RouteDocument);
	}
}
