/*
 * Registry of named check functions that ActionRule looks up by name and invokes. The singleton
 * fills itself with delegates to static methods on first access. The browser checks inject an
 * embedded script into the page and call its function, while LoadCountCheck keeps a per-sender
 * counter in ParamsVault.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

namespace GALRIRIX.WBI.Base
{
    public class ActionRulesFuncs : NamedParamList
    {
        static ActionRulesFuncs manager;
        public static ActionRulesFuncs Instance
        {
            get
            {
                // The constructor stores itself in manager, so only the first access builds the
                // list.
                return manager ?? new ActionRulesFuncs();
            }
        }
        private ActionRulesFuncs() 
        {
            manager = this;
            this.Add(new NamedParam("CheckExistID", new Func<WebBrowser,string,object>(CheckExistID)));
            this.Add(new NamedParam("CheckExistElByClass", new Func<WebBrowser, string, object>(CheckExistElByClass)));
            this.Add(new NamedParam("CheckLoadsCount", new Func<string, string, bool>(LoadCountCheck)));
            this.Add(new NamedParam("CheckHtmlInAtrByClassName", new Func<WebBrowser, string, string, object>(CheckHtmlInAtrByClassName)));
            this.Add(new NamedParam("CheckUrl", new Func<string, string, object>(CheckUrl)));
        }
        private static object CheckExistID(WebBrowser browser, string id)
        {           
            return  Utils.Instance.ExecScriptInPage(browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "CheckExistID.js"), "check", new string[]{ id });
        }
        private static object CheckExistElByClass(WebBrowser browser, string className)
        {
            return Utils.Instance.ExecScriptInPage(browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "CheckExistClass.js"), "check", new string[] { className });
        }

        /// <summary>
        /// A null result from the page becomes false.
        /// </summary>
        public static object CheckHtmlInAtrByClassName(WebBrowser brsr, string className, string innerHTML)
        {
            object result = Utils.Instance.ExecScriptInPage(brsr.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "CheckHtmlInAtrByClassName.js"), "checkHTML", new string[] { className, innerHTML });
            return result??false;
        }

        /// <summary>
        /// Counts calls per sender under a key built by GetFuncParamName, and returns true on the
        /// call whose count equals countShoud. Example with "3": the first call stores 1 and
        /// returns false, the second stores 2 and returns false, and the third reaches 3 and
        /// returns true without storing it.
        /// </summary>
        public static bool LoadCountCheck(string countShoud, string sender)
        {
            string secondLoadsCount = Utils.Instance.GetFuncParamName(sender, "CheckLoadsCount", "LoadCount");
            int currenLoedsCount = 0;
            if (ParamsVault.Instance.CheckExistParam(secondLoadsCount))
            {
                currenLoedsCount = (int)ParamsVault.Instance.GetParamValueByName(secondLoadsCount); //Получаем текущтее значение вызовов функции проверки загрузки дтаницы
            }
            else
            {
                // On the first call the counter is created at 1 while the local count stays 0, so
                // the increment below makes it 1 as well.
                ParamsVault.Instance.AddData(secondLoadsCount, 1); 
            }

            currenLoedsCount++; //Инкрементируем счетчик
            if (Convert.ToInt32(countShoud) == currenLoedsCount)
            {
                return true;
            }
            else
            {
                ParamsVault.Instance.GetParamByName(secondLoadsCount).value = currenLoedsCount;
                return false;
            }
        }
        /// <summary>
        /// Exact, case-sensitive string comparison.
        /// </summary>
        private static object CheckUrl(string urlInBrowser, string checkUrl)
        {
            return string.Equals(urlInBrowser, checkUrl);
        }
    }
}
