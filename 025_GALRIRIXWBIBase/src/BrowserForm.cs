/*
 * Window hosting the WebBrowser that actions drive, plus a read-only info line. The
 * DocumentCompleted handler passed in is attached at construction. Navigation and ExecuteAction
 * both clear the info line, and CheckUrl compares the current page with the current action's
 * CheckUrl through m_Controller.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.WBI.Base
{
    public class BrowserForm : Form
    {
        bool flagOfClosingFromController = false;
        public BaseActionController m_Controller = null;
        public WebBrowser m_browser;
        public TextBox m_infoBox;
        private System.ComponentModel.IContainer components = null;
        private Label loadingMessage_label;
        private TextBox infoBox;
        private WebBrowser Browser_;

        public BrowserForm(Action<object, EventArgs> DocumentCompltHandlr)
        {
            InitializeComponent();
            
            // The caller's Action delegate is adapted to the WebBrowser event handler type through
            // its Invoke method.
            Browser_.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(DocumentCompltHandlr.Invoke);
            Browser_.Navigating += new WebBrowserNavigatingEventHandler(m_browser_Navigating);
            m_infoBox = this.infoBox;
            Browser_.ScriptErrorsSuppressed = true;

            this.infoBox.ReadOnly = true;
            m_browser = Browser_;
        }

        public void ExecuteAction(object aAction)
        {
            this.infoBox.Text = "";
        }

        void m_browser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            this.infoBox.Text = "";
        }

        /// <summary>
        /// True when the current action has no CheckUrl or it equals the browser's Url string
        /// exactly; m_Controller, its chain and a loaded Url must be non-null.
        /// </summary>
        public bool CheckUrl()
        {   
            if (!string.IsNullOrEmpty(this.m_Controller.CurrentActionChain.CurrentAction.CheckUrl))
            {
                if (!string.Equals(this.m_Controller.CurrentActionChain.CurrentAction.CheckUrl, this.m_browser.Url.ToString()))
                {
                    return false;
                }
            }
            return true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BrowserForm));
            this.loadingMessage_label = new Label();
            this.infoBox = new TextBox();
            this.Browser_ = new WebBrowser();
            this.SuspendLayout();
            // 
            // loadingMessage_label
            // 
            this.loadingMessage_label.Anchor = AnchorStyles.None;
            this.loadingMessage_label.AutoSize = true;
            this.loadingMessage_label.BackColor = Color.White;
            this.loadingMessage_label.Font = new Font("Segoe UI", 15.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.loadingMessage_label.Location = new Point(326, 361);
            this.loadingMessage_label.Name = "loadingMessage_label";
            this.loadingMessage_label.Size = new Size(391, 30);
            this.loadingMessage_label.TabIndex = 7;
            this.loadingMessage_label.Text = "Идет загрузка. Пожалуйста, подождите";
            this.loadingMessage_label.Visible = false;
            // 
            // infoBox
            // 
            this.infoBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.infoBox.Location = new Point(12, 9);
            this.infoBox.Name = "infoBox";
            this.infoBox.Size = new Size(1018, 20);
            this.infoBox.TabIndex = 10;
            // 
            // Browser_
            // 
            this.Browser_.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.Browser_.Location = new Point(12, 35);
            this.Browser_.MinimumSize = new Size(20, 20);
            this.Browser_.Name = "Browser_";
            this.Browser_.Size = new Size(1018, 706);
            this.Browser_.TabIndex = 11;
            // 
            // BrowserForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = Color.MediumSeaGreen;
            this.ClientSize = new Size(1042, 753);
            this.Controls.Add(this.Browser_);
            this.Controls.Add(this.infoBox);
            this.Controls.Add(this.loadingMessage_label);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new Size(1050, 780);
            this.Name = "BrowserForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Заполнение полей на сайтах данными из программы ПАУ";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
