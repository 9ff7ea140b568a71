// Stand-in for Word's tables (Microsoft.Office.Interop.Word; also built as the older namespace
// "Word"): the HTML tables of a Document's text, their rows and cells. RTF and plain-text
// documents have none here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;

#if OLD_NAMESPACE
namespace Word
#else
namespace Microsoft.Office.Interop.Word
#endif
{
	public class Tables : IEnumerable
	{
		private const RegexOptions Opt = RegexOptions.Singleline | RegexOptions.IgnoreCase;
		private readonly Document _doc;
		private readonly List<Table> _tables = new List<Table>();
		/// <summary>The tables that overlap [from, to], or hold from.</summary>
		internal Tables(Document doc, int from, int to)
		{
			_doc = doc;
			if (doc.Format != Document.Kind.Html) return;
			foreach (Match m in Regex.Matches(doc.Content, @"<table\b.*?</table>", Opt))
				if (m.Index <= to && m.Index + m.Length >= from) _tables.Add(new Table(doc.Anchor(m.Index, m.Index + m.Length)));
		}
		public int Count { get { return _tables.Count; } }
		public Table Item(int Index) { return _tables[Index - 1]; }
		public IEnumerator GetEnumerator() { return _tables.GetEnumerator(); }

		/// <summary>An empty bordered table in place of the range.</summary>
		public Table Add(Range Range, int NumRows, int NumColumns, ref object DefaultTableBehavior, ref object AutoFitBehavior)
		{
			System.Text.StringBuilder html = new System.Text.StringBuilder("<table border=1 cellspacing=0 cellpadding=0>");
			for (int r = 0; r < NumRows; r++)
			{
				html.Append("<tr>");
				for (int c = 0; c < NumColumns; c++) html.Append("<td></td>");
				html.Append("</tr>");
			}
			html.Append("</table>");
			int at = Range._start;
			_doc.Replace(Range._start, Range._end, html.ToString());
			Range._end = at + html.Length;
			Table table = new Table(_doc.Anchor(at, at + html.Length));
			_tables.Add(table);
			return table;
		}
	}

	public class Table
	{
		internal Table(Range range) { Range = range; }
		public Range Range { get; private set; }
		public Rows Rows { get { return new Rows(Range._doc, Range, Range._start, Range._end); } }
		public Cell Cell(int Row, int Column) { return Rows.Item(Row).Cells.Item(Column); }
	}

	public class Rows : IEnumerable
	{
		private const RegexOptions Opt = RegexOptions.Singleline | RegexOptions.IgnoreCase;
		private readonly Document _doc;
		private readonly Range _table;
		private readonly List<Row> _rows = new List<Row>();
		internal Rows(Document doc, Range table, int from, int to)
		{
			_doc = doc;
			_table = table;
			if (table == null) return;
			int index = 0;
			foreach (Match m in Regex.Matches(table.Raw, @"<tr\b.*?</tr>", Opt))
			{
				int start = table._start + m.Index;
				index++;
				if (start <= to && start + m.Length >= from) _rows.Add(new Row(doc, doc.Anchor(start, start + m.Length), index));
			}
		}
		public int Count { get { return _rows.Count; } }
		public Row Item(int Index) { return _rows[Index - 1]; }
		public IEnumerator GetEnumerator() { return _rows.GetEnumerator(); }

		/// <summary>A new row at the end of the table, shaped like its last row, with empty cells.</summary>
		public Row Add(ref object BeforeRow)
		{
			MatchCollection all = Regex.Matches(_table.Raw, @"<tr\b.*?</tr>", Opt);
			Match last = all[all.Count - 1];
			string row = Regex.Replace(last.Value, @"(<t[dh]\b[^>]*>).*?(</t[dh]>)", "$1$2", Opt);
			int at = _table._start + last.Index + last.Length;
			_doc.Replace(at, at, row);
			Row added = new Row(_doc, _doc.Anchor(at, at + row.Length), all.Count + 1);
			_rows.Add(added);
			return added;
		}
	}

	public class Row
	{
		private readonly Document _doc;
		internal Row(Document doc, Range range, int index) { _doc = doc; Range = range; Index = index; }
		public Range Range { get; private set; }
		public int Index { get; private set; }
		public Cells Cells { get { return new Cells(_doc, Range, Index); } }
		public void Delete() { _doc.Replace(Range._start, Range._end, ""); }
	}

	public class Cells : IEnumerable
	{
		private readonly List<Cell> _cells = new List<Cell>();
		internal Cells(Document doc, Range row, int rowIndex)
		{
			int column = 0;
			foreach (Match m in Regex.Matches(row.Raw, @"(<t[dh]\b[^>]*>)(.*?)</t[dh]>", RegexOptions.Singleline | RegexOptions.IgnoreCase))
			{
				int start = row._start + m.Index, inner = row._start + m.Groups[2].Index;
				_cells.Add(new Cell(doc, doc.Anchor(start, start + m.Length), doc.Anchor(inner, inner + m.Groups[2].Length), rowIndex, ++column));
			}
		}
		public int Count { get { return _cells.Count; } }
		public Cell Item(int Index) { return _cells[Index - 1]; }
		public IEnumerator GetEnumerator() { return _cells.GetEnumerator(); }
	}

	public class Cell
	{
		private readonly Document _doc;
		private readonly Range _whole;
		internal Cell(Document doc, Range whole, Range inner, int row, int column) { _doc = doc; _whole = whole; Range = inner; RowIndex = row; ColumnIndex = column; }
		public Range Range { get; private set; }
		public int RowIndex { get; private set; }
		public int ColumnIndex { get; private set; }
		public float TopPadding { get; set; }
		public float BottomPadding { get; set; }
		public Borders Borders { get; } = new Borders();

		/// <summary>Joins the cells of this row from here to MergeTo into this one (colspan).</summary>
		public void Merge(Cell MergeTo)
		{
			int span = MergeTo.ColumnIndex - ColumnIndex;
			if (MergeTo.RowIndex != RowIndex || span <= 0) return;
			_doc.Replace(_whole._end, MergeTo._whole._end, "");
			int open = _doc.Content.IndexOf('>', _whole._start);
			_doc.Replace(open, open, " colspan=" + (span + 1));
		}
	}
}
