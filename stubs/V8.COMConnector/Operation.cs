// Stand-in for 1C:Enterprise 7.7 accounting operations (Операция): the entries are the rows of the
// infobase's table "Проводки" (Операция: the operation's number, Дата, Содержание, Дебет and Кредит:
// account codes, Сумма); an operation is the entries of one number, in file order.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using V8;

namespace V1CEnterprise
{
    public class Operation
    {
        public const string TableName = "Проводки";

        private readonly InfoBase infoBase;
        private List<DataRow[]> operations = new List<DataRow[]>();
        private int operation = -1;
        private DataRow[] entries = new DataRow[0];
        private int entry = -1;

        internal Operation(InfoBase infoBase)
        {
            this.infoBase = infoBase;
        }

        /// <summary>Selects the operations dated within the period; 1 when there are any.</summary>
        public double SelectOpers(DateTime start, DateTime end)
        {
            operations = infoBase.Rows(TableName).Where(r => InfoBase.Date(r) >= start.Date && InfoBase.Date(r) <= end.Date)
                .GroupBy(r => InfoBase.Text(r, "Операция")).Select(g => g.ToArray()).ToList();
            operation = -1;
            entries = new DataRow[0];
            return operations.Count > 0 ? 1.0 : 0.0;
        }

        public double GetOper()
        {
            if (operation < operations.Count) operation++;
            entries = new DataRow[0];
            entry = -1;
            return operation < operations.Count ? 1.0 : 0.0;
        }

        public double SelectEntries()
        {
            entries = operations[operation];
            entry = -1;
            return entries.Length > 0 ? 1.0 : 0.0;
        }

        public double GetEntry()
        {
            if (entry < entries.Length) entry++;
            return entry < entries.Length ? 1.0 : 0.0;
        }

        public DateTime OperDate
        {
            get { return InfoBase.Date(operations[operation][0]); }
        }

        public double Sum
        {
            get { return XmlConvert.ToDouble(InfoBase.Text(entries[entry], "Сумма")); }
        }

        public string Description
        {
            get { return InfoBase.Text(entries[entry], "Содержание"); }
        }

        public EntrySide Debit
        {
            get { return new EntrySide(InfoBase.Text(entries[entry], "Дебет")); }
        }

        public EntrySide Credit
        {
            get { return new EntrySide(InfoBase.Text(entries[entry], "Кредит")); }
        }
    }

    /// <summary>The debit or credit side of an entry: its account of the chart.</summary>
    public class EntrySide
    {
        private readonly ChartAccount account;

        internal EntrySide(string code)
        {
            account = new ChartAccount(code);
        }

        public ChartAccount Account
        {
            get { return account; }
        }
    }

    public class ChartAccount
    {
        private readonly string code;

        internal ChartAccount(string code)
        {
            this.code = code;
        }

        public string Code
        {
            get { return code; }
        }
    }
}
