using System;
using System.Text;
using System.IO;
using System.Web;
using System.Windows.Forms;
using System.Timers;
using GALRIRIX.GARTARO.Analytics.API;
using System.Runtime.InteropServices;
using log4net;
using GALRIRIX.GARTARO.Common;

namespace GALRIRIX.GARTARO.Analytics.Forms
{
    public partial class Browser : WebBrowser
    {
        #region Objects

        /// <summary>
        /// Logger shared by every Browser instance; records navigation URLs, status text, navigate
        /// failures and network errors.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(Browser));

        /// <summary>
        /// Lazily created singleton; BrowserInstance creates it on first read and ResetContent
        /// reads it directly, so ResetContent throws if called before any instance exists.
        /// </summary>
        private static Browser _instance = null;
        /// <summary>
        /// Shared timer; BrowserDocumentCompleted stops it on every completed load.
        /// </summary>
        private static System.Timers.Timer _reloadTimer = new System.Timers.Timer();

        /// <summary>
        /// Last URL that was not the disconnect page; the reconnect button navigates back to it.
        /// Starts empty, and an empty value makes the reconnect click do nothing.
        /// </summary>
        private string lastNavigatingUrl;
        #endregion

        #region Methods

        /// <summary>
        /// Sets a process-wide urlmon session option; ANSI marshalling means the buffer length
        /// passed is the character count of the string.
        /// </summary>
        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern int UrlMkSetSessionOption(
                            int dwOption,
                            string pBuffer,
                            int dwBufferLength,
                            int dwReserved);


        /// <summary>
        /// Option code passed to UrlMkSetSessionOption to replace the User-Agent header for the
        /// whole process.
        /// </summary>
        const int URCTID_USERAGENT = 268435457;

        /// <summary>
        /// Событие показа страницы пользователя
        /// </summary>
        public event EventHandler IsPersonalPage;

        /// <summary>
        /// Событие показа страницы регистрации пользователя
        /// </summary>
        public event EventHandler IsUserRegistrationPage;


        /// <summary>
        /// Событие показа главной страницы
        /// </summary>
        public event EventHandler IsMainPage;

        /// <summary>
        /// Событие показа страницы входа пользователя
        /// </summary>
        public event EventHandler IsUserLoginPage;

        /// <summary>
        /// Событие открытия полной карточки
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_1;

        /// <summary>
        /// Событие открытия сокращенной карточки
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_2;

        /// <summary>
        /// Событие открытия карточки "ОГРН"
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_3;

        /// <summary>
        /// Событие открытия карточки "Отчет о финансовых результатах"
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_4;

        /// <summary>
        /// Событие открытия карточки "Госконтракты"
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_5;

        /// <summary>
        /// Событие выхода пользователя из аккаунта
        /// </summary>
        public event EventHandler OnLogout;

        /// <summary>
        /// Переопределенный метод перехода по ссылке 
        /// </summary>
        /// <param name="url">адрес страницы</param>
        public new void Navigate(string url)
        {
            // The catch retries once after pumping messages; a second failure is only logged.
            try
            {
                base.Navigate(url);
            }
            catch (Exception e)
            {
                log.Error(e.ToString());
                // Pumps pending window messages before the retry, so UI events can run
                // re-entrantly in the middle of this call.
                Application.DoEvents();
                try
                {
                    base.Navigate(url);
                }
                catch (Exception retryError)
                {
                    log.Error(retryError.ToString());
                }
            }
        }

        /// <summary>
        /// Переопределенный метод перехода по ссылке
        /// </summary>
        /// <param name="url">адрес страницы</param>
        public new void Navigate(Uri url)
        {
            // Throws NullReferenceException on a null Uri. OriginalString keeps the text exactly
            // as given, without normalising it.
            Navigate(url.OriginalString);
        }

        /// <summary>
        /// Not thread-safe; it must be used from the UI thread. The setter can replace or clear the
        /// instance, and a later read after null creates a new one.
        /// </summary>
        public static Browser BrowserInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new Browser();
                }

                return _instance;
            }
            set
            {
                _instance = value;
            }
        }

        /// <summary>
        /// Событие смены текста строки состояния
        /// </summary>
        /// <param name="sender">источник события</param>
        /// <param name="e">параметры события</param>
        public void BrowserStatusTextChanged(object sender, EventArgs e)
        {
            // Skips empty status text so the debug log only gets real status changes.
            if (!String.IsNullOrEmpty(this.StatusText))
            {
                log.Debug("StatusText. " + this.StatusText);
            }
        }

        /// <summary>
        /// Конструктор класса Browser
        /// </summary>
        private Browser()
        {
            // Starts empty so that reconnect does nothing until some real page has begun
            // navigating.
            lastNavigatingUrl = String.Empty;

            // Double buffering cuts flicker while pages repaint.
            this.DoubleBuffered = true;

            //сообщение о смене URL
            this.StatusTextChanged += BrowserStatusTextChanged;

            //обработчик режима театра
            var ActiveX = this.ActiveXInstance as SHDocVw.WebBrowser;
            if (ActiveX != null)
            {
                // The handler is attached only when the underlying ActiveX object can be cast to
                // SHDocVw.WebBrowser; otherwise theater-mode events are not hooked.
                ActiveX.OnTheaterMode += new SHDocVw.DWebBrowserEvents2_OnTheaterModeEventHandler(OnTheaterMode);
            }

            //Обработчик контекстного меню
            show_context_menu = new HtmlElementEventHandler(on_before_show_context_menu);

            //подавление сообщений об ошибках скриптов
            this.ScriptErrorsSuppressed = true;

            //создание обработчика окончательной загрузки страницы 
            this.DocumentCompleted -= this.BrowserDocumentCompleted;
            // Removing before adding keeps exactly one subscription even if this code runs again.
            this.DocumentCompleted += this.BrowserDocumentCompleted;

            //создание обработчика начала загрузки страницы
            this.Navigating -= this.BrowserNavigating;
            // Same remove-then-add pattern, so each navigation is recorded once.
            this.Navigating += this.BrowserNavigating;

            // Pumping messages on every progress step keeps the window responsive during loads,
            // but other handlers can run re-entrantly here.
            this.ProgressChanged += new WebBrowserProgressChangedEventHandler((object sender, WebBrowserProgressChangedEventArgs args) =>
            {
                // The same DoEvents re-entrancy applies to any handler that runs from this call.
                Application.DoEvents();
            });

            //установка User-Agent
            this.SetUserAgent();

            //привязка внешних функций для скриптов страницы
            this.ObjectForScripting = new ExternalFunctions(log);

            //сброс открытых в ней страниц
            Navigate("about:blank");
        }

        /*
         * UserAgent
         */
        void SetUserAgent()
        {
            // Advertises MSIE 8.0 / Trident 4.0 and appends the product version, so the server can
            // recognise this client.
            string userAgent = @"Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0; PAUAnalytics " + Settings.Instance.PRODUCT_VERSION_FULL + ")"; // This is IE8 useragent
            // Must run before the first Navigate. The setting is process-wide and affects every
            // WebBrowser in the application.
            UrlMkSetSessionOption(URCTID_USERAGENT, userAgent, userAgent.Length, 0);
        }

        /// <summary>
        /// Блокировка клавиши Backspace вне полей ввода
        /// </summary>
        /// <param name="msg">сообщение окна</param>
        /// <returns>обработано ли сообщение</returns>
        public override Boolean PreProcessMessage(ref Message msg)
        {
            // 0x100 is WM_KEYDOWN and 8 is VK_BACK. Backspace is swallowed outside INPUT, TEXTAREA
            // and editable elements so it does not act as history-back.
            if (msg.Msg == 0x100 && msg.WParam == (IntPtr)8)
            {
                // When the document or its active element is missing, the key goes on to the
                // default processing.
                if (this.Document != null && this.Document.ActiveElement != null && this.Document.ActiveElement.TagName != "INPUT"
                    && this.Document.ActiveElement.TagName != "TEXTAREA"
                    && !String.Equals(this.Document.ActiveElement.GetAttribute("contentEditable"), "true", StringComparison.OrdinalIgnoreCase))
                {
                    // Returning true marks the message as handled, so the control never sees the
                    // key.
                    return true;
                }
            }
            // Every other key, and Backspace inside an editable field, keeps the default processing.
            return base.PreProcessMessage(ref msg);
        }

        /// <summary>
        /// Обработчик начала перехода - сохранение URL последней страницы открытой в браузере. После переподключения можно вернуться к странице "кнопка назад"
        /// </summary>
        /// <param name="sender">источник события</param>
        /// <param name="e">параметры перехода</param>
        private void BrowserNavigating(Object sender, WebBrowserNavigatingEventArgs e)
        {
            // Never records the disconnect page itself, so reconnecting cannot land back on the
            // error page.
            if (e.Url.AbsoluteUri.IndexOf(APIStorageLinks.PathDisconect, StringComparison.OrdinalIgnoreCase) < 0)
            {
                log.Debug(e.Url.AbsoluteUri);
                lastNavigatingUrl = e.Url.AbsoluteUri;
            }
        }

        /// <summary>
        /// Событие ошибки браузера (когда отсутствует подключение к сети)
        /// </summary>
        private void OnNavigateError(Object pdisp, ref Object url, ref Object frame, ref Object statusCode, ref Boolean cancel)
        {
            // Network-error path: it wires the reconnect handler first and then shows the local
            // disconnect page.
            log.Info("NavigateError: " + statusCode + " url: " + url);
            SetEventHtmlErrorReconnect();
            // Navigating starts a new load; the reconnect button is wired in the Navigated handler
            // once the page exists.
            Navigate(Browser.GetErrorUrl());
        }

        /// <summary>
        /// Подключить обработчик ошибки перехода (когда отсутствует подключение к сети)
        /// </summary>
        public void SetErrorNavigate()
        {
            var ActiveX = this.ActiveXInstance as SHDocVw.WebBrowser;
            if (ActiveX != null)
            {
                ActiveX.NavigateError -= OnNavigateError;
                ActiveX.NavigateError += OnNavigateError;
            }
        }

        /// <summary>
        /// Подключить обработчик перехода для страницы отключения
        /// </summary>
        public void SetEventHtmlErrorReconnect()
        {

            // Remove-then-add keeps a single subscription across repeated errors.
            this.Navigated -= OnDisconnectPageNavigated;
            this.Navigated += OnDisconnectPageNavigated;
        }

        /// <summary>
        /// Событие ошибки браузера (Доп событие, когда отсутствует подключение к сети)
        /// </summary>
        private void OnDisconnectPageNavigated(Object sender, WebBrowserNavigatedEventArgs e)
        {
            // Runs after every later navigation too, because this handler is never removed; it
            // only finds the button when the page has one.
            SetErrorReconnect();
        }

        /// <summary>
        /// Получение адреса страницы отключения
        /// </summary>
        /// <returns>адрес локальной страницы отключения</returns>
        public static string GetErrorUrl()
        {
            // The disconnect page lives on disk next to the executable, so it loads without a
            // network.
            string PathDisconect = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
            string currLocalTestFile = System.IO.Path.Combine(PathDisconect, "html/Disconnect/disconnect.html");

            var disconectFile = new Uri(currLocalTestFile, UriKind.Absolute);
            // Uri.ToString returns the file: form, which IsLocalFile detects.
            return disconectFile.ToString();
        }

        /// <summary>
        /// Подключение обработчика событий для кнопки переподключения на странице отключения
        /// </summary>
        public void SetErrorReconnect()
        {
            HtmlDocument doc = this.Document;
            if (doc != null)
            {

                // Element id used on the disconnect page for the reconnect button.
                HtmlElement con = doc.GetElementById("pau-reconnect");

                if (con != null)
                {
                    // SafeSetLinkHandler keeps the click handler from being attached twice across
                    // repeated loads.
                    SafeSetLinkHandler(con, new HtmlElementEventHandler(OnReconnectClick));
                }
            }
        }

        /// <summary>
        /// Событие нажатия на кнопку перезагрузки в случае отсутствия сети
        /// </summary>
        private void OnReconnectClick(Object sender, HtmlElementEventArgs e)
        {
            // Does nothing if no remote page has been visited yet.
            if (!String.IsNullOrEmpty(lastNavigatingUrl))
            {
                Navigate(lastNavigatingUrl);
            }
        }

        /// <summary>
        /// Проверка переданного URL, соответствует ли URL локальному файлу
        /// </summary>
        /// <param name="url">URL String для проверки</param>
        /// <returns>Является ли URL локальным файлом</returns>
        public Boolean IsLocalFile(String url)
        {
            // Case-sensitive prefix test; "FILE:" is not treated as local. Throws on null.
            return url.StartsWith("file:");
        }

        /// <summary>
        /// Отобразить страницу отключения 
        /// </summary>
        public void ShowDisconnectedHtml()
        {
            // Skips local pages, which includes the disconnect page, so it is not reloaded over
            // itself.
            if (this.Url != null && !IsLocalFile(this.Url.OriginalString))
            {
                // получаем ссылку текущей страницы
                string url = BrowserInstance.Url.ToString();
                // Reads through BrowserInstance, not this, so it acts on the singleton, which may
                // differ from this object if the setter replaced it.
                if (url.IndexOf(APIStorageLinks.PathDisconect, StringComparison.OrdinalIgnoreCase) < 0)
                {

                    BrowserInstance.SetEventHtmlErrorReconnect();
                    BrowserInstance.Navigate(Browser.GetErrorUrl());
                }
            }
        }

        /// <summary>
        /// Сбросить текст открытой страницы
        /// </summary>
        public static void ResetContent()
        {
            // Throws if no instance has ever been created.
            if (_instance.Document != null && _instance.Document.Body != null)
                _instance.Document.Body.InnerText = string.Empty;
        }
        #endregion

        /// <summary>
        /// Событие окончательной загрузки страницы 
        /// </summary>
        private void BrowserDocumentCompleted(Object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // Stops any pending reload once a page has finished loading.
            _reloadTimer.Stop();

            //Сохранение cookie
            this.SaveCookie();

            // Passes the cookies to the API client so its requests share the browser session.
            AnalyticsAPI.Instance.Cookie = _cookieString;

            // оповещение о типе открытой страницы
            if (IsPersonalPage != null && this.Url.OriginalString.IndexOf(APIStorageLinks.LinkPersonal) > 0)
            {
                IsPersonalPage(this, EventArgs.Empty);
            }

            if (IsUserRegistrationPage != null && this.Url.OriginalString.IndexOf(APIStorageLinks.LinkUserRegistration) > 0)
            {
                IsUserRegistrationPage(this, EventArgs.Empty);
            }

            if (this.IsUserLoginPage != null && this.Url.OriginalString.IndexOf(APIStorageLinks.LinkUserLogin) > 0)
            {
                IsUserLoginPage(this, EventArgs.Empty);
            }

            // The main-page test uses >= 0 (the site prefix can sit at position 0), while the path
            // tests use > 0, because those paths follow the host.
            if (this.IsMainPage != null && this.Url.OriginalString.IndexOf(APIStorageLinks.LinkUrl) >= 0)
            {
                IsMainPage(this, EventArgs.Empty);
            }


            // если отображается офисное пространство
            if (Url.OriginalString.IndexOf(APIStorageLinks.LinkUrl) >= 0)
            {
                // Обработка безопасных ссылок при отображении офисного пространства
                this.SafeBrowserRequestEvents();
            }

            // если документ загружен
            if (this.Document != null)
            {
                //ставим фокус
                this.Document.Focus();
            }

            // если документ загружен 
            // и событие "Выход из аккаунта" подписано  
            if (this.Document != null && OnLogout != null)
            {
                // если кнопка "Выход из аккаунта" есть на странице
                HtmlElement link = this.Document.GetElementById("analytics_logout");
                // Rewired on every load because each new document has new elements.
                if (link != null)
                {
                    // подключить обработчик события клика на ссылке 
                    Browser.SafeSetLinkHandler(link, OnLogoutClick);
                }
            }

            // если документ загружен 
            if (this.Document != null)
            {
                // подключить обработчик вывода контекстного меню
                SetShowContextMenu();
            }
        }

        /// <summary>
        /// Remove-then-add, because DocumentCompleted fires on every load and can fire more than
        /// once per page.
        /// </summary>
        private void SetShowContextMenu()
        {
            this.Document.ContextMenuShowing -= show_context_menu;
            this.Document.ContextMenuShowing += show_context_menu;
        }

        /// <summary>
        /// Обработка событий выхода из аккаунта 
        /// Подключение события выхода из аккаунта
        /// </summary>
        /// <param name="sender">источник события</param>
        /// <param name="e">параметры события</param>
        void OnLogoutClick(Object sender, HtmlElementEventArgs e)
        {
            if (OnLogout != null)
            {
                OnLogout(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Обработка событий отображения безопасных ссылок при отображении офисного пространства
        /// </summary>
        private void SafeBrowserRequestEvents()
        {
            // если кнопка открыть карточку1 есть на странице
            HtmlElement link = this.Document.GetElementById("pau-opendoc-type1");
            // Each card button is optional; a missing id is skipped. Passing a null event (no
            // subscribers) attaches nothing useful.
            if (link != null)
            {
                // подключить обработчик события клика на ссылке 
                SafeSetLinkHandler(link, OnClickOpenExample_1);
            }

            // если кнопка открыть карточку2 есть на странице
            link = this.Document.GetElementById("pau-opendoc-type2");
            if (link != null)
            {
                // подключить обработчик события клика на ссылке 
                SafeSetLinkHandler(link, OnClickOpenExample_2);
            }

            // если кнопка открыть карточку3 есть на странице
            link = this.Document.GetElementById("pau-opendoc-type3");
            if (link != null)
            {
                // подключить обработчик события клика на ссылке 
                SafeSetLinkHandler(link, OnClickOpenExample_3);
            }

            // если кнопка открыть карточку4 есть на странице
            link = this.Document.GetElementById("pau-opendoc-type4");
            if (link != null)
            {
                // подключить обработчик события клика на ссылке 
                SafeSetLinkHandler(link, OnClickOpenExample_4);
            }

            // если кнопка открыть карточку5 есть на странице
            link = this.Document.GetElementById("pau-opendoc-type5");
            if (link != null)
            {
                // подключить обработчик события клика на ссылке 
                SafeSetLinkHandler(link, OnClickOpenExample_5);
            }
        }

        public void SaveCookie()
        {
            // Starts with a 1024-character buffer. If the cookie string is longer, InternetGetCookie
            // reports the required size and the call is repeated with a buffer of that size.
            int capacity = 1024;
            StringBuilder cookieData = new StringBuilder(capacity);
            // On any other failure the builder stays empty and the stored cookie becomes empty.
            if (!InternetGetCookie(this.Url.ToString(), null, cookieData, ref capacity) && capacity > cookieData.Capacity)
            {
                cookieData = new StringBuilder(capacity);
                InternetGetCookie(this.Url.ToString(), null, cookieData, ref capacity);
            }
            _cookieString = cookieData.ToString();
        }

        /*
         * Return cookiestring to cookie received by server
         */
        public static string CookieString
        {
            get
            {
                return _cookieString;
            }
        }

        /*
         * Sets the click handler of a link, removing it first
         * so that it is not attached twice
         */
        public static void SafeSetLinkHandler(HtmlElement link, HtmlElementEventHandler handler)
        {
            // нужно для того, чтобы несколько раз не подключать обработчик

            // Если событие удалить обработчик события {link.Click - handler} 
            // {нулевая ссылка}/ Что произойдет когда будет удалено несуществующее событие ? ничего
            link.Click -= handler;

            // подключить обработчик события link.Click += handler 
            link.Click += handler;
        }

        /// <summary>
        /// Преобразование экранированных символов в escape-последовательность
        /// </summary>
        /// <param name="text"> вводимый String </param>
        /// <returns> результат функции с escape-последовательностью </returns>
        public static string GetInHtmlSpecial(string text)
        {
            // This is URL encoding, not HTML escaping; spaces become '+'. Suitable for
            // query-string values.
            return HttpUtility.UrlEncode(text);
        }

        /// <summary>
        /// Преобразование html-кода в текст
        /// </summary>
        /// <param name="html"> вводимый String </param>
        /// <returns> результат функции с декодированным текстом</returns>
        public static string HtmlDecode(string html)
        {
            return HttpUtility.HtmlDecode(html);
        }

        /// <summary>
        /// Преобразование текста в html-код
        /// </summary>
        /// <param name="html"> вводимый String </param>
        /// <returns> результат функции с html-кодом</returns>
        public static string HtmlEncode(string html)
        {
            return HttpUtility.HtmlEncode(html);
        }

        /// <summary>
        /// Kept as one delegate instance so that -= in SetShowContextMenu matches the += and
        /// removes it.
        /// </summary>
        private HtmlElementEventHandler show_context_menu;
        /*
         * Context menu handler: the menu is shown only over
         * input elements
         */
        static void on_before_show_context_menu(Object s, HtmlElementEventArgs elementEventArgs)
        {
            // The sender of ContextMenuShowing is the HtmlDocument, so this cast holds for that
            // event.
            HtmlDocument d = (HtmlDocument)s;
            // ReturnValue false cancels the menu; it is shown only over INPUT elements.
            var element = d.GetElementFromPoint(elementEventArgs.ClientMousePosition);
            if (element != null)
                elementEventArgs.ReturnValue = element.TagName.Equals("INPUT");
            else
                elementEventArgs.ReturnValue = false;
        }

        /*
         * Cookie string of the last loaded page and the
         * WinAPI function for reading it
         */
        static private string _cookieString = String.Empty;
        /// <summary>
        /// SetLastError lets the caller read Marshal.GetLastWin32Error after a failure. size is in
        /// and out: buffer capacity in, required length out.
        /// </summary>
        [DllImport("wininet.dll", SetLastError = true)]
        public static extern bool InternetGetCookie(string url,
            string cookieName,
            StringBuilder cookieData,
            ref int size);
    }
}
