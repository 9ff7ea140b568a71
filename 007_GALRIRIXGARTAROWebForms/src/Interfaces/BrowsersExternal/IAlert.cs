/*
 * Declares message prompts; only AlertYesNo returns a result, a bool, and AlertError also takes
 * exception text.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface IAlert
    {
        void AlertInfo(string message);

        void AlertWarning(string message);

        bool AlertYesNo(string message);

        void AlertError(string message, string exeption);
    }
}
