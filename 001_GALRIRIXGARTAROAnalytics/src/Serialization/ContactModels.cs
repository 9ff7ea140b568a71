/*
 * Plain data classes that JavaScriptSerializer fills from the registry service's JSON. Public
 * field names stand for the JSON keys, so a renamed field stops receiving its value. QueryContacts
 * carries one search page whose total drives ContactAPI's paging. QueryContact wraps the single
 * ContactFull card, and ProbiliContacts holds the list from the INN lookup.
 */
using System.Web.Script.Serialization;
using System.Collections.Generic;
using System.Collections;

namespace GALRIRIX.GARTARO.Analytics.Serialization
{
	public class QueryContacts
	{
		public string query;
		public IList<ContactLite> items;
		public int limit;
		public int offset;
		/// <summary>
		/// Compared with the running offset in ContactAPI.SearchContragents; a total of zero ends
		/// the search after the first page.
		/// </summary>
		public int total;
		/// <summary>
		/// The @ prefix lets the C# keyword params serve as a field name, so it still matches the
		/// params key.
		/// </summary>
		public QueryParams @params;		
	}
	
	public class QueryParams
	{
		public string title;
		public string address;
		public string region;
		public string city;
	}
	
	public class ContactLite
	{
		public string ogrn;
		public string inn;
		public string okpo;
		public string stitle;
		public string title;
		public string fio;
		public string address;
		public string addressf;
		public string date_reg;
		public string region;
		public string id;
	}
	
	public class QueryContact
	{
		public string id;
		public ContactFull item;
	}
	
	public class ContactFull
	{
		#region Детекты
		public string ogrn;
		public string inn;
		public string okpo;
		public string kpp;
		public string stitle;
		public string title;
		public string stitle2;
		public string fio;
		public string head_inn;
		public string date_reg;
		public string address;
		public string addressf;
		public string phone;
		public string fax;
		public string www;
		public string email;
		public string okato;
		/// <summary>
		/// These lists are non-generic, so the serializer fills them with whatever it builds for
		/// each JSON element, and callers must cast each item.
		/// </summary>
		public IList okved;
		/// <summary>
		/// Yearly figures stay strings, so values are kept exactly as sent and any numeric parsing
		/// is left to callers.
		/// </summary>
		public string money2006;
		public string money2007;
		public string money2008;
		public string money2009;
		public string money2010;
		public string money2011;
		public string money2012;
		public string active2006;
		public string active2007;
		public string active2008;
		public string active2009;
		public string active2010;
		public string active2011;
		public string active2012;
		public string profit2006;
		public string profit2007;
		public string profit2008;
		public string profit2009;
		public string profit2010;
		public string profit2011;
		public string profit2012;
		public string credit2008;
		public string credit2009;
		public string credit2010;
		public string credit2011;
		public string credit2012;
		public string debet2008;
		public string debet2009;
		public string debet2010;
		public string debet2011;
		public string debet2012;
		public string stock2008;
		public string stock2009;
		public string stock2010;
		public string stock2011;
		public string stock2012;
		public string main_funds2008;
		public string main_funds2009;
		public string main_funds2010;
		public string main_funds2011;
		public string main_funds2012;
		public string active_total2008;
		public string active_total2009;
		public string active_total2010;
		public string active_total2011;
		public string active_total2012;
		public string okfs;
		public string okopf;
		public string okogu;
		public string post;
		public string region;
		public string branch;
		public IList liqul;
		public string id;
		public string bank_name;
		public string bank_bik;
		public string bank_korrschet;
		public string ifns_code;
		public string court_code;
		#endregion
	}
	
	/// <summary>
	/// Контрагент реестра с адресом по частям
	/// </summary>
	public class ContactProbiliSeparated
	{
		public string ogrn;
		public string inn;
		public string kpp;
		public string title;
		public string stitle;
		public string fio;
		public string region;
		public string city;
		public string address;
		public string addressf;
	}
	
	public class ProbiliContacts
	{
		/// <summary>
		/// ContactAPI.GetPostContact does not read this field and returns only items.
		/// </summary>
		public int total;
		public IList<ContactProbiliSeparated> items;
	}
}
