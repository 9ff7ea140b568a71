/*
 * Response envelopes and small payload types for the registry service. SimpleRequest<T> adds a
 * status flag and typed data to the message and code fields of Message. ProbiliResponse has the
 * same shape, but its items stay untyped.
 */
using System.Collections.Generic;

using System.Web.Script.Serialization;
using System.Xml.Serialization;

namespace GALRIRIX.GARTARO.Analytics.Serialization
{
	public class Request
	{
		public string code;
		public string type;
		public string inn;
		public string ogrn;
		public string status;
		public string date_start;
		public string access;
		public string name;
	}
	
	public class StatusRequests
	{
		public IList<Request> requests;
		public string id;
	}
	
	public class DataEmail
	{
		public string email;
	}
	
	public class DataId
	{
		public string id;
	}
	
	public class Message
	{
		public string message;
		public int code;
	}
	
	public class SimpleRequest<T> : Message
    {
		public bool status;
		public T data;		
    }
	
	public class ProbiliResponseData
	{
		public int limit;
		public int offset;
		public int total;
		public IList<object> items;
	}
	
	public class ProbiliResponse : Message
	{
		public bool status;		
		public ProbiliResponseData data;		
	}
	
	public class RequestSearch
	{
		public string status;
		public IList<ResultRequestSearch> result;
	}
	
	public class ResultRequestSearch
	{
		public string ogrn;
		public string inn;
		public string title;
		public string fio;
		public string address;
		
		/// <summary>
		/// Without ScriptIgnore, serializing this object would read Json, which serializes the
		/// object again and recurses without end.
		/// </summary>
		[ScriptIgnore]
		public string Json
		{
			get
			{
				var serializer = new JavaScriptSerializer();
				return serializer.Serialize(this);
			}
		}
		
	}
	
	public class AuthInfo
	{
		public string token;
		public string email;
	}
	
	public class UserInfo
	{
		public string name;
		public string email;
		public string phone;
		public float balance;
	}
}
