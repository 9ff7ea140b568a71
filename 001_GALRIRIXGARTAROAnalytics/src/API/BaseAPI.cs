using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using log4net.Repository.Hierarchy;
using System.Windows.Forms;
using System.Net;
using System.Text;

namespace GALRIRIX.GARTARO.Analytics.API
{
    //******************************************************************************************
    //*                                   Содержит ссылки на API                               *
    //*                                                                                        *
    //******************************************************************************************
    
    /// <summary>
    /// Базовый класс реализующий паттерн Factory Method для создания экземляра клиента (WebClient).
    /// В данной реализации используется N-ое количество клиентов для запросов к API системы аналитики.
    /// </summary>
    public abstract class BaseAPI
    {
        //Логгер
        private ILog lg = LogManager.GetLogger(typeof(BaseAPI));

        /// <summary>
        /// Делегат для перехвата ошибки возникшей в API.
        /// </summary>
        /// <param name="sender">Объект отправитель события</param>
        /// <param name="args">Параметры события</param>
        public delegate void EventAPIErrorHandler(BaseAPI sender, APIEventArgs args);

        /// <summary>
        /// Событие возникновения ошибки в API.
        /// </summary>
        public virtual event EventAPIErrorHandler OnError;

        /// <summary>
        /// Список клиентов
        /// </summary>
        protected IList<NetClient> _Clients = new List<NetClient>();

        protected BaseAPI()
        {

        }

        /// <summary>
        /// Экземпляр клиента, который используется в качество WebClient по умолчанию.
        /// </summary>
        protected virtual NetClient _NetClientInstance
        {
            // Every read builds a brand new client, so callers must keep the returned object
            // instead of reading the property again.
            get
            {
                lg.Debug("Instance Get. Создаем новый экземпляр WebClient");
                NetClient requestClient = new NetClient();
                requestClient.Encoding = System.Text.Encoding.UTF8;
                // The proxy is taken from settings only at creation time. Clients already in the
                // pool keep the proxy they were built with.
                if (GALRIRIX.GARTARO.Common.Settings.Instance.AUseProxy)
                {
                    requestClient.Proxy = GALRIRIX.GARTARO.Common.Settings.Instance.Proxy;
                }
                return requestClient;
            }
        }

        /// <summary>
        /// Получить полностью свободный и незанятый клиент.
        /// </summary>
        protected virtual NetClient _FreeClient
        {
            get
            {
                lg.DebugFormat("FreeClient Get: количество клиентов = {0}", _Clients.Count);
                // A client is free when IsWorking is false. The first free one in list order is
                // reused.
                NetClient client = _Clients.Where(a => !a.IsWorking).FirstOrDefault();
                // When the pool is empty or every client is busy, a new client is made through the
                // overridable factory property, so subclasses add their own headers. It is then
                // added to the pool, which only ever grows.
                if (_Clients.Count == 0 || client == null)
                {
                    NetClient _NClient;
                    _Clients.Add(_NClient = _NetClientInstance);
                    return _NClient;
                }
                else
                {
                    return client;
                }
            }
        }


        /// <summary>
        /// Метод получения строки ответа от источника типа "ключ-значение".
        /// Например, от html или XML.
        /// </summary>
        public virtual string GetResponse(string url)
        {
            lg.DebugFormat("GetResponse. Arguments: url = {0}", url);
            NetClient requestClient = null;
            try
            {
                requestClient = _FreeClient;
                // The client is marked busy before use so that another lookup picks a different
                // client. The finally block clears the flag on both success and failure.
                requestClient.IsWorking = true;

                requestClient.Headers["user-agent"] = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0; PAUAnalytics)";
                string result = requestClient.DownloadString(url);

                return result;
            }
            catch (Exception ex)
            {
                // Subscribers are told about the error first, and the wrapped exception is still
                // thrown afterwards. A failure therefore arrives both as an event and as an
                // exception.
                if (OnError != null)
                    OnError(this, new APIEventArgs(ex));

                lg.Debug(ex);
                // The URL becomes the exception message so the failing request can be identified.
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                if (requestClient != null)
                {
                    requestClient.IsWorking = false;
                }
            }
        }


        /// <summary>
        /// Метод получения строки ответа от источника типа "ключ-значение" методом POST .
        /// </summary>
        public virtual string GetResponsePOST(string url, string data)
        {
            lg.DebugFormat("GetResponsePOST. Arguments: url = {0}", url);
            NetClient requestClient = null;
            try
            {
                requestClient = _FreeClient;
                requestClient.IsWorking = true;

                // Form-encoded content type, so data must already be in url-encoded form.
                requestClient.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";

                return requestClient.UploadString(url, "POST", data);

            }
            catch (Exception ex)
            {
                if (OnError != null)
                    OnError(this, new APIEventArgs(ex));

                lg.Debug(ex);
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                requestClient.Headers[HttpRequestHeader.ContentType] = string.Empty;
                if (requestClient != null)
                {
                    requestClient.IsWorking = false;
                }
            }
        }

    }
}
