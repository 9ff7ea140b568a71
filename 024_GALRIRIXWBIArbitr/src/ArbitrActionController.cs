/*
 * Drives a chain of scripted actions inside an embedded browser form: each page load runs
 * ExecuteJS, which checks the current action's before-rules, injects and runs its script once,
 * checks its after-rules, and then either advances the chain or raises chain completion.
 * OpenFormWithAction starts a chain from an action chosen by readable name and navigates to its
 * URL. Because the controller is COM-visible and set as ObjectForScripting, page scripts can call
 * its public methods back through window.external. Shared state between C# and page scripts lives
 * in ParamsVault, which holds values such as interval ids, the current browser and its URL.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Diagnostics;
using GALRIRIX.WBI.Base;
using log4net;

namespace GALRIRIX.WBI.Arbitr
{
    [ComVisible(true)]
    public class ArbitrActionController : BaseActionController
    {
        public static ILog _log = LogManager.GetLogger(typeof(ArbitrActionController));
        public LogWindow logWindow = new LogWindow();

        /// <summary>
        /// Counts ExecuteJS runs while the current action is ArbitrAuth; it is only incremented and
        /// written to the log.
        /// </summary>
        public int СountThenCurIsAuth;
        /// <summary>
        /// Counts ExecuteJS runs while the current action is AppealSelection; like the counter
        /// above, it is only logged.
        /// </summary>
        public int СountThenCurIsAppealSelection; 

        public override string assemblyName
        {
            get { return "GALRIRIX.WBI.Arbitr"; }
        }

        public override string DefaultConfigName
        {
            get
            {
                return "ArbitrActionConfig.xml";
            }
        }

        /// <summary>
        /// Base initialization with the config name runs first, and then a fixed user agent string
        /// is applied through Utils.
        /// </summary>
        public ArbitrActionController(string ActionConfig)
        {
            

            base.InitController(ActionConfig);
            Utils.Instance.ChangeUserAgent("Mozilla/5.0 (Windows NT 6.3; Trident/7.0; rv:11.0) like Gecko");

            
        }


        /// <summary>
        /// Sends one message to three places: the debugger output, log4net at Debug level, and the
        /// log window's text box, followed by a new line.
        /// </summary>
        public void DebugLog(string text)
        {
            
            Debug.WriteLine(text);
            _log.Debug(text);
            logWindow.m_txtOutputBox.Text += text;
            logWindow.m_txtOutputBox.Text += Environment.NewLine;
            logWindow.ScrollControlIntoView(logWindow.m_txtOutputBox);
        }
        /// <summary>
        /// Called from page script to stop a timer: it looks up the id stored under funcName and
        /// passes it to the process function of StopInterval.js, which is loaded from the Base
        /// assembly.
        /// </summary>
        public void JsCallbleStopInterval(string funcName)
        {
            Utils.Instance.ExecScriptInPage(brwsrForm.m_browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "StopInterval.js"), "process", new object[] { (ParamsVault.Instance).GetParamValueByName(funcName) });
        }

        /// <summary>
        /// Stores a timer id under the function's name so JsCallbleStopInterval can find it later,
        /// and a new id replaces the old one under that key.
        /// </summary>
        public void JsCallbleSaveIntervalID(string id, string funcName)
        {
            ParamsVault.Instance.AddData(funcName, id);
        }

        /// <summary>
        /// Never hands page script a null: a missing value or a lookup exception stores 0 under the
        /// name and returns 0. For example, a first read of an unknown "step" returns 0, and every
        /// later read returns that stored 0.
        /// </summary>
        public object JsCallbleGetParamValueByName(string name)
        {
            try
            {
                object param = (ParamsVault.Instance).GetParamValueByName(name);
                if (param != null)
                {
                    return param;
                }
                else
                {
                    ParamsVault.Instance.AddData(name, 0);
                    return 0;
                }

            }
            catch (Exception)
            {
                ParamsVault.Instance.AddData(name, 0);
                return 0;
            }

        }

        public void JsCallbleSetParamValueByName(string name, object value)
        {
            ParamsVault.Instance.AddData(name, value);
        }

        /// <summary>
        /// Replaces the text in the form's info box, which ExecuteJS clears at the start of each
        /// page load.
        /// </summary>
        public void JsCallblePrintInfoBox(string text)
        {
            brwsrForm.m_infoBox.Text = text;
        }

        /// <summary>
        /// Если действий больше нет - Генерируем евент и на него подписывается BaseActionController
        /// Если все норм - выполняем след экшн и запускаем его
        /// </summary>
        /// <param name="sender"></param>

        public void ActnExecComplete(string sender)
        {
            DebugLog("Action " + CurrentActionChain.CurrentAction.SystemName + " exec complte, sedner is " + sender);

            if (CurrentActionChain.IsLastActionInChain() == false)
            {
                ExecNextAction();

            }
            else
            {
                CurrentActionChain.RaiseChainComplete();
            }
        }
        /// <summary>
        /// GetNextAction only looks ahead, and SetNextAction is what makes that action current;
        /// when there is no next action, nothing happens.
        /// </summary>
        public void ExecNextAction()
        {
            GALRIRIX.WBI.Base.Action act = CurrentActionChain.GetNextAction();
            if (act != null)
            {
                // An action with a URL starts by navigating, so the new page load runs ExecuteJS.
                if (act.UrlForProcess != string.Empty && act.UrlForProcess != null)
                {
                    CurrentActionChain.SetNextAction();
                    DebugLog("Begin execution of " + CurrentActionChain.CurrentAction.SystemName);
                    brwsrForm.m_browser.Navigate(CurrentActionChain.CurrentAction.UrlForProcess);
                }
                else
                {
                    CurrentActionChain.SetNextAction();
                    DebugLog("Begin execution of " + CurrentActionChain.CurrentAction.SystemName);
                    // An action without a URL works on the page that is already loaded, so
                    // ExecuteJS is called directly because no navigation will trigger it.
                    ExecuteJS(brwsrForm.m_browser, null);
                }
            }
        }

        public void ActnStatusChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Основной метод объекта, здесь идет проверка определенных правил(требуемые поля на странице) и выполнение необходимого экшена,
        /// при выполнении действия меняется его статус и вычисляется следующий за ним
        /// Если все поля для экшена присутсвуют - начинается его выполнение 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"> Для подключения к евенту может быть только эта сигнатура</param>
        ///

        public override void ExecuteJS(object sender, System.EventArgs e)
        {
            brwsrForm.m_infoBox.Text = "";
            WebBrowser wb = sender as WebBrowser;
            
            // The URL and browser are stored before any script runs, so scripts that read
            // parameters by name can get them.
            ParamsVault.Instance.AddData("BrowserUrl", wb.Url.ToString());
            ParamsVault.Instance.AddData("WebBrowser", wb);

            if (CurrentActionChain.CurrentAction.SystemName == "ArbitrAuth") 
            {
                СountThenCurIsAuth++;
            }
            else if (CurrentActionChain.CurrentAction.SystemName == "AppealSelection") 
            {
                СountThenCurIsAppealSelection++;
            }
           
            DebugLog("Количество загрузок когда экшн авторизация " + СountThenCurIsAuth);
            DebugLog("Количество загрузок когда экшн выбор типов обращения " + СountThenCurIsAppealSelection);

            
            
            
            
            // Stays true when no before-rules exist or when the action's script has already run,
            // so a reload after the script only checks the after-rules.
            bool ruleMatchSucceded = true;
            //Определили можем ли мы вообще выполнять rule(если rule вообще есть)
            if (CurrentActionChain.CurrentAction.rules.Any(x => x.LaunchTime == LaunchMonent.BeforeScriptExecition) && CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessSciptExecution)
            {
                ruleMatchSucceded = false;
                foreach (ActionRule rule in CurrentActionChain.CurrentAction.rules
                  .Where(x => x.LaunchTime == LaunchMonent.BeforeScriptExecition))
                {
                    // Rule results go through Convert.ToBoolean, and the first false one stops the
                    // check.
                    bool canExecRule = Convert.ToBoolean(rule.Invoke());
                    if (canExecRule == false)
                    {
                        ruleMatchSucceded = false;
                        break;
                    }
                    else 
                    { ruleMatchSucceded = canExecRule; }
                }

            }
            if (ruleMatchSucceded == false)
            {
                DebugLog("BeforeRules check faild");
            }
            else
            {
                DebugLog("BeforeRules check success");
            }

            if (ruleMatchSucceded == true)
            {
                //Если все ок - Выполняем действие на странице и меняем статус действия
                if (CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessSciptExecution)
                {
                    DebugLog("-----------");
                    DebugLog("Processing of " + CurrentActionChain.CurrentAction.SystemName);
                    DebugLog("-----------");
                    string script = null;
                    // An action with no script name gets its process script by action type and
                    // system name, and one with a name loads that named script.
                    if (string.IsNullOrEmpty(CurrentActionChain.CurrentAction.ProcScriptName))
                    {
                        //То скрипт загружается из ScriptLoader
                        script = ScriptLoader.Instance(assemblyName).LoadScriptByType(ScriptTypes.ProcessScript, CurrentActionChain.CurrentAction.SystemName);
                    }
                    else
                    {
                        //Иначе загружаем скрипт по имени
                        script = ScriptLoader.Instance(assemblyName).LoadScriptByName(CurrentActionChain.CurrentAction.ProcScriptName);
                    }

                    // The script is injected before the "process" call so the function exists in
                    // the page, and its arguments come from the vault in the order given by
                    // ScriptParamsNames.
                    wb.Document.InvokeScript("execScript", new object[] { script, "JavaScript" });

                    DebugLog("Execute script of " + CurrentActionChain.CurrentAction.SystemName + " on page " + wb.Url);

                    wb.Document.InvokeScript("process", ParamsVault.Instance.GetParamsValuesByNames(CurrentActionChain.CurrentAction.ScriptParamsNames));

                    // This status tells later loads to skip the before-rules and the script, and
                    // to check only the after-rules.
                    CurrentActionChain.CurrentAction.Status = ActionStatus.ProcessSciptExecution;

                }
                //Затем выполняем правила, если такие есть
                bool afterRuleMatchSucceded = true;
                // After-rules run only once the script has been started, on this load or on an
                // earlier one.
                if (CurrentActionChain.CurrentAction.rules.Any(x => x.LaunchTime == LaunchMonent.AfterScriptExecution) && CurrentActionChain.CurrentAction.Status == ActionStatus.ProcessSciptExecution)
                {

                    foreach (ActionRule rule in CurrentActionChain.CurrentAction.rules
                        .Where(x => x.LaunchTime == LaunchMonent.AfterScriptExecution))
                    {
                        bool canExecRule = Convert.ToBoolean(rule.Invoke());
                        if (canExecRule == false)
                        {
                            afterRuleMatchSucceded = false;
                            break;
                        }
                        else
                        { afterRuleMatchSucceded = canExecRule;
                        }
                    }
                }
                 if (afterRuleMatchSucceded == false)
                {
                    DebugLog("Rules check faild");
                }
                else
                {
                    DebugLog("Rules check success");
                }


                 // The chain advances here only when the after-rules pass and the next action has
                 // a URL to navigate to; a next action without a URL is not started from this
                 // method.
                 GALRIRIX.WBI.Base.Action nextAction = CurrentActionChain.GetNextAction();
                if (nextAction != null)
                {
                    if (afterRuleMatchSucceded == true && !(string.IsNullOrEmpty(nextAction.UrlForProcess)))
                    {
                        ActnExecComplete("WebBrowser");
                    }
                }

                // When the action the user picked was ArbitrAuth, the chain ends once its
                // after-rules pass, whatever next action exists.
                if(afterRuleMatchSucceded == true && CurrentActionChain.UserSecelctedAction.SystemName == "ArbitrAuth")
                {
                    CurrentActionChain.RaiseChainComplete();
                }

            }
        }

        /// <summary>
        /// Открывает окно, переходит по URL первого Action, суда будем передавать выбранный action из UI
        /// (при сохранении путей/chain в xml)
        /// 
        /// перегрузка метода для запумска из UI
        /// </summary>

        public override BrowserForm OpenFormWithAction(string readbleName)
        {
            // ExecuteJS is passed to the form as its callback, so the controller's rule and script
            // logic is tied to the form's browser.
            brwsrForm = new BrowserForm(new Action<object, EventArgs>(ExecuteJS));
            brwsrForm.m_Controller = this;
            brwsrForm.FormClosed += new FormClosedEventHandler(OnClose);
            // The chain is built from the configured actions, starting at the one whose readable
            // name matches the user's choice.
            CurrentActionChain = new ActionChain(AvelableActions, AvelableActions.GetActionByReadbleName(readbleName));
            brwsrForm.m_browser.ScriptErrorsSuppressed = false;
            // Exposing the controller to page script is what lets injected scripts call the
            // JsCallble methods and ActnExecComplete.
            brwsrForm.m_browser.ObjectForScripting = this;
            brwsrForm.Show();
            brwsrForm.m_browser.Navigate(CurrentActionChain.CurrentAction.UrlForProcess);
            return brwsrForm;
        }
        public void OnClose(object sender, EventArgs e)
        {
           
            // On form close, the logout function from Logout.js in this assembly runs in the page
            // that was last loaded.
            Utils.Instance.ExecScriptInPage(brwsrForm.m_browser.Document,Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load(assemblyName), "Logout.js"),"logout",null);

        }

        public void SerializeXml()
        {
        }

    }
}
