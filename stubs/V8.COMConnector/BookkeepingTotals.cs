// Stand-in for 1C:Enterprise 7.7 accounting totals (BookkeepingTotals): the balances are the rows of
// the infobase's table "БухИтоги" (Счет, Субконто as "Справочник.X:код", Дата, Сумма: debit
// positive, credit negative); the balance at a date is the sum of the rows up to that date.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Xml;
using V8;

namespace V1CEnterprise
{
    public class BookkeepingTotals
    {
        public const string TableName = "БухИтоги";

        private readonly InfoBase infoBase;
        private string subcontoKind;
        private double balance;
        private readonly List<KeyValuePair<string, double>> subcontoBalances = new List<KeyValuePair<string, double>>();
        private int position = -1;

        internal BookkeepingTotals(InfoBase infoBase)
        {
            this.infoBase = infoBase;
        }

        /// <summary>The end of the month of the latest entry (of this month when there is none).</summary>
        internal static DateTime EndOfCalculatedPeriod(InfoBase infoBase)
        {
            DateTime last = infoBase.Rows(TableName).Select(InfoBase.Date).DefaultIfEmpty(DateTime.Today).Max();
            return new DateTime(last.Year, last.Month, 1).AddMonths(1).AddDays(-1);
        }

        /// <summary>The balances are then kept per value of this kind of subconto (a catalog's name).</summary>
        public void UseSubconto(string kind)
        {
            subcontoKind = kind;
        }

        /// <summary>The balances of the account and its subaccounts at the end date; 1 when it has any.</summary>
        public double DoQuery(DateTime start, DateTime end, string account)
        {
            balance = 0;
            subcontoBalances.Clear();
            position = -1;
            string prefix = InfoBase.CatalogPrefix + subcontoKind + ":";
            var sums = new Dictionary<string, double>();
            var order = new List<string>();
            bool found = false;
            foreach (DataRow row in infoBase.Rows(TableName))
            {
                string code = InfoBase.Text(row, "Счет");
                if ((code != account && !code.StartsWith(account + ".")) || InfoBase.Date(row) > end.Date) continue;
                double sum = XmlConvert.ToDouble(InfoBase.Text(row, "Сумма"));
                found = true;
                balance += sum;
                string subconto = InfoBase.Text(row, "Субконто");
                if (subcontoKind == null || !subconto.StartsWith(prefix)) continue;
                string key = subconto.Substring(prefix.Length);
                if (!sums.ContainsKey(key)) { sums[key] = 0; order.Add(key); }
                sums[key] += sum;
            }
            foreach (string key in order) subcontoBalances.Add(new KeyValuePair<string, double>(key, sums[key]));
            return found ? 1.0 : 0.0;
        }

        public void SelectSubconto()
        {
            position = -1;
        }

        public double GetSubconto()
        {
            if (position < subcontoBalances.Count) position++;
            return position < subcontoBalances.Count ? 1.0 : 0.0;
        }

        /// <summary>The catalog item of the current subconto value.</summary>
        public object Subconto()
        {
            DataTable catalog = infoBase.Table(InfoBase.CatalogPrefix + subcontoKind);
            return new Catalog(infoBase, catalog, InfoBase.IndexOf(catalog, "Код", subcontoBalances[position].Key));
        }

        /// <summary>The final debit balance of the current subconto value, or of the account.</summary>
        public double FDB()
        {
            double sum = position >= 0 && position < subcontoBalances.Count ? subcontoBalances[position].Value : balance;
            return Math.Max(sum, 0);
        }
    }
}
