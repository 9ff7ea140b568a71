/*
 * Builds a report element tree from an Xceed grid held in a CGridContext. When evaluated, EGrid
 * sets the page orientation and appends one ColumnElement per visible column, with widths scaled
 * to a fixed total. It then appends row elements: plain data rows when the grid has no groups,
 * otherwise a header text row per group followed depth-first by its subgroups or, at the deepest
 * level, its data rows. ColumnElement fills its title and alignment from its grid column when
 * evaluated with the same kind of context.
 */
using System.Collections.Generic;
using System;
using Xceed.Grid;
using Xceed.Utils.Collections;
using GALRIRIX.ReportLib;
using Attribute = GALRIRIX.ReportLib.Attribute;


namespace GALRIRIX.Common.Reports
{
  /// <summary>
  /// Печать из грида
  /// </summary>
  public class EGrid : GALRIRIX.ReportLib.Element
  {
    public EGrid() : base("grid", ElementKind.Block, "Список объектов из грида")
    {
    }
    [GALRIRIX.ReportLib.Element("orientation", "landscape")]
    internal Attribute orientation;

    /// <summary>
    /// Total width shared out among the visible columns in proportion to their grid widths.
    /// </summary>
    private const double pwidth = 738;

    protected override void _Eval(object context)
    {
      // A null context, or one that is not a CGridContext, leaves the element with no children
      // appended.
      if (context == null)
      {
        return;
      }
      if (context is CGridContext)
      {
        CGridContext gridContext = context as CGridContext;

        orientation.Value = gridContext.isLandscapePage ? "landscape" : "portrait";

        // Columns are appended before any row, so the column descriptions come first among the
        // children.
        AddColumnElements(gridContext.visColumns);

        //сначала мы обрабатываем группы в гриде, если есть
        if (gridContext.grid.Groups.Count > 0)
        {
          //проходим по группам
          foreach (Xceed.Grid.Group group in gridContext.grid.Groups)
          {
            AddGroupElement(group);
          }
        }
        else
        {//если нет, то выводим так
          // Without groups the rows are appended flat, one GridRowElement each, in the order
          // GetSortedDataRows returns them.
          foreach (Xceed.Grid.DataRow r in gridContext.grid.GetSortedDataRows(false))
          {
            this.AppendChild(new Rows.GridRowElement(r));
          }
        }
      }
    }

    /// <summary>
    /// Описание колонок для таблицы
    /// </summary>
    /// <param name="visColumns">Список видимых колонок</param>
    private void AddColumnElements(System.Collections.SortedList visColumns)
    {
      //посчитаем ширину всех видимых колонок
      int tablewidth = 0;
      for (int colIdx = 0; colIdx < visColumns.Count; colIdx++)
      {
        tablewidth += ((Xceed.Grid.Column)visColumns.GetByIndex(colIdx)).Width;
      }

      //пройдемся по колонкам, и добавим описание колонок
      for (int colIdx = 0; colIdx < visColumns.Count; colIdx++)
      {
        Xceed.Grid.Column col = (Xceed.Grid.Column)visColumns.GetByIndex(colIdx);
        // pwidth is a double, so the division is not integer division. For example, widths 100 and
        // 300 give tablewidth 400; then 738*100/400 = 184.5 rounds to even 184, and 553.5 rounds
        // to 554, still totalling 738.
        this.AppendChild(new Columns.ColumnElement(col, Math.Round(
          pwidth * col.Width / tablewidth)));
      }
    }

    /// <summary>
    /// Элемент описания группы
    /// </summary>
    private void AddGroupElement(Xceed.Grid.Group group)
    {
      // Nested groups are indented by 8 non-breaking spaces per level, so level 2 gets 16 and
      // level 0 gets none.
      string title = ((Xceed.Grid.GroupBase)group).Level > 0 ?
        new string('\u00A0', 8 * ((Xceed.Grid.GroupBase)group).Level) : "";
      // Expects the group's first header row to be a GroupManagerRow; otherwise the cast throws.
      title += ((Xceed.Grid.GroupManagerRow)group.HeaderRows[0]).Title;
      this.AppendChild(new Rows.TextRowElement(title));

      // The header is appended before recursing, so output follows the grouping tree depth-first,
      // and only groups without subgroups emit data rows.
      if (((Xceed.Grid.GroupBase)group).Groups.Count > 0)
      {
        //проходим по группам
        foreach (Xceed.Grid.Group group2 in ((Xceed.Grid.GroupBase)group).Groups)
        {
          AddGroupElement(group2);
        }
      }
      else
      {
        //и всем строчкам данных
        foreach (Xceed.Grid.DataRow r in ((Xceed.Grid.GroupBase)group).GetSortedDataRows(false))
        {
          this.AppendChild(new Rows.GridRowElement(r));
        }
      }
    }
  };

  /*внутренние классы для печати*/
  namespace Columns
  {
    /// <summary>
    /// Описание колонок для печати
    /// </summary>
    internal class ColumnElement : GALRIRIX.ReportLib.Element
    {
      public ColumnElement(Xceed.Grid.Column col, double iwidth)
        : base("column", ElementKind.Block, "Описание колонки")
      {
        this.col = col;
        // The width arrives already rounded to a whole number, so ToString yields digits with no
        // fractional part.
        this.width.Value = iwidth.ToString();
      }
      protected Xceed.Grid.Column col;

      /// <summary>
      /// Ширина колонки
      /// </summary>
      [GALRIRIX.ReportLib.Element("width", "40")]
      internal Attribute width;
      /// <summary>
      /// Выравнивание данных
      /// </summary>
      [GALRIRIX.ReportLib.Element("align", "left")]
      internal Attribute align;
      /// <summary>
      /// Заголовок для таблицы
      /// </summary>
      [GALRIRIX.ReportLib.Element("title", "[ЗАГОЛОВОК]")]
      internal Attribute title;

      protected override void _Eval(object context)
      {
        if (context is CGridContext)
        {
          title.Value = col.Title;
          // Any other alignment value leaves align unchanged.
          switch (col.HorizontalAlignment)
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
        }
      }
    }
  }
}
