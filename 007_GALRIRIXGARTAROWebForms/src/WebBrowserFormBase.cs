/*
 * Base for forms that show a web page in a docked WebBrowser and expose themselves to its script
 * through ObjectForScripting, so the page calls the public methods here and in subclasses. Those
 * methods show alerts and yes/no questions, inflect text by grammatical case, report screens to
 * analytics and fetch URLs for the page through AjaxRequest, using the configured proxy. On Load
 * the form limits the browser's context menu to input fields. Subclasses supply the form name, the
 * close behaviour and, where needed, a usage token.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using GALRIRIX.GARTARO.Common;
using log4net;

namespace GALRIRIX.GARTARO.WebForms
{
    [ComVisible(true)]
    public abstract class WebBrowserFormBase : Form
    {
        private readonly ILog _log;

        protected WebBrowser _webBrowser;

        /// <summary>
        /// One delegate instance is kept for the form's lifetime, so detaching it before attaching
        /// leaves a single subscription however often that is done.
        /// </summary>
        private readonly HtmlElementEventHandler _contextMenuHandler;

        /// <summary>The form's name for the page; a form may give its own.</summary>
        public virtual string GetFormName() { return Name; }

        /// <summary>Closes the form when the page asks; a form may do more.</summary>
        public virtual void CloseForm() { Close(); }

        public void ShowWarning(string messageText)
        {
            Alert.Warning(this, messageText);
        }

        public void ShowInfo(string messageText)
        {
            Alert.Info(this, messageText);
        }

        public void ShowErrorMessage(Exception ex)
        {
            Alert.ErrorMessage(this, ex);
        }

        public bool ShowYesNo(string messageText)
        {
            return Alert.YesNo(this, messageText);
        }

        /// <summary>
        /// The page sends the error text as a string, so it is wrapped in a new Exception for
        /// Alert.Error.
        /// </summary>
        public void ShowError(string message, string ex)
        {
            Alert.Error(message, new Exception(ex));
        }

        public bool IsGARTARO()
        {
            return true;
        }

        protected WebBrowser WebBrowser
        {
            get { return _webBrowser; }
        }

        /// <summary>
        /// Ключ для учета использования; формы с лицензией его переопределяют
        /// </summary>
        public virtual string GetToken()
        {
            return string.Empty;
        }

        public void SendScreenToGoogleAnalitycs(string screenName, params object[] args)
        {
            GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(screenName);
        }
        
        /// <summary>
        /// The case name must match a Padezh member exactly, since this Enum.Parse overload is
        /// case-sensitive; an unknown name throws ArgumentException.
        /// </summary>
        public string GetTextToPadezh(string text, string padezh)
        {
            Padezh parsedPadezh = (Padezh) Enum.Parse(typeof (Padezh), padezh);
            return StringUtils.GetTextToPadezh(text, parsedPadezh);
        }

        /// <summary>
        /// The handler must exist and the browser must be built before ObjectForScripting is set.
        /// Subclass constructors run their own setup after this.
        /// </summary>
        public WebBrowserFormBase()
        {
            _log = LogManager.GetLogger(typeof (WebBrowserFormBase));
            _contextMenuHandler = Document_ContextMenuShowing;
            InitializeComponent();
            _webBrowser.ObjectForScripting = this;
        }

        /// <summary>
        /// Skipped while the browser has no document.
        /// </summary>
        protected void SetContextMenuItemForInputElement()
        {
            if (_webBrowser.Document != null)
            {
                _webBrowser.Document.ContextMenuShowing -= _contextMenuHandler;
                _webBrowser.Document.ContextMenuShowing += _contextMenuHandler;
            }
        }

        protected void WebBrowserFormBase_Load(object sender, EventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        private void InitializeComponent()
        {
            _webBrowser = new WebBrowser();
            SuspendLayout();
            _webBrowser.Dock = DockStyle.Fill;
            _webBrowser.Location = new System.Drawing.Point(0, 0);
            _webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            _webBrowser.Name = "_webBrowser";
            _webBrowser.Size = new System.Drawing.Size(1135, 470);
            _webBrowser.TabIndex = 0;
            ClientSize = new System.Drawing.Size(1135, 470);
            Controls.Add(_webBrowser);
            Name = "WebBrowserFormBase";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Load += WebBrowserFormBase_Load;
            ResumeLayout(false);
        }

        private WebProxy CreateProxy(Settings settings)
        {
            return new WebProxy(settings.AProxyServer, settings.AProxyPort);
        }

        /// <summary>
        /// A 200 response is read whole; any other status is cut to at most its first 100 lines.
        /// </summary>
        private string ReadContent(HttpStatusCode status, StreamReader readStream)
        {
            if (HttpStatusCode.OK == status)
                return readStream.ReadToEnd();

            var sb = new StringBuilder();

            int counter = 0;
            while (counter < 100)
            {
                string readLine = readStream.ReadLine();

                if (null == readLine)
                    break;

                sb.AppendLine(readLine);
                counter++;
            }

            return sb.ToString();
        }

        /// <summary>
        /// Sends a GET, through the configured proxy when one is enabled. A WebException carrying a
        /// non-200 response yields that status, is logged and returns an error text. One with no
        /// response, such as a failed name lookup, yields BadRequest with the same text. Other
        /// exceptions propagate.
        /// </summary>
        private string GetUrlContent(string url, out HttpStatusCode status)
        {
            HttpWebRequest webRequest = (HttpWebRequest) WebRequest.Create(url);
            Settings instance = Settings.Instance;

            if (Settings.Instance.AUseProxy)
                webRequest.Proxy = CreateProxy(instance);

            try
            {
                using (var httpWebResponse = (HttpWebResponse) webRequest.GetResponse())
                using (Stream stream = httpWebResponse.GetResponseStream())
                using (var readStream = new StreamReader(stream, Encoding.UTF8))
                {
                    status = httpWebResponse.StatusCode;
                    return ReadContent(status, readStream);
                }
            }
            catch (WebException ex)
            {
                using (var response = (HttpWebResponse) ex.Response)
                if (response != null && response.StatusCode != HttpStatusCode.OK)
                {
                    status = response.StatusCode;
                    _log.Error(ex.Response, ex);
                    return "Ошибка доступа к удаленному серверу";
                }
            }
            status = HttpStatusCode.BadRequest;
            return "Ошибка доступа к удаленному серверу";
        }

        /// <summary>
        /// The argument is a JSON object whose url member holds the address, not a bare URL; a
        /// missing member throws KeyNotFoundException. The result is JSON such as {status: 404,
        /// content: error text}, with the status as a number.
        /// </summary>
        public string AjaxRequest(string url)
        {
            var serializer = new JavaScriptSerializer();
            var values = serializer.Deserialize<Dictionary<string, object>>(url);
            HttpStatusCode status = HttpStatusCode.InternalServerError;

            string text = GetUrlContent(values["url"].ToString(), out status);
            var result = new
                         {
                             status = (int) status,
                             content = text
                         };

            return new JavaScriptSerializer().Serialize(result);
        }

        /// <summary>
        /// Returning true lets the browser show its own menu, which happens only over an INPUT
        /// element. Elsewhere, or with no element under the pointer, the menu is suppressed.
        /// </summary>
        private static void Document_ContextMenuShowing(object s, HtmlElementEventArgs elementEventArgs)
        {
            HtmlElement elementFromPoint = ((HtmlDocument) s).GetElementFromPoint(elementEventArgs.ClientMousePosition);
            if (elementFromPoint != null)
                elementEventArgs.ReturnValue = elementFromPoint.TagName.Equals("INPUT");
            else
                elementEventArgs.ReturnValue = false;
        }
    }
}
