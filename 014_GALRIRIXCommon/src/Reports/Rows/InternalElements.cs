/*
 * Row and cell elements that EGrid appends for a grid report. RowElementBase gives every row the
 * element name "row" and the shared nowrap and align attributes. TextRowElement carries a fixed
 * line of text, such as a group title. GridRowElement, when evaluated with a CGridContext, appends
 * one CellElement per visible column, and each CellElement then copies its grid cell's alignment
 * and value into its attributes.
 */
using GALRIRIX.ReportLib;
using System;
using Attribute = GALRIRIX.ReportLib.Attribute;

namespace GALRIRIX.Common.Reports.Rows
{
  //базовый класс для элементов строк
  internal abstract class RowElementBase : Element
  {
    public RowElementBase() : base("row", ElementKind.Block, "Строка") { }
    /// <summary>
    /// Переносить строку
    /// </summary>
    [GALRIRIX.ReportLib.Element("nowrap", "false")]
    internal Attribute nowrap;
    /// <summary>
    /// Выравнивание строки
    /// </summary>
    [GALRIRIX.ReportLib.Element("align", "left")]
    internal Attribute align;
  }

  /// <summary>
  /// Для свободного текста
  /// </summary>
  internal class TextRowElement : RowElementBase
  {
    public TextRowElement(string text)
    {
      // The text is fixed at construction; _Eval only sets layout attributes.
      this.text.Value = text;
    }

    [GALRIRIX.ReportLib.Element("text", "текст")]
    internal Attribute text;

    protected override void _Eval(object context)
    {
      // Set regardless of context, even when it is null, so text rows never wrap and are always
      // aligned left.
      nowrap.Value = "true";
      align.Value = "left";
    }
  }

  /// <summary>
  /// Для строк грида
  /// </summary>
  internal class GridRowElement : RowElementBase
  {
    public GridRowElement(Xceed.Grid.DataRow dataRow)
    {//этот конструктор только для строк грида
      this.dataRow = dataRow;
    }
    /// <summary>
    /// Строка из грида
    /// </summary>
    protected Xceed.Grid.DataRow dataRow;

    protected override void _Eval(object context)
    {
      if (context is CGridContext)
      {//заполним элементы ячеек
        this.align.Value = "left";
        this.nowrap.Value = "true";

        CGridContext gridContext = context as CGridContext;
        // Walks the same visible-column list that EGrid uses for its column elements, so the i-th
        // cell lines up with the i-th column description.
        for (int cellidx = 0; cellidx < gridContext.visColumns.Count; cellidx++)
        {
          Xceed.Grid.Column col = (Xceed.Grid.Column)gridContext.visColumns.GetByIndex(cellidx);
          // Cells are looked up by the column's field name, not by their position in the row.
          Xceed.Grid.DataCell cell = dataRow.Cells[col.FieldName] as Xceed.Grid.DataCell;
          this.AppendChild(new Cells.CellElement(cell));
        }
      }
    }
  }

  /*элементы ячеек*/
  namespace Cells
  {
    /// <summary>
    /// Элемент для ячейки в строке
    /// </summary>
    internal class CellElement : GALRIRIX.ReportLib.Element
    {
      public CellElement(Xceed.Grid.DataCell dataCell)
        : base("cell", ElementKind.Self, "Ячейка в строке")
      {
        this.dataCell = dataCell;
      }

      /// <summary>
      /// Ячейка из грида
      /// </summary>
      protected Xceed.Grid.DataCell dataCell;

      /// <summary>
      /// Расположение текста в ячейке
      /// </summary>
      [GALRIRIX.ReportLib.Element("align", "left")]
      internal Attribute align;
      /// <summary>
      /// Текст ячейки
      /// </summary>
      [GALRIRIX.ReportLib.Element("text", "[ТЕКСТ]")]
      internal Attribute text;

      protected override void _Eval(object context)
      {
        if (context is CGridContext)
        {
          // Alignments other than Left, Center and Right leave align as it was.
          switch (dataCell.HorizontalAlignment)
          {
            case Xceed.Grid.HorizontalAlignment.Left:
              this.align.Value = "left";
              break;
            case Xceed.Grid.HorizontalAlignment.Center:
              this.align.Value = "center";
              break;
            case Xceed.Grid.HorizontalAlignment.Right:
              this.align.Value = "right";
              break;
          }
          object val = dataCell.GetValue();
          // A null value prints as an empty string; DBNull is not null here, but its ToString also
          // returns an empty string.
          if (val == null)
          {
            text.Value = "";
          }
          else
          {
            text.Value = dataCell.GetValue().ToString();
          }
        }
      }
    }
  }
}
