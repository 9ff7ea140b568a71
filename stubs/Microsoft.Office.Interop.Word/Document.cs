// Stand-in for Word's document objects (Microsoft.Office.Interop.Word; also built as the older
// namespace "Word"). A Document is the text of its file: HTML (as Word saves web pages and as the
// program writes its .doc files), RTF, or plain text. Positions count characters of that text.
// Merge fields and bookmarks are read from the file's own markup (Word's HTML field comments and
// <a name>, RTF \field and \bkmkstart); tables are HTML tables. Saving writes the text back in the
// format it has (or plain text / RTF when asked); PDF can't be written here. Printing sends the
// document's text to CUPS (lp).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

#if OLD_NAMESPACE
namespace Word
#else
namespace Microsoft.Office.Interop.Word
#endif
{
	public interface _Document
	{
		void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null);
	}

	public class Document : _Document
	{
		internal enum Kind { Text, Html, Rtf }
		private const RegexOptions Opt = RegexOptions.Singleline | RegexOptions.IgnoreCase;
		private static readonly Regex HtmlField = new Regex(@"<!--\[if supportFields\]>(?:(?!<!\[endif\]).)*?mso-element:\s*field-begin[^>]*>\s*</span>(?<code>.*?)<span[^>]*mso-element:\s*field-separator[^>]*>\s*</span>\s*<!\[endif\]-->(?<result>.*?)<!--\[if supportFields\]>\s*<span[^>]*mso-element:\s*field-end[^>]*>\s*</span>\s*<!\[endif\]-->", Opt);
		private static readonly Regex RtfField = new Regex(@"\{\\field\b[^{}]*\{\\\*\\fldinst\s*(?<code>(?:[^{}]|\{[^{}]*\})*)\}\s*\{\\fldrslt\s*(?<result>(?:[^{}]|\{[^{}]*\})*)\}\s*\}", Opt);
		private static readonly Regex HtmlBookmark = new Regex(@"<a\s+name=[""']?(?<name>[^""'\s>]+)[""']?[^>]*>(?<inner>.*?)</a>", Opt);
		private static readonly Regex RtfBookmark = new Regex(@"\{\\\*\\bkmkstart (?<name>[^}]+)\}(?<inner>.*?)\{\\\*\\bkmkend \k<name>\}", Opt);

		private readonly Application _app;
		private readonly List<Range> _anchors = new List<Range>();
		private readonly Encoding _encoding;
		internal string Content;
		internal readonly Kind Format;
		private string _path;

		internal Document(Application app, string source, string path)
		{
			_app = app;
			_path = path;
			_encoding = new UTF8Encoding(false);
			Content = source == null ? "" : ReadText(source, ref _encoding);
			string head = Content.TrimStart('\uFEFF', ' ', '\r', '\n', '\t');
			Format = head.StartsWith(@"{\rtf") ? Kind.Rtf : head.StartsWith("<") ? Kind.Html : Kind.Text;
			Saved = path != null;
		}

		/// <summary>UTF-8 unless the bytes are not valid UTF-8, then windows-1251 (the program's Russian files).</summary>
		private static string ReadText(string path, ref Encoding encoding)
		{
			byte[] data = File.ReadAllBytes(path);
			try { return new UTF8Encoding(false, true).GetString(data).TrimStart('\uFEFF'); }
			catch (DecoderFallbackException) { encoding = Encoding.GetEncoding(1251); return encoding.GetString(data); }
		}

		public string FullName { get { return _path; } }
		public string Name { get { return _path == null ? "Документ1" : System.IO.Path.GetFileName(_path); } }
		public bool ReadOnly { get; internal set; }
		public bool Saved { get; set; }
		public Window ActiveWindow { get; } = new Window();
		public Fields Fields { get { return new Fields(this); } }
		public Bookmarks Bookmarks { get { return new Bookmarks(this); } }
		public Tables Tables { get { return Range().Tables; } }
		public void Activate() { }
		/// <summary>
		/// Prints the document's text through CUPS (lp) on the printer WordBasic.FilePrintSetup chose,
		/// else on the default one; throws when lp is missing or refuses the job. It always waits for
		/// lp, as Word does with Background false.
		/// </summary>
		public void PrintOut(object Background = null)
		{
			string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".txt");
			// Word's paragraph and cell marks as lines and tabs (CUPS takes text with bare CRs for binary).
			File.WriteAllText(file, Plain(Content).Replace("\r\u0007", "\t").Replace("\r\n", "\n").Replace('\r', '\n'), new UTF8Encoding(false));
			try
			{
				string printer = _app.WordBasic.Printer;
				var start = new System.Diagnostics.ProcessStartInfo("lp", (string.IsNullOrEmpty(printer) ? "" : "-d \"" + printer + "\" ") + "-t \"" + Name + "\" \"" + file + "\"")
				{ UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
				System.Diagnostics.Process lp;
				try { lp = System.Diagnostics.Process.Start(start); }
				catch (Exception ex) { throw new COMException("There is no printing here (lp): " + ex.Message, ex); }
				string error = lp.StandardError.ReadToEnd();
				lp.WaitForExit();
				if (lp.ExitCode != 0) throw new COMException("The document was not printed: " + error.Trim());
			}
			finally { File.Delete(file); }
		}

		public Range Range(ref object Start, ref object End) { return Range(Start, End); }
		public Range Range(object Start = null, object End = null)
		{
			int start = Start is int ? (int)Start : 0;
			return Anchor(start, End is int ? (int)End : Content.Length);
		}

		/// <summary>Pages are counted by the page breaks in the text.</summary>
		public int ComputeStatistics(WdStatistic Statistic, object IncludeFootnotesAndEndnotes = null)
		{
			string plain = Plain(Content);
			switch (Statistic)
			{
				case WdStatistic.wdStatisticPages: return 1 + Regex.Matches(Content, @"page-break-before:\s*always|\\page\b|\f", Opt).Count;
				case WdStatistic.wdStatisticWords: return Regex.Matches(plain, @"\w+").Count;
				case WdStatistic.wdStatisticCharacters: return plain.Length;
				default: return plain.Split('\n').Length;
			}
		}

		public void Save()
		{
			if (_path == null) throw new COMException("The document has no file yet: use SaveAs.");
			if (!_app.BeforeSave(this)) return;
			File.WriteAllText(_path, Content, _encoding);
			Saved = true;
		}

		public void SaveAs(ref object FileName, ref object FileFormat, ref object LockComments, ref object Password, ref object AddToRecentFiles,
		                   ref object WritePassword, ref object ReadOnlyRecommended, ref object EmbedTrueTypeFonts, ref object SaveNativePictureFormat,
		                   ref object SaveFormsData, ref object SaveAsAOCELetter)
		{
			SaveAs(FileName, FileFormat);
		}

		/// <summary>Document, template and web formats keep the text as it is; text and RTF convert to those.</summary>
		public void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null,
		                   object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null,
		                   object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null,
		                   object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null)
		{
			WdSaveFormat format = FileFormat == null || FileFormat is System.Reflection.Missing ? WdSaveFormat.wdFormatDocument : (WdSaveFormat)Convert.ToInt32(FileFormat);
			string path = System.IO.Path.GetFullPath((string)FileName);
			switch (format)
			{
				case WdSaveFormat.wdFormatPDF: throw new NotSupportedException("PDF can't be written by this stand-in for Word.");
				case WdSaveFormat.wdFormatText: File.WriteAllText(path, Plain(Content), _encoding); return;
				case WdSaveFormat.wdFormatRTF:
					if (Format != Kind.Rtf) { File.WriteAllText(path, @"{\rtf1\ansi " + Escape(Plain(Content), Kind.Rtf) + "}", System.Text.Encoding.ASCII); return; }
					break;
			}
			_path = path;
			ReadOnly = false;
			Save();
		}

		public void Close(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument) { Close(SaveChanges); }
		public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
		{
			if (SaveChanges is bool && (bool)SaveChanges && !Saved) Save();
			_app.Documents.Remove(this);
		}

		// ---- the text and the ranges kept over it

		internal Range Anchor(int start, int end) { return Track(new Range(this, start, end)); }
		internal Range Track(Range r) { _anchors.Add(r); return r; }

		/// <summary>Replaces [start, end) and moves every range after the change.</summary>
		internal void Replace(int start, int end, string text)
		{
			Content = Content.Substring(0, start) + text + Content.Substring(end);
			int delta = text.Length - (end - start);
			foreach (Range r in _anchors)
			{
				if (r._start >= end) r._start += delta; else if (r._start > start) r._start = start;
				if (r._end >= end) r._end += delta; else if (r._end > start) r._end = start + text.Length;
			}
			Saved = false;
		}

		internal string Escape(string text, Kind kind)
		{
			if (kind == Kind.Html) return WebUtility.HtmlEncode(text).Replace("\r\n", "<br>").Replace("\r", "<br>").Replace("\n", "<br>");
			if (kind != Kind.Rtf) return text;
			StringBuilder sb = new StringBuilder();
			foreach (char ch in text)
			{
				if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
				else if (ch == '\r') sb.Append(@"\par ");
				else if (ch > 127) sb.Append(@"\u").Append((int)(short)ch).Append('?');
				else if (ch != '\n') sb.Append(ch);
			}
			return sb.ToString();
		}
		internal string Escape(string text) { return Escape(text, Format); }

		internal string Plain(string raw)
		{
			if (Format == Kind.Html)
			{
				raw = Regex.Replace(raw, @"<!--.*?-->|<(script|style)\b.*?</\1>", "", Opt);
				raw = Regex.Replace(raw, @"</t[dhr]>", "\r\u0007", RegexOptions.IgnoreCase);
				raw = Regex.Replace(raw, @"<br\b[^>]*>|</p>", "\r", RegexOptions.IgnoreCase);
				return WebUtility.HtmlDecode(Regex.Replace(raw, "<[^>]*>", "")).Replace('\u00A0', ' ');
			}
			if (Format == Kind.Rtf)
			{
				raw = Regex.Replace(raw, @"\\u(-?\d+)\??", m => ((char)(ushort)short.Parse(m.Groups[1].Value)).ToString());
				raw = Regex.Replace(raw, @"\\'([0-9a-f]{2})", m => Encoding.GetEncoding(1251).GetString(new[] { Convert.ToByte(m.Groups[1].Value, 16) }), RegexOptions.IgnoreCase);
				raw = Regex.Replace(raw, @"\\par\b ?", "\r");
				raw = Regex.Replace(raw, @"\\\*\\[a-z]+|\\[a-z]+-?\d* ?|[{}]", "");
				return raw.Replace(@"\\", @"\");
			}
			return raw;
		}

		internal IEnumerable<Match> FieldMatches() { return Format == Kind.Html ? HtmlField.Matches(Content).Cast() : Format == Kind.Rtf ? RtfField.Matches(Content).Cast() : new Match[0]; }
		internal IEnumerable<Match> BookmarkMatches() { return Format == Kind.Html ? HtmlBookmark.Matches(Content).Cast() : Format == Kind.Rtf ? RtfBookmark.Matches(Content).Cast() : new Match[0]; }

		internal string FieldMarkup(string code)
		{
			if (Format == Kind.Rtf) return @"{\field{\*\fldinst  " + Escape(code) + @" }{\fldrslt }}";
			return "<!--[if supportFields]><span style='mso-element:field-begin'></span> " + Escape(code, Kind.Html)
				+ " <span style='mso-element:field-separator'></span><![endif]--><!--[if supportFields]><span style='mso-element:field-end'></span><![endif]-->";
		}

		internal string BookmarkStart(string name) { return Format == Kind.Rtf ? @"{\*\bkmkstart " + name + "}" : "<a name=\"" + name + "\">"; }
		internal string BookmarkEnd(string name) { return Format == Kind.Rtf ? @"{\*\bkmkend " + name + "}" : "</a>"; }

		internal string InsertableContent(string fileName)
		{
			Encoding encoding = null;
			string text = ReadText(fileName, ref encoding);
			bool html = text.TrimStart().StartsWith("<");
			if (html && Format == Kind.Html)
			{
				Match body = Regex.Match(text, @"<body\b[^>]*>(.*)</body>", Opt);
				return body.Success ? body.Groups[1].Value : text;
			}
			if (html) text = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(text, @"<br\b[^>]*>|</p>", "\r", RegexOptions.IgnoreCase), "<[^>]*>", ""));
			return Escape(text);
		}

		/// <summary>Where the document's text ends: before &lt;/body&gt; or the closing brace of RTF.</summary>
		internal int StoryEnd
		{
			get
			{
				int i = Format == Kind.Html ? Content.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase) : Format == Kind.Rtf ? Content.LastIndexOf('}') : -1;
				return i < 0 ? Content.Length : i;
			}
		}
	}

	internal static class MatchExtensions
	{
		internal static IEnumerable<Match> Cast(this MatchCollection matches) { foreach (Match m in matches) yield return m; }
	}
}
