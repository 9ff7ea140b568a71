using System.Windows.Forms;

namespace GALRIRIX.GARTARO.WebForms.Helpers
{
    /// <summary>
    /// Which elements of a page keep the browser's own context menu: input fields only (as the
    /// forms of WebBrowserFormBase do), so that text can be pasted into them.
    /// </summary>
    public static class ContextMenuHelper
    {
        public static bool IsHtmlElementContextMenuAvailable(HtmlElement element)
        {
            return element != null && element.TagName.Equals("INPUT");
        }
    }
}
