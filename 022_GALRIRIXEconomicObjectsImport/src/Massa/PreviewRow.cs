/*
 * Builds one preview row for the massa import: every row uses the class stored in
 * ColumnFormat.TypeMassa, not one chosen per row, and each selected column's parsers fill the item
 * from the cell text. Type derives a label from which marker interface that class implements.
 */
using System;
using System.Linq; // For LINQ
using System.Data;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa {

class PreviewRow : PreviewRowBase
{
  private IMassa item;

  public override IEconomicItem Item
  {
    get
    {
      return item;
    }
  }

  public override string Name
  {
    get
    {
      return item.Name;
    }
  }

  public override string Type
  {
    get {
         // The checks run in this order, so a class implementing several of these interfaces gets
         // the first matching label, and one implementing none gives an empty string.
         Type[] _type = item.GetType().GetInterfaces();

        if (_type.Contains(typeof(IMassaObject)))
            return "объект км";

        if (_type.Contains(typeof(IMassaCash)))
            return "денежные средства";

        if (_type.Contains(typeof(IMassaNDS)))
            return "НДС";

        if (_type.Contains(typeof(IMassaDeptorsDebt)))
            return "Дебиторская задолженность";

        return string.Empty;
     }
  }

  public PreviewRow(SettingsBase settings, DataRow orow, int [] cvmap, int itypecolumn, string note)
  {
    original_row = orow;
    column_values_map = cvmap;
    status = Status.isApproved;

    // The class needs a public parameterless constructor; if it does not implement IMassa the as
    // cast yields null and the Note assignment below throws NullReferenceException.
    type = ColumnFormat.TypeMassa;

    item = Activator.CreateInstance(type) 
      as IMassa;
    item.Note = note;

    foreach (int c_ind in column_values_map) // Только те колонки, которые выбраны
    {
      ColumnFormatBase column = (ColumnFormatBase) settings.columns[c_ind];
      string str = original_row[c_ind].ToString();

      foreach (ICellParser parser in column.Parsers)
        parser.ParseToItem(str, item);
    }
  }
} // class PreviewRow

} // namespace Massa
