/*
 * Declares three logging levels; only LogError also takes exception text as a separate string.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface ILog
    {
        void LogError(string message, string exeption);

        void LogDebug(string message);

        void LogInfo(string message);
    }
}
