/*
 * AnalyticsAPI is a lazily created singleton built on BaseAPI's pool of NetClient objects, and
 * every query goes through its GetResponse override. GetResponse borrows a free client (or one
 * newly built by _NetClientInstance with a Basic authorization header, UTF-8 and an optional
 * proxy), refreshes the cookie from the browser store, and downloads the response. On failure it
 * raises OnError and rethrows the error wrapped in AnaliticsAPIException. The public methods build
 * a path through APIStorageLinks, check the body with IsJson and deserialize it with the shared
 * JavaScriptSerializer, and several of them turn request failures into null or an empty string.
 * The Cookie setter keeps the Cookie header of every pooled client in step with the last value
 * read.
 */
using System;
using System.Linq;
using System.Text;
using System.Web;
using System.Net;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Analytics.Serialization;
using GALRIRIX.GARTARO.Analytics.Forms;

//******************************************************************************************
//*                                                                                        *
//*                      The Analytics System API: requests collection                     *
//*                                                                                        *
//******************************************************************************************

namespace GALRIRIX.GARTARO.Analytics.API
{
    /// <summary>
    /// Класс реализующий реализует API для терминала системы "Аналитик".
    /// </summary>
    public sealed class AnalyticsAPI : BaseAPI
    {
        /// <summary>
        /// Joined as "name:pass" and Base64-encoded into the Basic authorization header of every
        /// client made by _NetClientInstance.
        /// </summary>
        private const string AUTH_USER_NAME = "analytics";
        private const string AUTH_USER_PASS = "<password>";

        #region singleton

        /// <summary>
        /// Reads the browser cookie before any client exists, so the first pooled client is created
        /// with the current _Cookie value.
        /// </summary>
        public AnalyticsAPI()
        {
            ChangeCookie();
        }

        private static AnalyticsAPI instance = null;

        /// <summary>
        /// Возвращает экземпляр класса AnalyticsAPI
        /// </summary>
        public static AnalyticsAPI Instance
        {
            get
            {
                // Created on the first read and returned unchanged afterwards. The constructor is
                // public, so other instances with their own pool and cookie can still exist.
                return instance ?? (instance = new AnalyticsAPI());
            }
        }

        #endregion

        #region Properties and Fields

        /// <summary>
        /// Событие возникновения ошибки в API.
        /// </summary>
        public override event EventAPIErrorHandler OnError;

        /// <summary>
        /// Логгер
        /// </summary>
        private log4net.ILog lg = log4net.LogManager.GetLogger(typeof(AnalyticsAPI));
        
        /// <summary>
        /// Объект для работы с JSON данными
        /// </summary>
        private JavaScriptSerializer jss = new JavaScriptSerializer();

        /// <summary>
        /// Copies the cookie string for APIStorageLinks.LinkUrl from Browser.InternetGetCookie into
        /// a buffer of 1024 characters. If the native library is missing, the buffer stays empty,
        /// so a non-empty Cookie is replaced by an empty one.
        /// </summary>
        private void ChangeCookie()
        {
            int nSize = 1024;
            StringBuilder cookieData = new StringBuilder(nSize);
            try
            {
                Browser.InternetGetCookie(APIStorageLinks.LinkUrl, null, cookieData, ref nSize);
            }
            catch (DllNotFoundException)
            {
                // Without Internet Explorer's wininet (outside Windows) there is no browser cookie to take.
            }
            // Assigns only when the text differs, so the setter's loop that rewrites the header on
            // every pooled client runs only when the cookie actually changes.
            if (String.Compare(Cookie, cookieData.ToString()) != 0)
                Cookie = cookieData.ToString();
        }

        /// <summary>
        /// Создает NetClient c заголовками для авторизации
        /// </summary>
        protected override NetClient _NetClientInstance
        {
            get
            {
                lg.Debug("Создаем новый экземпляр WebClient");
                NetClient client = new NetClient();
                // Encoding.Default uses the system's default code page, so the bytes are the same
                // as ASCII only while both constants stay plain ASCII.
                string auth = System.Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(String.Format("{0}:{1}", AUTH_USER_NAME, AUTH_USER_PASS)));
                client.Headers["Authorization"] = "Basic " + auth;
                // New clients copy the current _Cookie, so clients added to the pool later match
                // the older ones that the Cookie setter has already updated.
                client.Headers["Cookie"] = _Cookie;
                client.Encoding = Encoding.UTF8;
                // Without this setting the client keeps WebClient's default proxy.
                if (GALRIRIX.GARTARO.Common.Settings.Instance.AUseProxy)
                {
                    client.Proxy = GALRIRIX.GARTARO.Common.Settings.Instance.Proxy;
                }
                return client;
            }
        }


        private string _Cookie = string.Empty;
        public string Cookie
        {
            get
            {
                return _Cookie;
            }
            set
            {
                lg.Debug("Set Cookie");
                _Cookie = value;
                // Rewrites the header on every client in _Clients, including clients whose request
                // is in progress, so later requests on any client send the new cookie.
                foreach (NetClient client in _Clients)
                {
                    client.Headers["Cookie"] = _Cookie;
                }
            }         
        }

        #endregion

        /// <summary>
        /// Переопределенный метод, который добавляет Cookie к каждому запросу
        /// </summary>
        public override string GetResponse(string url)
        {
            lg.DebugFormat("GetResponse start. Arguments: url = {0}", url);
            NetClient requestClient = null;
            try
            {
                // _FreeClient returns the first client with IsWorking false, or adds a new one
                // when none is free. Setting IsWorking right away makes the pool skip this client
                // until the finally block frees it.
                requestClient = _FreeClient;
                requestClient.IsWorking = true;

                //Добавляем в запрос Cookie
                ChangeCookie();
                // ChangeCookie runs before every request, so a cookie that changes in the browser
                // store after startup is sent without restarting. The header is then set again on
                // the client used for this request.
                requestClient.Headers["Cookie"] = _Cookie;
                lg.Debug("GetResponse. Cookie applied");
                string result = requestClient.DownloadString(url);
                
                lg.DebugFormat("GetResponse. Result = {0}", result);
                return result;
            }
            catch (Exception ex)
            {
                // Handlers get the raw exception. Callers get AnaliticsAPIException, whose message
                // is the requested url and whose BaseException holds the original error.
                if (OnError != null)
                    OnError(this, new APIEventArgs(ex));

                lg.Debug("url: " + url + " " + ex);
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                // requestClient stays null when _FreeClient itself throws. Otherwise the client
                // goes back to the pool even after a failed download, so failures do not grow the
                // pool.
                if (requestClient != null)
                {
                    requestClient.IsWorking = false;
                }
                lg.Debug("GetResponse end.");
            }
        }

        #region Получение статусов запросов

        /// <summary>
        /// Получение всех запросов на конкретный адрес email
        /// </summary>
        /// <param name="email">адрес email на который были созданы запросы</param>
        public StatusRequests GetAllRequestByEmail(string email, RequestAccessType accessType)
        {
            lg.DebugFormat("GetAllRequestByEmail start. Arguments: email = {0}, accessType = {1}", email, accessType);
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string requestAccessType = string.Empty;
            // RequestAccessType.All leaves the access-type argument empty. Any other value is sent
            // as its integer value.
            if (accessType != RequestAccessType.All)
                requestAccessType = ((int)accessType).ToString();
            string answer = string.Empty;
            try
            {
                answer = GetResponse(APIStorageLinks.GetLinkToAllRequests(base64email, requestAccessType));
            }
            catch (AnaliticsAPIException ex)
            {
                lg.Debug(ex);
                // Any failed request gives null here, while the two methods below return early
                // only when the inner error is a WebException.
                return null;
            }
            if (IsJson(answer))
            {
                lg.Debug("GetAllRequestByEmail end.");
                return jss.Deserialize<StatusRequests>(answer);
            }
            else
            { 
                lg.Debug("GetAllRequestByEmail - некорректный ответ от сервера");
            }
            lg.Debug("GetAllRequestByEmail end.");
            return null;
        }

        /// <summary>
        /// Получение всех кодов запросов связанных с конкретным адресом email
        /// </summary>
        /// <param name="email">адрес email, на который были созданы запросы</param>
        public StatusRequests GetCodesByEmail(string email, RequestAccessType accessType)
        {
            lg.DebugFormat("GetCodesByEmail start. Arguments: email = {0}, accessType = {1}", email, accessType);
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string requestAccessType = string.Empty;
            if (accessType != RequestAccessType.All)
                requestAccessType = ((int)accessType).ToString();
            string answer = string.Empty;
            
            try
            {
                answer = GetResponse(APIStorageLinks.GetLinkToAllCodes(base64email, requestAccessType));
            }
            catch (AnaliticsAPIException ex)
            {
                lg.Debug(ex);
                // Other inner errors fall through with answer still empty. IsJson("") is false
                // because "" does not start with "{", so the method still returns null, just by a
                // longer path.
                if (ex.BaseException is WebException)
                {
                    lg.Debug("GetCodesByEmail end.");
                    return null;
                }
            }

            if (IsJson(answer))
            {
                lg.Debug("GetCodesByEmail end.");
                return jss.Deserialize<StatusRequests>(answer);
            }
            else
            {
                lg.Debug("GetCodesByEmail - некорректный ответ от сервера");
            }
            lg.Debug("GetCodesByEmail end.");
            return null;
        }

        /// <summary>
        /// Получение результата запроса по email и коду запроса.
        /// </summary>
        /// <returns>Элемент истории запросов</returns>
        public StatusRequests GetRequestByCode(string email, string code)
        {
            lg.DebugFormat("GetRequestByCode start. Arguments: email = {0}, code = {1}", email, code);
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string answer = string.Empty;
            try
            {
                answer = GetResponse(APIStorageLinks.GetLinkRequestByCode(base64email, code));
            }
            catch (AnaliticsAPIException ex)
            {
                lg.Debug(ex);
                // Same handling as GetCodesByEmail: a non-WebException failure leaves answer
                // empty, IsJson rejects it, and the method returns null.
                if (ex.BaseException is WebException)
                {
                    return null;
                }
            }

            if (IsJson(answer))
            {
                lg.Debug("GetRequestByCode end.");
                return jss.Deserialize<StatusRequests>(answer);
            }
            else
            {
                lg.Debug("GetRequestByCode - некорректный ответ от сервера");
            }
            lg.Debug("GetRequestByCode end.");
            return null;
        }

        /// <summary>
        /// Обращение к API о получении ID текущего пользователя
        /// </summary>
        public string GetCurrentId()
        {
            lg.Debug("GetCurrentId start");
            // No catch here, so an AnaliticsAPIException from GetResponse reaches the caller,
            // unlike the email-based queries above.
            string response = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/userid/"));
            SimpleRequest<DataId> request = new SimpleRequest<DataId>();

            if (IsJson(response))
            {
                request = jss.Deserialize<SimpleRequest<DataId>>(response);
            }
            else
            {
                lg.Debug("GetCurrentId - некорректный ответ от сервера");
                lg.Debug("GetCurrentId end");
                return null;
            }
            // A well-formed reply without a data object gives null, the same result as an invalid
            // body.
            if (request.data != null)
            {
                lg.Debug("GetCurrentId end");
                return request.data.id;
            }
            else
            {
                lg.Debug("GetCurrentId - нет данных для обработки");
            }
            lg.Debug("GetCurrentId end");
            return null;
        }

        /// <summary>
        /// Обращение к API о получении email текущего пользователя
        /// </summary>
        public string GetCurrentEmail()
        {
            lg.Debug("GetCurrentEmail Start.");
            string response = string.Empty;
            try
            {
                response = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/useremail/"));
            }
            catch (AnaliticsAPIException ex)
            {
                lg.Debug(ex);
                if (ex.BaseException is WebException)
                {
                    lg.Debug("GetCurrentEmail End.");
                    // This method reports failure as string.Empty, not null, for a web error, a
                    // non-JSON body or a false status.
                    return string.Empty;
                }
            }
           
            SimpleRequest<DataEmail> request;

            if (IsJson(response))
            {
                request = jss.Deserialize<SimpleRequest<DataEmail>>(response);
            }
            else
            {
                lg.Debug("GetCurrentEmail - некорректный ответ от сервера");
                return string.Empty;
            }
            
            // Only a reply with status true counts. As a side effect, the email is stored in
            // Settings.ALastUserEmail before it is returned.
            if (request != null && request.status)
            {
                lg.DebugFormat("GetCurrentEmail. Email текущего пользователя: {0}", request.data.email);
                GALRIRIX.GARTARO.Common.Settings.Instance.ALastUserEmail = request.data.email;
                lg.Debug("GetCurrentEmail End.");
                return request.data.email;
            }
            lg.Debug("GetCurrentEmail End.");
            return string.Empty;
        }

        /// <summary>
        /// A rough shape check, not a parser. The text must start with "{" and end with "}", and
        /// its counts of "{" and "}" must match; nesting order and quoting are not checked. For
        /// example, {"a":{}} counts 1,2,1,0 and passes, while a top-level array such as [1] fails
        /// at once.
        /// </summary>
        private bool IsJson(string json)
        {
            int bracesCounter = 0;
            if (json.StartsWith("{") && json.EndsWith("}"))
            {
                foreach (char c in json)
                {
                    switch (c)
                    {
                        case '{':
                            bracesCounter++;
                            break;
                        case '}':
                            bracesCounter--;
                            break;
                    }
                }
            }
            else
            {
                //Начало или конец строки не с фигурной скобки, в любом случае не подходит
                return false;
            }
            //Возвращаем - правильный или нет объект
            return bracesCounter == 0;
        }

        #endregion

        #region Check user auth

        /// <summary>
        /// Проверяет доступность сервера и авторизирован ли пользователь
        /// </summary>
        public bool CheckAuth()
        {
            // When the reachability check fails, OnError gets a "Connection refused" exception and
            // no request is sent to the UserLogged endpoint.
            if (!Common.Settings.VerifyingAccessLink(""))
            {
                if (OnError != null)
                    OnError(this, new APIEventArgs(new Exception("Connection refused")));
                return false;
            }
            // Used when reachability is already known. It sends the UserLogged request directly
            // and returns false on any request failure or non-JSON reply.
            return CheckAuthWithoutConnectionValidation();
        }


        /// <summary>
        /// Проверка авторизации без проверки доступности сервера
        /// </summary>
        public bool CheckAuthWithoutConnectionValidation()
        {
            string response = string.Empty;
            try
            {
                response = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/UserLogged/"));
            }
            catch (AnaliticsAPIException ex)
            {
                lg.Debug(ex);
                return false;
            }
            
            if (IsJson(response))
            {
                // Only the status field decides the result; the email payload in the reply is
                // ignored.
                bool logged = jss.Deserialize<SimpleRequest<DataEmail>>(response).status;
                lg.Debug(logged ? "CheckAuth. Пользователь авторизирован" : "CheckAuth. Пользователь не авторизирован");
                return logged;
            }
            else
            {
                lg.Debug("CheckAuth - некорректный ответ от сервера");
                return false;
            }
        }

        #endregion

        #region Получение результата запроса
        /// <summary>
        /// Обращение к API с запросом на получение данных по заявке
        /// </summary>
        public SimpleRequest<Message> GetRequestResult(string code, string id, string type, string datatype)
        {
            // Arguments go into the query string as given, in the order data, type, datatype, id.
            // For example, code "X1", id "5", type "t" and datatype "d" give
            // "/api/?data=X1&type=t&datatype=d&id=5".
            string link = string.Format("/api/?data={0}&type={1}&datatype={2}&id={3}", code, type, datatype, id);
            // Request failures are not caught here, so AnaliticsAPIException reaches the caller.
            string response = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath(link));
            SimpleRequest<Message> request = new SimpleRequest<Message>();
            if (IsJson(response))
            {
                request = jss.Deserialize<SimpleRequest<Message>>(response);
                // A successful status with an empty message means the result is not ready yet. The
                // method returns null, the same value it gives for a bad or empty reply.
                if (request.status == true && String.IsNullOrEmpty(request.data.message) == true)
                {
                    lg.Debug("GetRequestResult - Запрос ещё не готов");
                    return null;
                }
            }
            else
            {
                lg.Debug("GetRequestResult - некорректный ответ от сервера");
                return null;
            }
            // Reached when status is false or the message is filled in. The reply is returned
            // whenever it carries a data object.
            if (request.data != null)
            {
                return request;
            }
            else
            {
                lg.Debug("GetRequestResult - нет данных для обработки");
            }
            return null;
        }

        #endregion

        /// <summary>
        /// Получить список организаций по наименованию
        /// </summary>
        public RequestSearch GetSearchResultsByName(string title)
        {
            const string link = "/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}";
            // Only the title is filled in, and it is percent-escaped, so "A&B" becomes title=A%26B
            // and cannot split the query. A null title is formatted as an empty value.
            string path = string.Format(link, "", "", "", "", title == null ? null : Uri.EscapeDataString(title), "");
            return GetSearchResults(path);
        }

        /// <summary>
        /// Получить список организаций по инн
        /// </summary>
        public RequestSearch GetSearchResultsByInn(string inn)
        {
            const string link = "/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}";
            // The INN is inserted as given, without escaping, and every other search field is left
            // empty.
            string path = string.Format(link, inn, "", "", "", "", "");
            return GetSearchResults(path);
        }

        /// <summary>
        /// Получить данные для поиска по пути
        /// </summary>
        private RequestSearch GetSearchResults(string path)
        {
            // Shared by both search methods. Request failures propagate to the caller, a non-JSON
            // body gives null, and a reply whose result list is null also gives null.
            string response = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath(path));
            RequestSearch request = new RequestSearch();
            if (IsJson(response))
            {
                request = jss.Deserialize<RequestSearch>(response);
            }
            else
            {
                lg.Debug("GetSearchResult - некорректный ответ от сервера");
                return null;
            }
            if (request.result != null)
            {
                return request;
            }
            lg.Debug("GetSearchResult - нет данных для обработки");
            return null;
        }        
    }
}
