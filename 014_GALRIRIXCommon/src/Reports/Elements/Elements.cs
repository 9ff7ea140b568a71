/*
 * Report elements that turn a grid row into cells. RowElement, evaluated with a CGridContext,
 * appends one CellElement per visible column in visible-index order. Each cell gets a format type
 * chosen from the column's format string and a text chosen from the cell's value. When a
 * CellElement is evaluated, it sets its type attribute and appends a CellDataElement, which then
 * sets its data attribute to the text.
 */
using System;
using GALRIRIX.ReportLib ;
using Xceed.UI ;
using Xceed.Grid;


namespace GALRIRIX.Common.Reports.Elements
{
	#region Element 'type'
	internal class CellElement: Element
	{
		
		protected string m_attributevalue;
		protected string m_text;
		[ElementAttribute("type", "General") ]
		internal GALRIRIX.ReportLib.Attribute m_typeAttribute;
		public CellElement(string type, string data):base("type",ElementKind.Property,"")
		{
			this.m_attributevalue = type ;
			this.m_text = data ;
		}
		protected override void _Eval(object context)
		{
			this.m_typeAttribute.Value = this.m_attributevalue;
			// The data child is created at evaluation, not in the constructor.
			this.AppendChild (new CellDataElement(this.m_text));
		}
	}
	#endregion

	#region Element 'data'
	internal class CellDataElement: Element
	{
		protected string m_text;
		[ElementAttribute("data", "")]
		internal GALRIRIX.ReportLib.Attribute m_dataAttribute;
		public CellDataElement(string data):base("data",ElementKind.Property,"")
		{
			this.m_text=data;
		}
		protected override void _Eval(object context)
		{
			this.m_dataAttribute.Value = this.m_text;
		}
	}
	#endregion 

	#region Element 'row'

	internal class RowElement: Element
	{
		protected Xceed.Grid.DataRow m_Row;
		[ElementAttribute("is_grouped", "0")]
		internal GALRIRIX.ReportLib.Attribute m_isGroupedAttribute;
		[ElementAttribute("group_header", "[ЗАГОЛОВОК]")]
		internal GALRIRIX.ReportLib.Attribute m_isGroupHeaderAttribute;
		public RowElement(DataRow row):base("row",ElementKind.Property,"Данные строки" )
		{
			m_Row = row ;
		}
		/// <summary>
		/// Header row: m_Row stays null, so _Eval adds no cells.
		/// </summary>
		public RowElement(string  header):base("row",ElementKind.Property,"Данные строки" )
		{
			this.m_isGroupedAttribute.Value = "1" ;
			this.m_isGroupHeaderAttribute.Value = header ;
		}
		protected override void _Eval(object context)
		{
			// Any other context adds nothing.
			if (context is GALRIRIX.Common.Reports.CGridContext)
			{
				if (m_Row != null)
				{
					GALRIRIX.Common.Reports.CGridContext pc  = context as GALRIRIX.Common.Reports.CGridContext ;
					for (int i= 0; i< pc.visColumns.Count;i++)
					{
						Column c = (Xceed.Grid.Column) pc.visColumns.GetByIndex(i);
						// The order follows the visible index, but the cell is looked up by the
						// column's own Index.
						Xceed.Grid.Cell cell = ((Xceed.Grid.CellRow) m_Row).Cells[c.Index] ;
						string str ="";
						// General is also kept for null values and for unlisted format strings.
						string type="General" ;
						if (cell.Value != null)
						{
							switch(c.FormatSpecifier)
							{
								case "dd/MM/yyyy HH:mm":
								case "dd/MM/yyyy":
									type = "\"Short Date\"";
									break;
								case  "#,##0.00; ; " :
								case "#,##0.00" :
									type = "0.00" ;
									break;
							}
							if (cell.Value is DateTime)
							{
								DateTime t = (DateTime) cell.Value ;
								// DateTime.MinValue becomes an empty cell; other dates use the
								// short date pattern of the current culture, followed by a space.
								str = t>DateTime.MinValue ? String.Format("{0:d} ", t): "";
							}
							else if (cell.Value is bool)
							{
								// Booleans become fixed yes/no words.
								str = (bool) cell.Value ? "Да": "Нет";
							}
							else if (cell.Value is System.DBNull)
							{
								str = "";
							}
							else
							{
								str = cell.Value.ToString()  ;
							}
						}
						// A null value still gets an empty General cell, so the cells stay lined
						// up with the columns.
						this.AppendChild(new CellElement(type, str));
					}
				}

			}
		}
	}
	#endregion
}
