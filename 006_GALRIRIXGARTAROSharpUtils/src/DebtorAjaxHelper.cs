using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GALRIRIX.GARTARO.SharpUtils
{
    /// <summary>
    /// Ajax bridge of the debtor page: the same request loop as the creditor page, answering into
    /// the browser that shows the debtor's physical properties.
    /// </summary>
    [ComVisible(true)]
    public class DebtorAjaxHelper : CreditorAjaxHelper
    {
        public DebtorAjaxHelper(WebBrowser browser, object options) : base(browser, options)
        {
        }
    }
}
