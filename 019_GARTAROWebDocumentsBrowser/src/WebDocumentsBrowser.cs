/*
 * Runs a dialog whose embedded browser loads a local HTML page and serves as that page's scripting
 * object. Script in the page calls the public methods here to read document data, pick contacts,
 * print, open Word or close the window. The full constructor resolves the procedure ID, parses the
 * default content JSON once, and defers page navigation to form Load. Printing and Word export
 * write HTML supplied by the page to a temporary file and pass its path to ComBO.
 */
namespace GARTARO.Web.Documents.Browser
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;
    using System.Windows.Forms;
    using log4net;
    using GALRIRIX.GARTARO.Data;
    using GALRIRIX.GARTARO.Data.BO;
    using GALRIRIX.GARTARO.Model.Assembly;
    using GALRIRIX.GARTARO.Model.Assembly.Interfaces;
    using GALRIRIX.GARTARO.Model.Assembly.JsonFactory;
    using GALRIRIX.GARTARO.Reports.BO;
    using GALRIRIX.GARTARO.UIBase.Lookup;
    using GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web.Script.Serialization;
    using System.Text;
    using Interfaces;
    using System.Data.OleDb;
    using WebBrowserFormBase = GALRIRIX.GARTARO.WebForms.WebBrowserFormBase;

    /// <summary>
    /// ComVisible lets the page's script reach these public methods through the scripting object.
    /// </summary>
    [ComVisible(true)]
    public class WebDocumentsBrowser : WebBrowserFormBase, IWebDocumentsExternal
    {
        /// <summary>
        /// журнал событий
        /// </summary>
        readonly ILog _log = LogManager.GetLogger(typeof(WebDocumentsBrowser));

        private Guid _documentID;

        private object _documentWithDefaultContent;
        private readonly Guid _documentManagerProcedureID;
        private readonly Guid _procedureID;

        /// <summary>
        /// Для печати старых документов
        /// </summary>
        public WebDocumentsBrowser(string documentID)
        {
            // Only the document ID is set here, and new Guid throws FormatException if the string
            // is not a GUID.
            _documentID = new Guid(documentID);
        }

        /// <summary>
        /// Новое окно печати документов
        /// </summary>
        public WebDocumentsBrowser(string documentID,
            Guid managerProcedureID,
            string content)
        {
            this._documentID = new Guid(documentID);
            this._documentManagerProcedureID = managerProcedureID;
            // The procedure ID is taken from the first ManagerProcedure row returned for the
            // manager procedure ID.
            this._procedureID = ManagerProcedureBO.GetByManProcId(this._documentManagerProcedureID, null).ManagerProcedure[0].procedure_id;

            // DeserializeObject turns the JSON into dictionaries, arrays and primitives, which are
            // kept so that GetContent can return them under data without parsing again.
            this._documentWithDefaultContent =
                new JavaScriptSerializer().DeserializeObject(content);

            InitializeComponent();

            // Page script calls this form's public methods through this object; with
            // ScriptErrorsSuppressed set to false, script error dialogs stay visible.
            this._webBrowser.ObjectForScripting = this;
            this._webBrowser.ScriptErrorsSuppressed = false;
            // Navigation to the index page is deferred to the form's Load event.
            this.Load += new EventHandler(this.LoadIndexPage);
            this._webBrowser.DocumentCompleted += (s, e) => SetContextMenuItemForInputElement();


        }

        public string GetDocumentID()
        {
            return this._documentID.ToString();
        }

        public string GetProcedureID()
        {
            return this._procedureID.ToString();
        }

        /// <summary>
        /// Определяем, что сценарий работает в GARTARO
        /// </summary>
        /// <returns></returns>
        public bool IsGARTARO()
        {
            return true;
        }

        /// <summary>
        /// получить печатные данные для документа (назначения и т п)
        /// </summary>
        /// <returns>JSON String</returns>
        public string GetContent()
        {
            // A new collector is created on every call, and nothing is cached.
            IContentCollector contentCollector =
                new ContentCollector(this._documentManagerProcedureID);

            // The result has the shape {data: stored default content, common: collected content}
            // and is serialized to one JSON string.
            var result = new
            {
                data = this._documentWithDefaultContent,
                common = contentCollector.GetContent()
            };

            return new JavaScriptSerializer().Serialize(result);
        }

        /// <summary>
        /// получить пользовательские печатные данные для документовов (комментарии, голоса за бюллетени и т п)
        /// </summary>
        /// <returns>JSON String</returns>
        public string GetCustomContent(string contentSource, string args)
        {
            IContentCollector contentCollector = null;
            IDictionary<string, string> argsDictionary = new Dictionary<string, string>();


            // Null or empty args leave an empty dictionary; otherwise args is read as a JSON
            // object such as {"a":"1"}.
            if (!string.IsNullOrEmpty(args))
            {
                argsDictionary =
                    new JavaScriptSerializer().Deserialize<IDictionary<string, string>>(args);
            }

            // Only notifyPack creates a collector; bulletinPack, voteList and any other name leave
            // it null.
            switch (contentSource)
            {
                case "notifyPack":
                    contentCollector =
                        new NotifyPackContentCollector(argsDictionary);
                    break;
                case "bulletinPack":
                    break;
                case "voteList":
                    break;
            }

            // With no collector the output is {"customData":{}}, so the page always receives the
            // customData key.
            var result = new
            {
                customData = contentCollector != null ?
                    contentCollector.GetContent() : new { }
            };

            return new JavaScriptSerializer().Serialize(result);
        }

        public string SelectWithLookup()
        {
            var contactSettings =
                new LookupSettings(
                    "Выбор контрагента", 
                    new[] { LSuiteFilters.ContactsAndChildren },
                    TypeLookup.Lookup);

            var addContactLookup = new FormLookup(contactSettings);
            // ShowDialog blocks until the lookup closes, and only an OK result returns data.
            if (addContactLookup.ShowDialog() == DialogResult.OK)
            {
                // The selected rows are cast to contact rows and serialized as a JSON array; a
                // cancelled lookup returns an empty string instead.
                var rows =
                    addContactLookup.MyState.get_SelectRows(false).Cast<ContactDS.ContactRow>();
                return new JavaScriptSerializer().Serialize(rows);
            }

            return string.Empty;
        }

        public static string ApplicationPath
        {
            // Uses the directory of the executing assembly, so the HTML folder is found next to
            // the binaries whatever the working directory is.
            get { return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location); }
        }

        public static string WebDocIndexPath
        {
            get { return Path.Combine(ApplicationPath, @"html/Forms/Documents"); }
        }



        /// <summary> 
        /// Требуемый метод для поддержки конструктора — не изменяйте 
        /// содержимое этого метода с помощью редактора кода.
        /// </summary>
        public void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FastDoc
            // 
            this.ClientSize = new System.Drawing.Size(1200, 665);
            this.MinimumSize = new System.Drawing.Size(1024, 665);
            this.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Name = "FastDoc";
            this.Text = "Печать документов";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;


            this.ResumeLayout(false);

        }

        /// <summary>
        /// загрузить страницу с данными для задачи
        /// </summary>
        public void LoadIndexPage(object sender, EventArgs e)
        {
            // The path is absolute because it comes from the assembly location, as
            // UriKind.Absolute requires.
            string htmlPath = Path.Combine(WebDocIndexPath, "index.html");

            _webBrowser.Navigate(
                new Uri(htmlPath,
                        UriKind.Absolute));
        }

        /// <summary>
        /// Напечатать документ или документы
        /// </summary>
        /// <param name="content">данные для печати</param>
        public void PrintDocuments(string content)
        {
            // The file name is fixed, so every print overwrites the same temporary file, since
            // append is false.
            string fileName = "Название_документа_";

            string fullPath =
                Path.Combine(Path.GetTempPath(), string.Format("{0}.html", fileName));

            using (var stream = new StreamWriter(fullPath, false, System.Text.Encoding.UTF8))
            {
                stream.Write(content);
            }

            ComBO.PrintHtmlWordDocument(fullPath);
        }

        /// <summary>
        /// Открыть содержимое в Microsoft Word
        /// </summary>
        public void OpenWithMSWord(string content)
        {
            // The tick-count suffix gives each Word export its own temporary file name.
            string fileName = "Пакет_бюллетеней_" + DateTime.UtcNow.Ticks.ToString();

            string fullPath =
                Path.Combine(Path.GetTempPath(), string.Format("{0}.html", fileName));

            // The try/finally works like a using block: the writer is disposed, which flushes the
            // file, before HtmlToWord reads it.
            var stream = new StreamWriter(fullPath, false, System.Text.Encoding.UTF8);
            try
            {
                stream.Write(content);
            }
            finally
            {
                if (stream != null)
                    ((IDisposable)stream).Dispose();
            }

            // HtmlToWord receives the HTML file path, and the string it returns is passed on as
            // the document to open.
            string doc = ComBO.HtmlToWord(fullPath);
            ComBO.OpenWordDocument(doc);
        }

        /// <summary>
        /// Получить ответ от валидатора
        /// </summary>
        public string GetResponse(string url, string requestData)
        {
            // Always throws NotSupportedException.
            throw new NotSupportedException();
        }

        public override string GetFormName()
        {
            return this.Name;
        }

        public override void CloseForm()
        {
            // The override closes through CloseDialog, so it also reports Cancel.
            this.CloseDialog();
        }

        /// <summary>
        /// Закрыть окно
        /// </summary>
        public void CloseDialog()
        {
            // A ShowDialog caller receives Cancel when the window is closed this way.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }
    }
}
