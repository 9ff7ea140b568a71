using System;

using log4net;
using GALRIRIX.GARTARO.Common;

namespace GALRIRIX.GARTARO.Analytics.API
{
    /// <summary>
    /// Relative paths and format templates. Each builder adds the server base from Settings to the
    /// front.
    /// </summary>
    public class APIStorageLinks
    {
        /// <summary>
        /// Read once, when the type is first used; later Settings changes are not picked up. Also
        /// used as a substring to recognise pages from this site.
        /// </summary>
        public static string LinkUrl = Settings.Instance.ALinkAnalytics;
        /// <summary>
        /// API ссылка "личный кабинет"
        /// </summary>
        public const string LinkPersonal = "/user/personal/";


        /// <summary>
        /// API ссылка "База пользователя"
        /// </summary>
        public const string LinkCardIndex = "/request/companies/?query={0}|{1}|{2}|{3}";

        /// <summary>
        /// API ссылка "Авторизация"
        /// </summary>
        public const string LinkUserLogin = "/user/login/";

        /// <summary>
        /// API ссылка "регистраия"
        /// </summary>
        public const string LinkUserRegistration = "/user/registration/";

        /// <summary>
        /// путь к интерфейсу
        /// </summary>
        public const string ApiQuery = "/api/?data={0}&type={1}&datatype={2}&id={3}";


        /// <summary>
        /// "Получить все запросы"
        /// </summary>
        public const String PathToGetAllRequests = "/api/getrequest/?code={0}";

        /// <summary>
        /// "Получить все запросы с ограничением по типу"
        /// </summary>
        public const String PathToGetAllRequestsWithAccess = "/api/getrequest/?code={0}&access={1}";

        /// <summary>
        /// Check path for whether the user is logged in.
        /// </summary>
        public const string PathCheckAuth = "/api/UserLogged/";

        /// <summary>
        /// "Получить email пользователя"
        /// </summary>
        public const String PathToGetEmail = "/api/useremail/";

        /// <summary>
        /// "Получить id пользователя"
        /// </summary>
        public const String PathToCurrentId = "/api/userid/";

        /// <summary>
        /// "получить все коды запросов ответов"
        /// </summary>
        public const String PathToGetAllCodes = "/api/getcode/?code={0}&access={1}";

        /// <summary>
        /// "получить ответ "
        /// </summary>
        public const String PathToGetRequestByCode = "/api/getone/?code={0}&data={1}";

        /// <summary>
        /// "отправка запроса "
        /// </summary>
        public const String PathToGetSearchRequest = "/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}";

        /// <summary>
        /// Параметры для регистрации
        /// </summary>
        public const string RegistrationData = "?USER_NAME={0}&USER_EMAIL={1}&USER_PHONE={2}";

        /// <summary>
        /// путь "новый запрос по юр.лицу"
        /// </summary>
        public const string PathToNewRequestLegalPerson = "/request/?request_ac=1";

        /// <summary>
        /// путь к "результату запроса"
        /// </summary>
        public const String linkToResultOfRequest = "/request/view/?id={0}&type={1}";

        /// <summary>
        /// путь "отправка по почте"
        /// </summary>
        public const String PathToSendByEmail = "/request/{0}/?action=send&type={1}";

        /// <summary>
        /// путь "страница отключения"
        /// </summary>
        public const String PathDisconect = "html/Disconnect/disconnect.html";


        /// <summary>
        /// Путь "сохранить строку запроса"
        /// </summary>
        public const string PathSaveAs = "/request/saveas?message={0}";

        /// <summary>
        /// путь "история запросов"
        /// </summary>
        public const string LinkRequestHistory = "/request/history";

        /// <summary>
        /// путь "картотека" (вторая версия)
        /// </summary>
        public const string LinkCardIndexV2 = "/request/companies/v2";

        static public string GetLinkRequestHistory()
        {
            return ServerAddressPlusCustomPath(LinkRequestHistory);
        }

        static public string GetLinkToLinkCardIndexV2()
        {
            return ServerAddressPlusCustomPath(LinkCardIndexV2);
        }

        static public string ServerAddressPlusCustomPath(string path)
        {
            return String.Format("{0}{1}", LinkUrl, path);
        }

        /// <summary>
        /// Получение ссылки для получения индекса карточек
        /// </summary>
        /// <returns>ссылка для получения индекса карточек</returns>
        static public string GetLinkToLinkCardIndex(string inn,string title, string fio, string address)
        {
            string link = LinkCardIndex;
            // Order matters: inn, title, fio, address fill {0} to {3} and end up joined by '|'.
            link = String.Format(link, inn, title, fio, address);
            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// получение ссылки для получения всех запросов
        /// </summary>
        /// <param name="email">адрес почты</param>
        /// <param name="access">доступы запросов</param>
        /// <returns>ссылка для получения всех запросов</returns>
        static public string GetLinkToAllRequests(string email, string access)
        {
            string link = string.Empty;

            // An empty or null access picks the template without the access parameter.
            if (string.IsNullOrEmpty(access))
            {
                link = String.Format(PathToGetAllRequests, email);
            }
            else
            {
                link = String.Format(PathToGetAllRequestsWithAccess, email, access);
            }

            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// Получение результата запроса
        /// </summary>
        /// <param name="code">код запроса</param>
        /// <param name="type">параметры запроса</param>
        /// <returns>возврат результата запроса</returns>
        static public string GetLinkToResultOfRequest(string code, string type)
        {
            string link = String.Format(linkToResultOfRequest, code, type);
            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// Получение ссылки для получения всех запросов и ответов
        /// </summary>
        /// <param name="email">адрес почты</param>
        /// <param name="access">доступы запросов</param>
        /// <returns>ссылка для получения всех запросов и ответов</returns>
        static public string GetLinkToAllCodes(string email, string access)
        {
            string link = String.Format(PathToGetAllCodes, email, access);

            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// Получение ссылки для получения запроса по его коду
        /// </summary>
        /// <param name="email">адрес почты</param>
        /// <param name="code">код запроса</param>
        /// <returns>ссылка для получения запроса по коду</returns>
        static public string GetLinkRequestByCode(string email, string code)
        {
            string link = String.Format(PathToGetRequestByCode, email, code);

            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// Получение ссылки для отправки запроса по почте
        /// </summary>
        /// <param name="code">код запроса</param>
        /// <param name="type">доступы запросов</param>
        /// <returns>ссылка для отправки запроса по почте</returns>
        static public string GetLinkToSendByEmail(string code, string type)
        {
            string link = String.Format(PathToSendByEmail, code, type);

            return ServerAddressPlusCustomPath(link);
        }

        /// <summary>
        /// Получение ссылки для сохранения запроса
        /// </summary>
        /// <param name="code">код яапроса</param>
        /// <returns>ссылка для сохранения запроса</returns>
        static public string GetLinkToSaveRequestAs(string code)
        {
            string link = String.Format(PathSaveAs, code);
            return ServerAddressPlusCustomPath(link);
        }
    }
}
