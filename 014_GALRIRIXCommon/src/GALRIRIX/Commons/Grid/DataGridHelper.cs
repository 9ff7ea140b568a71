/*
 * Builds read-only table and column styles for a WinForms DataGrid. AddStyle makes a table style
 * for one mapping name, attaches it to the grid and returns it. Callers then pass that style to
 * AddBoolColumn or AddTextColumn, which append column styles in the order they are called. Text
 * columns take their format string and alignment from the Types value.
 */
using System.Windows.Forms;

namespace GALRIRIX.Commons.Grid
{
	/// <summary>
	/// Помошник для работы с DataGrid.
	/// </summary>
	public sealed class DataGridHelper
	{
		public enum Types
		{
			STRING,
			DATE,
			DOUBLE,
			INT,
			LONG
		}

		private DataGridHelper()
		{
		}

		public static DataGridTableStyle AddStyle(DataGrid ctlGrid, string mappingName)
		{
			DataGridTableStyle style = new DataGridTableStyle();
			// The style is used only for a source table whose name equals this mapping name.
			style.MappingName = mappingName;
			style.DataGrid = ctlGrid;
			style.ReadOnly = true;
			ctlGrid.TableStyles.Add(style);
			return style;
		}

		public static FullRowSelectionBoolColumn AddBoolColumn(DataGridTableStyle style, string name, string mappingName, int width, object trueValue, object falseValue)
		{
			FullRowSelectionBoolColumn colStyle = new FullRowSelectionBoolColumn();
			colStyle.TrueValue = trueValue;
			colStyle.FalseValue = falseValue;

			colStyle.HeaderText = name;
			colStyle.MappingName = mappingName;
			// An empty NullText shows null values as blank cells.
			colStyle.NullText = "";
			colStyle.Width = width;
			colStyle.ReadOnly = true;

			style.GridColumnStyles.Add(colStyle);
			return colStyle;
		}

		public static FullRowSelectionTextColumn AddTextColumn(DataGridTableStyle style, string name, string mappingName, int width, Types type)
		{
			FullRowSelectionTextColumn colStyle = new FullRowSelectionTextColumn();
			string format=  "";
			HorizontalAlignment colAlignment = HorizontalAlignment.Left;
			// Format and alignment are chosen only for a visible width, so a width of 0 with
			// DOUBLE still gets Format "" and Left alignment.
			if (width > 0)
			{
				switch(type)
				{
					case Types.DATE:
						format = "d";
						colAlignment = HorizontalAlignment.Center;
						break;
					case Types.DOUBLE:
						format = "n";
						colAlignment = HorizontalAlignment.Right;
						break;
					case Types.INT:
						// INT uses "g" while LONG uses "d". Both columns are right aligned.
						format = "g";
						colAlignment = HorizontalAlignment.Right;
						break;
					case Types.LONG:
						format = "d";
						colAlignment = HorizontalAlignment.Right;
						break;
					case Types.STRING:
						colAlignment = HorizontalAlignment.Left;
						break;
				}
			}

			colStyle.Format = format;
			colStyle.FormatInfo = null;
			colStyle.Alignment = colAlignment;
			colStyle.HeaderText = name;
			colStyle.MappingName = mappingName;
			colStyle.NullText = "";
			colStyle.Width = width;
			colStyle.ReadOnly = true;

			style.GridColumnStyles.Add(colStyle);
			return colStyle;
		}
	}
}
