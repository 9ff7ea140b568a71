/*
 * Declares a view contract exposed to COM through ComVisible(true): view name, view content, a
 * bool host check and a save taking JSON.
 */
using System.Runtime.InteropServices;

namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    [ComVisible(true)]
    public interface IView
    {
        string GetViewName();

        bool IsGARTARO();

        string GetViewContent();

        void SaveToGARTARO(string json);
    }
}
