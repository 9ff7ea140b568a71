// Stand-in for the Google Analytics usage tracking the program sends its screens and actions to:
// an outside service, so here every call does nothing and returns.
namespace GALRIRIX.GARTARO.Analytics
{
    /// <summary>
    /// Учет использования программы (экраны и действия пользователя)
    /// </summary>
    public class GoogleAnalytics
    {
        private static GoogleAnalytics _instance;

        public static GoogleAnalytics Instance
        {
            get { if (_instance == null) _instance = new GoogleAnalytics(); return _instance; }
        }

        public void SendScreen(string screenName)
        {
        }

        public void SendAction(string category, string action, string label = "")
        {
        }
    }
}
