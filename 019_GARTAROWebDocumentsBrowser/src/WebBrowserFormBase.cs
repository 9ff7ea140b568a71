/*
 * Hosts a web browser that fills the form and exposes the form to page script. It lets the default
 * context menu appear only over INPUT elements, and re-attaches that rule on Load and after each
 * completed navigation.
 */
namespace GARTARO.Web.Documents.Browser
{
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>
    /// COM visibility is needed because the form is page script's ObjectForScripting.
    /// </summary>
    [ComVisible(true)]
    public class WebBrowserFormBase : Form
    {
        protected WebBrowser _webBrowser;
        private readonly HtmlElementEventHandler _contextEventHandler;
        public WebBrowserFormBase()
        {
            _contextEventHandler =
                (s, elementEventArgs) => {
                    var element = ((HtmlDocument)s).GetElementFromPoint(elementEventArgs.ClientMousePosition);
                    // A ReturnValue of false suppresses the menu, so a null element or any tag
                    // other than INPUT gets no menu.
                    elementEventArgs.ReturnValue = (element != null) && element.TagName.Equals("INPUT");
                };

            InitializeComponent();
            _webBrowser.ObjectForScripting = this;
            _webBrowser.DocumentCompleted += (s, e) => SetContextMenuItemForInputElement();
        }

        protected void SetContextMenuItemForInputElement()
        {
            if (_webBrowser.Document != null)
            {
                // Removing the handler first keeps a single subscription when Load and
                // DocumentCompleted both reach the same document.
                _webBrowser.Document.ContextMenuShowing -= _contextEventHandler;
                _webBrowser.Document.ContextMenuShowing += _contextEventHandler;
            }
        }

        protected void WebBrowserFormBase_Load(object sender, System.EventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        /// <summary> 
        /// Требуемый метод для поддержки конструктора — не изменяйте 
        /// содержимое этого метода с помощью редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this._webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // _webBrowser
            // 
            this._webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this._webBrowser.Location = new System.Drawing.Point(0, 0);
            this._webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this._webBrowser.Name = "_webBrowser";
            this._webBrowser.Size = new System.Drawing.Size(1135, 470);
            this._webBrowser.TabIndex = 0;
            //
            // WebBrowserFormBase
            // 
            this.ClientSize = new System.Drawing.Size(1135, 470);
            this.Controls.Add(this._webBrowser);
            this.Name = "WebBrowserFormBase";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Load += new System.EventHandler(this.WebBrowserFormBase_Load);
            this.ResumeLayout(false);
        }
    }
}
