/*
 * Holds the settings for one report row: its text, font, int bold and italic values, alignment,
 * whether to draw a line, an optional bitmap and whether to merge all cells. Each property is a
 * plain get/set pair with no checks, so callers can change any value after construction.
 */
using System.Drawing;

namespace GALRIRIX.ReportLib
{
	public class CellRow
	{
		private Font font;
		private int bold;
		private int italic;
		private string text;
		private ContentAlignment alignment;
		private bool drawLine;
		/// <summary>
		/// Stays null unless FileLogo is set, because the constructor takes no bitmap.
		/// </summary>
		private Bitmap fLogo;
		private bool mergeCell;

		public Font FontItem
		{
			get { return font; }
			set { font = value; }
		}

		public int BoldTextItem
		{
			get { return bold; }
			set { bold = value; }
		}

		public int ItalicTextItem
		{
			get { return italic; }
			set { italic = value; }
		}

		public string TextItem
		{
			get { return text; }
			set { text = value; }
		}

		public ContentAlignment Alignment
		{
			get { return alignment; }
			set { alignment = value; }
		}

		public bool DrawingLine
		{
			get { return drawLine; }
			set { drawLine = value; }
		}

		public Bitmap FileLogo
		{
			get { return this.fLogo; }
			set { this.fLogo = value; }
		}

		public bool MergeAllCells
		{
			get { return mergeCell; }
			set { this.mergeCell = value; }
		}

		public CellRow(string text, Font font, int bold, int italic, ContentAlignment align, bool drawingLine, bool mergeCell)  
		{
			TextItem = text;
			FontItem = font;
			BoldTextItem  = bold;
			ItalicTextItem= italic;
			Alignment = align;
			DrawingLine = drawingLine;
			MergeAllCells = mergeCell;
		}
	}
}
