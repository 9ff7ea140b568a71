/*
 * Base for one row of an import preview: it pairs a source DataRow with an approval status and
 * leaves the built item, its type name and its name to subclasses. Status drives the display,
 * giving green text for approved rows, red for rejected rows and light grey otherwise, plus a да,
 * нет or empty approval label. Thirty ValueForColumnN properties expose the row's mapped cells as
 * text.
 */
using System;

using System.Data;
using System.Drawing;

namespace GALRIRIX.Economic.Import
{
	public abstract class PreviewRowBase
	{
		/// <summary>
		/// Thirty matches the ValueForColumn0 to ValueForColumn29 properties below; because the
		/// field is static, one value is shared by every row.
		/// </summary>
		internal static int column_limit = 30;
		public DataRow original_row;
		/// <summary>
		/// Maps a display column to a column of original_row; e.g. if column_values_map[0] is 3,
		/// ValueForColumn0 returns the fourth cell. It needs an entry for every ValueForColumnN
		/// that gets read.
		/// </summary>
		public int[] column_values_map;
		/// <summary>
		/// A new row starts as isUndefined, because that is the enum's zero value.
		/// </summary>
		public Status status;
		/// <summary>
		/// This System.Type field differs only in case from the abstract string Type property
		/// below.
		/// </summary>
		public Type type;
		public abstract IEconomicItem Item
		{
			get;
		}

		public abstract string Type
		{ get; }
		public abstract string Name
		{ get; }

		Color status_foreColor = Color.FromArgb(0, 128, 0);
		Color status_foreColor_isRejected = Color.FromArgb(255, 0, 0);
		Color status_foreColor_isUndefined = Color.FromArgb(222, 222, 222);
		public Color StatusForeColor
		{
			get
			{
				switch (this.status)
				{
					case Status.isApproved: return this.status_foreColor;
					case Status.isRejected: return this.status_foreColor_isRejected;
					default: return this.status_foreColor_isUndefined;
				}
			}
		}

		/// <summary>
		/// Only undefined rows get a fixed background, the same grey as their text; approved and
		/// rejected rows keep the colour the caller passes in.
		/// </summary>
		public Color StatusBackColor(Color baseBackColor)
		{
			if (this.status == Status.isUndefined)
				return this.status_foreColor_isUndefined;
			else
				return baseBackColor;
		}

		public string Approved
		{
			get
			{
				switch (this.status)
				{
					case Status.isApproved: return "да";
					case Status.isRejected: return "нет";
					default: return "";
				}
			}
		}

		/// <summary>
		/// Resolves the mapped source column and converts the cell to text. A DBNull cell gives an
		/// empty string, and an index past the map or past the row throws IndexOutOfRangeException.
		/// </summary>
		string getValue(int icol)
		{
			return this.original_row[this.column_values_map[icol]].ToString();
		}

		/// <summary>
		/// Each property reads one display column; e.g. ValueForColumn2 returns
		/// original_row[column_values_map[2]] as text.
		/// </summary>
		public string ValueForColumn0 { get { return getValue(0); } }
		public string ValueForColumn1 { get { return getValue(1); } }
		public string ValueForColumn2 { get { return getValue(2); } }
		public string ValueForColumn3 { get { return getValue(3); } }
		public string ValueForColumn4 { get { return getValue(4); } }
		public string ValueForColumn5 { get { return getValue(5); } }
		public string ValueForColumn6 { get { return getValue(6); } }
		public string ValueForColumn7 { get { return getValue(7); } }
		public string ValueForColumn8 { get { return getValue(8); } }
		public string ValueForColumn9 { get { return getValue(9); } }
		public string ValueForColumn10 { get { return getValue(10); } }
		public string ValueForColumn11 { get { return getValue(11); } }
		public string ValueForColumn12 { get { return getValue(12); } }
		public string ValueForColumn13 { get { return getValue(13); } }
		public string ValueForColumn14 { get { return getValue(14); } }
		public string ValueForColumn15 { get { return getValue(15); } }
		public string ValueForColumn16 { get { return getValue(16); } }
		public string ValueForColumn17 { get { return getValue(17); } }
		public string ValueForColumn18 { get { return getValue(18); } }
		public string ValueForColumn19 { get { return getValue(19); } }
		public string ValueForColumn20 { get { return getValue(20); } }
		public string ValueForColumn21 { get { return getValue(21); } }
		public string ValueForColumn22 { get { return getValue(22); } }
		public string ValueForColumn23 { get { return getValue(23); } }
		public string ValueForColumn24 { get { return getValue(24); } }
		public string ValueForColumn25 { get { return getValue(25); } }
		public string ValueForColumn26 { get { return getValue(26); } }
		public string ValueForColumn27 { get { return getValue(27); } }
		public string ValueForColumn28 { get { return getValue(28); } }
		public string ValueForColumn29 { get { return getValue(29); } }

		public enum Status { isUndefined, isApproved, isRejected }

	}
}
