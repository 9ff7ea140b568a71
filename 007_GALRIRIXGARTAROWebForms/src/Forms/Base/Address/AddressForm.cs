/*
 * Modal dialog that edits one address inside a web page. The page reads the view name and the
 * incoming address string through script calls on this form. It hands the edited string back
 * through OKCloseForm, which stores it and closes with OK. CloseForm closes with Cancel, and
 * Escape closes directly.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GALRIRIX.GARTARO.Model.Base;
using GALRIRIX.GARTARO.WebForms.Helpers;

namespace GALRIRIX.GARTARO.WebForms.Forms.Base.Address
{
    [ComVisible(true)]
    public class AddressForm : WebBrowserFormBase, IExternalAddressDialog
    {
        public AddressModel AddressModel { get; set; }

        public string AddressModelString { get; set; }

        public override string GetFormName()
        {
            return "addressDialog";
        }

        public string GetViewName()
        {
            return "SAddress";
        }

        public string GetViewContent()
        {
            return AddressModelString;
        }

        /// <summary>
        /// After OK, AddressModelString holds the page's string; on cancel it keeps the value given
        /// to the constructor.
        /// </summary>
        public void OKCloseForm(string addressModel)
        {
            AddressModelString = addressModel;
            DialogResult = DialogResult.OK;
            Close();
        }

        public override void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public AddressForm(string addressModel)
        {
            InitializeComponent();
            AddressModelString = addressModel;

            // Leaves script error dialogs visible for this page.
            _webBrowser.ScriptErrorsSuppressed = false;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            _webBrowser.PreviewKeyDown += new PreviewKeyDownEventHandler(AddressForm_PreviewKeyDown);
            Width = 505;
            Height = 432;
            _webBrowser.ObjectForScripting = this;

            VerticalScroll.Enabled = false;
            HorizontalScroll.Enabled = false;

            // Navigation starts last, after ObjectForScripting is set, so the loaded page can call
            // back into this form.
            NavigateToContent();
        }

        private void NavigateToContent()
        {
            _webBrowser.Navigate(PathHelper.Index);
        }
        private void InitializeComponent()
        {
            SuspendLayout();
            // 
            // AddressForm
            // 
            Name = "Адрес";
            ResumeLayout(false);
        }

        private void AddressForm_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Key value 27 is Escape.
            if (e.KeyValue == 27)
            {
                Close();
            }
        }

    }
}
