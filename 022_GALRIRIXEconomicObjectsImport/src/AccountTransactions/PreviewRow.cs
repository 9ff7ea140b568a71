/*
 * Builds one preview row for the account-transaction import from a table row: it decides whether
 * the row becomes an income or an outcome, creates that object, and fills it by running every
 * parser of each selected column over the cell text. The constructor calls ReturnType first, so
 * the item's class is fixed before any parser writes into it. Name and Type then read back from
 * the built item.
 */
using System;
using System.Linq; // For LINQ
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Import.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
  class PreviewRow : PreviewRowBase
  {
    private IAccountTransaction item;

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
        return item.Contact;
      }
    }

    public override string Type
    {
      get
      {
        // Any item that is not an Income, an Outcome included, reports the expense label.
        if (item as global::GALRIRIX.Economic.Objects.AccountTransactions.Income == null)
        {
          return "расход";
        }
        else
        {
          return "доход";
        }
      }
    }

    public PreviewRow(SettingsBase settings, System.Data.DataRow orow, int [] cvmap, int itypecolumn, string note)
    {
      original_row = orow;
      column_values_map = cvmap;
      status = Status.isApproved;

      // Income is the default when no selected column has a type-deciding format or none of them
      // accepts its cell.
      type = ReturnType(orow, settings.columns, cvmap, typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income));
            
      item = Activator.CreateInstance(type) 
        as IAccountTransaction;
      item.Note = note;

      // Each index in cvmap is used both for settings.columns and for the row's cells, so the two
      // must line up.
      foreach (int c_ind in column_values_map) // Только те колонки, которые выбраны
      {
        ColumnFormatBase column = (ColumnFormatBase) settings.columns[c_ind];
        string str = original_row[c_ind].ToString();

        foreach (ICellParser parser in column.Parsers)
          parser.ParseToItem(str, item);
      }
    }

    /// <summary>
    /// Scans the selected columns in cvmap order. An accepting IncomeFormat or OutcomeFormat only
    /// overwrites the result, so the last accepting one wins: with cvmap [1, 3], an accepting
    /// IncomeFormat in column 1 and an accepting OutcomeFormat in column 3 give Outcome.
    /// </summary>
    private Type ReturnType(System.Data.DataRow row, System.Collections.ArrayList columns, int[] columns_parser, Type default_type)
    {
        Type ret_type = default_type;

        foreach (int c_ind in columns_parser) // Только те колонки, которые выбраны
        {
          ColumnFormatBase c_format = columns[c_ind] as ColumnFormatBase;
          string v = row[c_ind].ToString();

          foreach (ICellParser p in c_format.Parsers)
          {
            Objects.Import.AccountTransactions.IncomeFormat inc = p as Objects.Import.AccountTransactions.IncomeFormat;
            if (inc != null)
            {
              if (inc.IsValid(v))
                ret_type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income);
            }
            Objects.Import.AccountTransactions.OutcomeFormat outc = p as Objects.Import.AccountTransactions.OutcomeFormat;
            if (outc != null)
            {
              if (outc.IsValid(v))
                ret_type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Outcome);
            }

            Objects.Import.AccountTransactions.IncomeOutcomeFormat um = p as Objects.Import.AccountTransactions.IncomeOutcomeFormat;
            if (um != null)
            {
                // The first IncomeOutcomeFormat met settles the type at once and ends the scan,
                // whatever came before it or after it.
                if(um.IsOutcome(v))
                    return ret_type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Outcome);
                else
                    return ret_type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income);
            }
          }
        }

        return ret_type;
    }
  }
}
