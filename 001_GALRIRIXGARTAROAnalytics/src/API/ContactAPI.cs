/*
 * Wraps a remote company-registry REST service. Each public method builds a URL from the
 * configured base address and a fixed auth token, fetches JSON through the inherited GetResponse,
 * and turns it into the Serialization models using one shared JavaScriptSerializer. Exceptions
 * raised while fetching or parsing are caught and passed to OnError subscribers, and the method
 * then returns false or null, or ends its sequence. Instance creates one shared object on first
 * use, but the constructor stays public.
 */
using System;
using System.Collections.Generic;

using System.Web.Script.Serialization;

using GALRIRIX.GARTARO.Analytics.Serialization;

namespace GALRIRIX.GARTARO.Analytics.API
{
	public sealed class ContactAPI : BaseAPI
	{
		#region Overrides of BaseAPI
		/// <summary>
		/// Raised with the caught exception wrapped in APIEventArgs. With no subscriber the
		/// exception is dropped, and only the false or null result shows that the call failed.
		/// </summary>
		public override event BaseAPI.EventAPIErrorHandler OnError;
		#endregion

		/// <summary>
		/// Read from settings once, when the instance is built, and kept as a string for every
		/// later request.
		/// </summary>
		private string _URL_API = Common.Settings.Instance.ALinkAnalytics;
		
		#region Константы
		
		private const string c_KEY_API = "YOUR_API_KEY";
		#endregion
		
		JavaScriptSerializer jss = new JavaScriptSerializer();
		
		private static ContactAPI _instance;
		
		public ContactAPI() { }
		
		/// <summary>
		/// Проверка авторизации
		/// </summary>
		public bool IsAuthorized()
		{
			try
			{
				if (string.IsNullOrEmpty(c_KEY_API)) return false;
				
				string JSONResponse = GetResponse(string.Format("{0}/rest/me?auth_token={1}", _URL_API, c_KEY_API));
				// An empty reply, a null parse or an exception all give false; otherwise the
				// service's own status flag is returned.
				if (string.IsNullOrEmpty(JSONResponse)) return false;
				
				SimpleRequest<UserInfo> serializedResponse = jss.Deserialize<SimpleRequest<UserInfo>>(JSONResponse);
				if (serializedResponse == null) return false;
				
				return serializedResponse.status;
			} catch (Exception ex) {				
				if (OnError != null)
					OnError(this, new APIEventArgs (ex));
			}
			return false;
		}
		
		/// <summary>
		/// Поиск контрагентов
		/// </summary>
		public IEnumerable<ContactLite> SearchContragents(string value, SearchOptions options)
		{
			// Offset of the next page to request. Pages hold 20 items, matching the limit written
			// into the URL.
			int startIndex = 0;			
			
			// продолжаем цикл, пока полностью не пройдем дерево
			while(true) 
			{	
				SimpleRequest<QueryContacts> queryContacts = null;
				// The search text and the options are URL-encoded before being put into the
				// query string.
				string url = string.Format("{0}/rest/company?auth_token={1}&query={2}&limit={3}&offset={4}", _URL_API, c_KEY_API, EncodeParam(value), 20, startIndex);
				// Null options become empty values here, because EncodeParam passes null through
				// and string.Format writes null arguments as empty text.
				string optionsStr = "&options[category]={0}&options[region]={1}&options[city]={2}&options[street]={3}&options[ogrn]={4}&options[inn]={5}&options[okpo]={6}&options[bik]={7}&options[kpp]={8}&options[court]={9}";
				// Only the request and the parse are guarded, because C# forbids yield return
				// inside a try that has a catch. A null options object throws here, which reports
				// through OnError and ends the sequence.
				try
				{
					string JSONResponse = GetResponse(url + string.Format(optionsStr, EncodeParam(options.Category), EncodeParam(options.Region), EncodeParam(options.City), EncodeParam(options.Street), EncodeParam(options.OGRN), EncodeParam(options.INN), EncodeParam(options.OKPO), EncodeParam(options.BIK), EncodeParam(options.KPP), EncodeParam(options.Court)));
					queryContacts = jss.Deserialize<SimpleRequest<QueryContacts>>(JSONResponse);
				}
				catch (Exception ex)
				{
					if (OnError != null) OnError(this, new APIEventArgs(ex));
					break;
				}
				
				if (queryContacts == null || queryContacts.data == null || queryContacts.data.items == null)
					break;
				
				// Example with total 45: offsets 0, 20 and 40 are fetched, then startIndex reaches
				// 60, which exceeds 45, and the loop stops. With total 40, the page at offset 40
				// is also requested before 60 ends it.
				startIndex += 20;
	
				// Items are yielded lazily, so the next page is requested only when the caller
				// enumerates past this one.
				foreach (var contact in queryContacts.data.items)
				{
					yield return contact;
				}
				
				// если ничего не отдали, выходим из цикла
				if (startIndex > queryContacts.data.total || queryContacts.data.total == 0) 
					break;
			}
		}
		
		private static string EncodeParam(string s)
		{
			// Percent-encodes one value for the query string. Null stays null, so string.Format
			// renders it as an empty parameter.
			return s == null ? null : Uri.EscapeDataString(s);
		}
		
		/// <summary>
		/// Получить информацию по контрагенту
		/// </summary>
		/// <returns>
		/// <see cref="ContactFull"/>
		/// </returns>
		public ContactFull GetInfoByContragent(string id)
		{
			try
			{
				string JSONResponse = GetResponse(string.Format("{0}/rest/company/{1}?auth_token={2}", _URL_API, id, c_KEY_API));
				SimpleRequest<QueryContact> serializedResponse = jss.Deserialize<SimpleRequest<QueryContact>>(JSONResponse);
				// Here a false status counts as no result, just like a missing data or item.
				if (serializedResponse == null || serializedResponse.status == false ||
				   serializedResponse.data == null || serializedResponse.data.item == null)
					return null;
				
				return serializedResponse.data.item;
			} 
			catch (Exception ex) {
				if (OnError != null) OnError(this, new APIEventArgs (ex));
			}
			return null;
		}
		
		/// <summary>
		/// ИНН АО "Почта России"
		/// </summary>
		private const string c_POST_INN = "7724490000";
		
		/// <summary>
		/// Карточка АО "Почта России" из реестра, с адресом по частям
		/// </summary>
		public IList<ContactProbiliSeparated> GetPostContact()
		{
			try
			{
				// Uses the /company/ path without /rest/ and filters by the fixed INN. The status
				// flag is not checked, and the returned items may be null.
				string JSONResponse = GetResponse(string.Format("{0}/company/?auth_token={1}&inn={2}", _URL_API, c_KEY_API, c_POST_INN));
				SimpleRequest<ProbiliContacts> serializedResponse = jss.Deserialize<SimpleRequest<ProbiliContacts>>(JSONResponse);
				if (serializedResponse == null || serializedResponse.data == null)
					return null;
				return serializedResponse.data.items;
			}
			catch (Exception ex) {
				if (OnError != null) OnError(this, new APIEventArgs (ex));
			}
			return null;
		}
		
		private log4net.ILog _log = log4net.LogManager.GetLogger(typeof(ContactAPI));

    	public IList<object> GetSROList()
    	{
    		try
			{
    			// The end message is logged only when parsing gave a response. Items stay as the
    			// untyped values the serializer builds.
    			_log.DebugFormat("GetSRO - start");
				string JSONResponse = GetResponse(string.Format("{0}/sro/?auth_token={1}", _URL_API, c_KEY_API));
				ProbiliResponse serializedResponse = jss.Deserialize<ProbiliResponse>(JSONResponse);
				if (serializedResponse == null)
					return null;
				_log.DebugFormat("GetSRO - end");
				return serializedResponse.data.items;
			} 
			catch (Exception ex) {

				if (OnError != null) OnError(this, new APIEventArgs (ex));
			}
			return null;
    	}
		
		#region Singleton
		/// <summary>
		/// Интсанс класса API
		/// </summary>
		public static ContactAPI Instance
		{
			// Created on first access and then reused for every later call.
			get { if (_instance == null) _instance = new ContactAPI(); return _instance; }
		}
		#endregion
		
		/// <summary>
		/// Опции поиска
		/// </summary>
		public sealed class SearchOptions
		{
			/// <summary>
			/// Поиск без ограничений
			/// </summary>
			public static SearchOptions All
			{
				// Returns a new empty set on each call, so one caller's changes never reach
				// another. Every option is then sent as an empty value.
				get { return new SearchOptions(); }
			}
			
			/// <summary>
			/// Категория
			/// </summary>
			public string Category { get; set; }
			
			/// <summary>
			/// Область
			/// </summary>
			public string Region { get; set; }
			
			/// <summary>
			/// Город
			/// </summary>
			public string City { get; set; }
			
			/// <summary>
			/// Улица
			/// </summary>
			public string Street { get; set; }
			
			/// <summary>
			/// ОГРН
			/// </summary>
			public string OGRN { get; set; }
			
			/// <summary>
			/// ИНН
			/// </summary>
			public string INN { get; set; }
			
			/// <summary>
			/// ОКПО
			/// </summary>
			public string OKPO { get; set; }
			
			/// <summary>
			/// БИК
			/// </summary>
			public string BIK { get; set; }
			
			/// <summary>
			/// КПП
			/// </summary>
			public string KPP { get; set; }
			
			/// <summary>
			/// Суд
			/// </summary>
			public string Court { get; set; }
		}
	}
}
