namespace GALRIRIX.Web
{
    /// <summary>
    /// Информация о поле "mydyn" в web-ответе.
    /// </summary>
    /// <remarks>
    /// Можно было бы использовать класс GALRIRIX.Web.WebRequestSender.HtmlArgumentsInfo,
    /// но мы его здесь используем при "коллективном голосовании", поэтому такой класс 
    /// ещё и требует создания новых объектов - новых полей и значений - OnSubmit 
    /// и OnSubmitValue соответственно.
    /// </remarks>
    public class WebNewsArgumentInfo
    {
        #region Поля

        /// <summary>
        /// Stays empty only until the constructor runs; the constructor always overwrites it, so a
        /// null name passes straight through.
        /// </summary>
        private string fldName = string.Empty;

        #endregion

        #region Свойства

        /// <summary>
        /// Название параметра.
        /// </summary>
        public string Name
        {
            get { return fldName; }
        }

        /// <summary>
        /// Unlike the name, the value can be changed after construction through the Value setter.
        /// </summary>
        private string fldValue = string.Empty;
        /// <summary>
        /// Значение параметра.
        /// </summary>
        public string Value
        {
            get { return fldValue; }
            set { fldValue = value; }
        }

        #endregion

        #region Конструкторы

        /// <summary>
        /// Конструктор для создания объекта по названию и значению поля.
        /// </summary>
        /// <param name="name">Название поля.</param>
        /// <param name="valuel">Значение поля.</param>
        public WebNewsArgumentInfo(string name, string valuel)
        {
            // No check for null or empty: both values are stored exactly as passed in.
            fldName = name;
            fldValue = valuel;
        }

        #endregion

    }


    /// <summary>
    /// Информация о новости.
    /// </summary>
    public class WebNew
    {
        #region Поля

        private string fldTitle = string.Empty;
        private string fldBody = string.Empty;
        private bool fldIsImportant = false;

        #endregion

        #region Свойства

        /// <summary>
        /// Заголовок новости.
        /// </summary>
        public string Title
        {
            // Title has no setter, so it is fixed for the life of the object, while Body can still
            // be replaced.
            get { return fldTitle; }
        }

        /// <summary>
        /// Текст новости. 
        /// </summary>
        public string Body
        {
            get { return fldBody; }
            set { fldBody = value; }
        }

        /// <summary>
        /// Флаг "важной новости". 
        /// </summary>
        public bool IsImportant
        {
            // Importance is fixed at construction; to change it, build a new WebNew.
            get { return fldIsImportant; }
        }

        #endregion

        #region Конструкторты

        /// <summary>
        /// Конструктор для создания объекта по трём основным параметрам,
        /// которые должны входить в каждую новость.
        /// </summary>
        /// <param name="title">Заголовок новости.</param>
        /// <param name="body">Текст новости.</param>
        /// <param name="isImportant">Флаг "важной новости".</param>
        public WebNew(string title, string body, bool isImportant)
        {
            // Null arguments are stored as given, so the empty-string defaults do not protect
            // readers of Title or Body.
            fldTitle = title;
            fldBody = body;
            fldIsImportant = isImportant;
        }

        #endregion

    }


    /// <summary>
    /// Для поддержки работы через proxy сервер.
    /// </summary>
    public interface IProxySettings
    {
        #region Свойства

        /// <summary>
        /// Используется ли proxy сервер.
        /// </summary>
        bool IsProxyUse
        {
            get;
            set;
        }

        /// <summary>
        /// Прокси-сервер. 
        /// </summary>
        string ProxyServer
        {
            get;
            set;
        }

        /// <summary>
        /// Порт прокси-сервера.
        /// </summary>
        string ProxyPort
        {
            // The port is kept as a string, so nothing here checks that it is numeric or in range.
            get;
            set;
        }

        /// <summary>
        /// Требуется ли авторизация для аутентификации?
        /// </summary>
        bool IsProxyAuthorization
        {
            get;
            set;
        }

        /// <summary>
        /// Логин.
        /// </summary>
        string ProxyLogin
        {
            // The login and password are meaningful only when IsProxyAuthorization is true; the
            // interface itself does not enforce this.
            get;
            set;
        }

        /// <summary>
        /// Пароль.
        /// </summary>
        string ProxyPassword
        {
            get;
            set;
        }

        /// <summary>
        /// Адрес proxy-сервера в виде <code>server:port</code>
        /// </summary>
        string ProxyServerReadable
        {
            // Read-only: it is derived from ProxyServer and ProxyPort, for example "proxy" and
            // "8080" give "proxy:8080".
            get;
        }
        #endregion

    }

}
