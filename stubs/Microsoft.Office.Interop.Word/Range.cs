// Stand-in for Word's ranges, selection, find, fields, bookmarks and tables
// (Microsoft.Office.Interop.Word; also built as the older namespace "Word"), all working on the
// text of a Document (see Document.cs). Formatting (fonts, borders, padding, alignment) is only
// kept as values: nothing is drawn here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

#if OLD_NAMESPACE
namespace Word
#else
namespace Microsoft.Office.Interop.Word
#endif
{
	public class Range
	{
		private const RegexOptions Opt = RegexOptions.Singleline | RegexOptions.IgnoreCase;
		internal readonly Document _doc;
		internal int _start, _end;
		internal Range(Document doc, int start, int end) { _doc = doc; _start = start; _end = end; }

		public Document Document { get { return _doc; } }
		public int Start { get { return _start; } set { _start = value; } }
		public int End { get { return _end; } set { _end = value; } }
		internal string Raw { get { return _doc.Content.Substring(_start, _end - _start); } }
		public string Text
		{
			get { return _doc.Plain(Raw); }
			set { string raw = _doc.Escape(value ?? ""); _doc.Replace(_start, _end, raw); _end = _start + raw.Length; }
		}
		public Font Font { get; } = new Font();
		public int Bold { get; set; }
		public int Italic { get; set; }
		public ParagraphFormat ParagraphFormat { get; } = new ParagraphFormat();
		public InlineShapes InlineShapes { get { return new InlineShapes(this); } }
		public Characters Characters { get { return new Characters(Text.Length); } }
		public Tables Tables { get { return new Tables(_doc, _start, _end); } }
		/// <summary>The rows of the table around this range's start that the range touches.</summary>
		public Rows Rows
		{
			get
			{
				Tables tables = new Tables(_doc, _start, _start);
				return tables.Count == 0 ? new Rows(_doc, null, 0, 0) : new Rows(_doc, tables.Item(tables.Count).Range, _start, _end);
			}
		}

		public void InsertFile(string FileName, ref object Range, ref object ConfirmConversions, ref object Link, ref object Attachment) { InsertFile(FileName); }
		/// <summary>The file's content (an HTML file's body) takes the place of the range.</summary>
		public void InsertFile(string FileName, object Range = null, object ConfirmConversions = null, object Link = null, object Attachment = null)
		{
			string raw = _doc.InsertableContent(Path.GetFullPath(FileName));
			int at = _start;
			_doc.Replace(_start, _end, raw);
			_start = at;
			_end = at + raw.Length;
			if (this is Selection) _start = _end;
		}

		public Range GoTo(object What = null, object Which = null, object Count = null, object Name = null)
		{
			string pattern = What is WdGoToItem && (WdGoToItem)What == WdGoToItem.wdGoToTable ? @"<table\b" : @"<p\b|<tr\b|<br\b|\\par\b";
			MatchCollection found = Regex.Matches(_doc.Content.Substring(0, _doc.StoryEnd), pattern, Opt);
			int at = found.Count == 0 ? _doc.StoryEnd : Which is WdGoToDirection && (WdGoToDirection)Which == WdGoToDirection.wdGoToFirst ? found[0].Index : found[found.Count - 1].Index;
			return _doc.Anchor(at, at);
		}

		/// <summary>Only the whole story is known as a unit: the range moves or stretches to the end of the text.</summary>
		public int EndOf(object Unit = null, object Extend = null)
		{
			int old = _end;
			_end = _doc.StoryEnd;
			if (!(Extend is WdMovementType && (WdMovementType)Extend == WdMovementType.wdExtend)) _start = _end;
			return _end - old;
		}

		public int Delete(object Unit = null, object Count = null)
		{
			int length = _end - _start;
			_doc.Replace(_start, _end, "");
			_end = _start;
			return length;
		}
	}

	public class Selection : Range
	{
		internal Selection(Document doc) : base(doc, 0, 0) { doc.Track(this); }
		public Range Range { get { return this; } }
		public Find Find { get { return new Find(this); } }
		public Fields Fields { get { return _doc.Fields; } }
		public Bookmarks Bookmarks { get { return _doc.Bookmarks; } }
		public void InsertBreak(object Type = null)
		{
			string raw = _doc.Format == Document.Kind.Html ? "<br clear=all style='page-break-before:always'>" : _doc.Format == Document.Kind.Rtf ? @"\page " : "\f";
			int at = _start;
			_doc.Replace(_start, _end, raw);
			_start = _end = at + raw.Length;
		}
	}

	public class Replacement { public string Text { get; set; } public void ClearFormatting() { } }

	public class Find
	{
		private readonly Range _range;
		internal Find(Range range) { _range = range; }
		public string Text { get; set; }
		public Replacement Replacement { get; } = new Replacement();
		public bool Forward { get; set; } = true;
		public WdFindWrap Wrap { get; set; }
		public bool Format { get; set; }
		public bool MatchCase { get; set; }
		public bool MatchWholeWord { get; set; }
		public bool MatchWildcards { get; set; }
		public bool MatchSoundsLike { get; set; }
		public bool MatchAllWordForms { get; set; }
		public void ClearFormatting() { }

		public bool Execute(ref object FindText, ref object MatchCase, ref object MatchWholeWord, ref object MatchWildcards, ref object MatchSoundsLike,
		                    ref object MatchAllWordForms, ref object Forward, ref object Wrap, ref object Format, ref object ReplaceWith,
		                    ref object Replace, ref object MatchKashida, ref object MatchDiacritics, ref object MatchAlefHamza, ref object MatchControl)
		{
			return Execute(FindText, Replace: Replace);
		}

		/// <summary>Finds the text in the document from the range on (wrapping if asked); replaces every match for wdReplaceAll.</summary>
		public bool Execute(object FindText = null, object MatchCase = null, object MatchWholeWord = null, object MatchWildcards = null, object MatchSoundsLike = null,
		                    object MatchAllWordForms = null, object Forward = null, object Wrap = null, object Format = null, object ReplaceWith = null,
		                    object Replace = null, object MatchKashida = null, object MatchDiacritics = null, object MatchAlefHamza = null, object MatchControl = null)
		{
			Document doc = _range._doc;
			string pattern = Regex.Escape(doc.Escape(FindText as string ?? Text));
			if (this.MatchWholeWord) pattern = @"(?<!\w)" + pattern + @"(?!\w)";
			Regex regex = new Regex(pattern, this.MatchCase ? RegexOptions.None : RegexOptions.IgnoreCase);
			bool all = Replace is WdReplace && (WdReplace)Replace == WdReplace.wdReplaceAll;
			int from = all ? _range._start : _range._end;
			List<Match> found = new List<Match>();
			foreach (Match m in regex.Matches(doc.Content)) if (m.Index >= from) found.Add(m);
			if (found.Count == 0 && this.Wrap == WdFindWrap.wdFindContinue) foreach (Match m in regex.Matches(doc.Content)) found.Add(m);
			if (found.Count == 0) return false;
			if (!all) { _range._start = found[0].Index; _range._end = found[0].Index + found[0].Length; return true; }
			string with = doc.Escape((ReplaceWith as string) ?? Replacement.Text ?? "");
			for (int i = found.Count - 1; i >= 0; i--) doc.Replace(found[i].Index, found[i].Index + found[i].Length, with);
			return true;
		}
	}

	public class Fields : IEnumerable
	{
		private readonly Document _doc;
		internal Fields(Document doc) { _doc = doc; }
		private List<Field> List() { List<Field> list = new List<Field>(); foreach (Match m in _doc.FieldMatches()) list.Add(new Field(_doc, m)); return list; }
		public int Count { get { return List().Count; } }
		public IEnumerator GetEnumerator() { return List().GetEnumerator(); }

		/// <summary>Puts a field in place of the range; a merge field gets the code "MERGEFIELD text".</summary>
		public Field Add(Range Range, ref object Type, ref object Text, ref object PreserveFormatting)
		{
			string code = (Type is WdFieldType && (WdFieldType)Type == WdFieldType.wdFieldMergeField ? "MERGEFIELD " : "") + Text;
			int at = Range._start;
			_doc.Replace(Range._start, Range._end, _doc.FieldMarkup(code));
			return List().Find(f => f.Whole._start == at);
		}
	}

	public class Field
	{
		private readonly Document _doc;
		internal readonly Range Whole;
		private readonly Range _code;
		internal Field(Document doc, Match m)
		{
			_doc = doc;
			Whole = doc.Anchor(m.Index, m.Index + m.Length);
			_code = doc.Anchor(m.Groups["code"].Index, m.Groups["code"].Index + m.Groups["code"].Length);
			Result = doc.Anchor(m.Groups["result"].Index, m.Groups["result"].Index + m.Groups["result"].Length);
		}
		public Range Code { get { return _code; } }
		public Range Result { get; set; }
		public bool ShowCodes { get; set; }
		public WdFieldType Type
		{
			get { return _code.Text.Trim().StartsWith("MERGEFIELD", StringComparison.OrdinalIgnoreCase) ? WdFieldType.wdFieldMergeField : WdFieldType.wdFieldEmpty; }
		}
		/// <summary>Leaves the result in the text and drops the field around it.</summary>
		public void Unlink() { _doc.Replace(Whole._start, Whole._end, Result.Raw); }
		public void Delete() { _doc.Replace(Whole._start, Whole._end, ""); }
	}

	public class Bookmarks : IEnumerable
	{
		private readonly Document _doc;
		internal Bookmarks(Document doc) { _doc = doc; }
		public WdBookmarkSortBy DefaultSorting { get; set; }
		public bool ShowHidden { get; set; }
		private Match Find(string name)
		{
			foreach (Match m in _doc.BookmarkMatches()) if (string.Equals(m.Groups["name"].Value, name, StringComparison.OrdinalIgnoreCase)) return m;
			return null;
		}
		public bool Exists(string Name) { return Find(Name) != null; }
		public Bookmark Item(ref object Index) { return Item(Index); }
		public Bookmark Item(object Index)
		{
			Match m = Index is int ? new List<Match>(_doc.BookmarkMatches())[(int)Index - 1] : Find((string)Index);
			if (m == null) throw new System.Runtime.InteropServices.COMException("The bookmark does not exist: " + Index);
			return new Bookmark(m.Groups["name"].Value, _doc.Anchor(m.Groups["inner"].Index, m.Groups["inner"].Index + m.Groups["inner"].Length));
		}
		public int Count { get { return new List<Match>(_doc.BookmarkMatches()).Count; } }
		public IEnumerator GetEnumerator() { List<Bookmark> list = new List<Bookmark>(); for (int i = 1; i <= Count; i++) list.Add(Item(i)); return list.GetEnumerator(); }

		/// <summary>Marks the range with the name; a bookmark of that name elsewhere is moved.</summary>
		public Bookmark Add(string Name, ref object Range)
		{
			Range range = (Range)Range;
			Match old = Find(Name);
			if (old != null) _doc.Replace(old.Index, old.Index + old.Length, old.Groups["inner"].Value);
			int start = range._start, end = range._end;
			_doc.Replace(end, end, _doc.BookmarkEnd(Name));
			_doc.Replace(start, start, _doc.BookmarkStart(Name));
			return Item(Name);
		}
	}

	public class Bookmark
	{
		internal Bookmark(string name, Range range) { Name = name; Range = range; }
		public string Name { get; private set; }
		public Range Range { get; private set; }
		public int Start { get { return Range.Start; } set { Range.Start = value; } }
		public int End { get { return Range.End; } set { Range.End = value; } }
	}

	public class Font
	{
		public float Size { get; set; }
		public Borders Borders { get; } = new Borders();
	}
	public class Border { public WdLineStyle LineStyle { get; set; } }
	public class Borders
	{
		private readonly Dictionary<WdBorderType, Border> _borders = new Dictionary<WdBorderType, Border>();
		public WdLineStyle OutsideLineStyle { get; set; }
		public WdColor OutsideColor { get; set; }
		public Border Item(WdBorderType Index) { Border b; if (!_borders.TryGetValue(Index, out b)) _borders[Index] = b = new Border(); return b; }
	}
	public class ParagraphFormat { public WdParagraphAlignment Alignment { get; set; } }
	public class Characters { internal Characters(int count) { Count = count; } public int Count { get; private set; } }

	public class InlineShapes
	{
		private readonly Range _range;
		internal InlineShapes(Range range) { _range = range; }
		/// <summary>The picture goes into the text itself: an HTML data image or an RTF \pict.</summary>
		public void AddPicture(string FileName, ref object LinkToFile, ref object SaveWithDocument, ref object Range)
		{
			byte[] data = File.ReadAllBytes(FileName);
			string raw = _range._doc.Format == Document.Kind.Rtf
				? @"{\pict\pngblip " + BitConverter.ToString(data).Replace("-", "") + "}"
				: "<img src=\"data:image/png;base64," + Convert.ToBase64String(data) + "\">";
			_range._doc.Replace(_range._start, _range._start, raw);
		}
	}
}
