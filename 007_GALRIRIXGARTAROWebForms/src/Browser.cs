/*
 * Keeps a shared pool of WebBrowser controls, one per nesting level, that grows only when needed,
 * so each window level reuses the same browser. The named properties map levels 0, 1 and 2 to
 * section, form and modal form.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using log4net;

namespace GALRIRIX.GARTARO.WebForms
{
    public class Browser
    {
        private static ILog log = LogManager.GetLogger(typeof (Browser));

        private static readonly List<WebBrowser> browsers = new List<WebBrowser>();

        public static WebBrowser SectionInstance
        {
            get { return GetInstance(0); }
        }

        public static WebBrowser FormInstance
        {
            get { return GetInstance(1); }
        }

        public static WebBrowser ModalFormInstance
        {
            get { return GetInstance(2); }
        }

        public static WebBrowser GetFormByLevelInstance(int level)
        {
            return GetInstance(level);
        }

        /// <summary>
        /// Appends new browsers until the index exists, so index 2 on an empty pool adds three. A
        /// negative index throws from the list indexer.
        /// </summary>
        private static WebBrowser GetInstance(int index)
        {
            if (browsers.Count < index + 1)
            {
                while (browsers.Count < index + 1)
                    browsers.Add(new WebBrowser());
                log.Info("Количество браузеров: " + browsers.Count);
            }
            else
            {
                log.Info("Количество браузеров: " + browsers.Count);
            }
            return browsers[index];
        }
    }
}
