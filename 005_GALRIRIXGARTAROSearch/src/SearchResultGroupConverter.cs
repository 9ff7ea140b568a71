/*
 * Maps SearchResultGroup values to lowercase text keys and back. The two switches use the same
 * keys, so each listed group round-trips, including Finanalyze with its key spelled "finanalize".
 * Any group without a case here, such as Documents, becomes "all" and converts back to All, so it
 * does not round-trip.
 */
using System;

namespace GALRIRIX.GARTARO.Search
{
    public static class SearchResultGroupConverter
    {
        /// <summary>
        /// Конвертирует перечисление в строковое представление
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        public static string EnumToString(SearchResultGroup group)
        {
            switch (group)
            {
                case SearchResultGroup.Contacts: return "contact";
                case SearchResultGroup.Manager: return "manager";
                case SearchResultGroup.Action: return "action";
                case SearchResultGroup.Procedure: return "procedure";
                case SearchResultGroup.MailIn: return "mailin";
                case SearchResultGroup.MailOut: return "mailout";
                case SearchResultGroup.Item: return "item";
                case SearchResultGroup.DocTemplate: return "doctemplate";
                case SearchResultGroup.Registry: return "registry";
                case SearchResultGroup.CurrRegistry: return "currregistry";
                case SearchResultGroup.Finanalyze: return "finanalize";
                case SearchResultGroup.Agreement: return "agreement";
                case SearchResultGroup.Order: return "order";
                case SearchResultGroup.OtherDoc: return "otherdoc";
                case SearchResultGroup.Account: return "account";
                case SearchResultGroup.Transaction: return "transaction";
                case SearchResultGroup.Transfer: return "transfer";
                case SearchResultGroup.Assembly: return "assembly";
                case SearchResultGroup.Analytics: return "analytics";
                // Every unlisted value, All included, maps to "all".
                default: return "all";
            }
        }

        /// <summary>
        /// Конвертирует строку в перечисление
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static SearchResultGroup StringToEnum(string value)
        {
            // Matching ignores case, so "Contact" and "CONTACT" both give Contacts. A null value
            // throws here. Any unknown string becomes All, which means no group filter in
            // FileSearcher.
            switch (value.ToLower())
            {
                case "contact": return SearchResultGroup.Contacts;
                case "manager": return SearchResultGroup.Manager;
                case "action": return SearchResultGroup.Action;
                case "procedure": return SearchResultGroup.Procedure;
                case "mailin": return SearchResultGroup.MailIn;
                case "mailout": return SearchResultGroup.MailOut;
                case "item": return SearchResultGroup.Item;
                case "doctemplate": return SearchResultGroup.DocTemplate;
                case "registry": return SearchResultGroup.Registry;
                case "currregistry": return SearchResultGroup.CurrRegistry;
                case "finanalize": return SearchResultGroup.Finanalyze;
                case "agreement": return SearchResultGroup.Agreement;
                case "order": return SearchResultGroup.Order;
                case "otherdoc": return SearchResultGroup.OtherDoc;
                case "account": return SearchResultGroup.Account;
                case "transaction": return SearchResultGroup.Transaction;
                case "transfer": return SearchResultGroup.Transfer;
                case "assembly": return SearchResultGroup.Assembly;
                case "analytics": return SearchResultGroup.Analytics;
                default: return SearchResultGroup.All;
            }
        }
    }
}
