/*
 * Drives a WinForms WebBrowser through the controller's current ActionChain:
 * ScriptProcessCompleteEvent navigates to the current action's URL, and each DocumentCompleted
 * then uses the current action's SystemName, Status and the loaded URL to choose one outcome. It
 * may wait, prompt in the info box, inject and run the action's process script, or run the next
 * action's check script. The chain's index, CurrentAction, statuses and the controller's
 * ParamsVault are the shared state; the handler moves the chain with SetNextAction and sometimes
 * calls ScriptProcessCompleteEvent again to load the next page. Controller must be set before the
 * first call, as OpenFormWithAction does.
 */
using System;
using System.Windows.Forms;

/// <summary>
/// Основная библиотека классов
/// </summary>
namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Класс формы браузера
    /// </summary>
    public partial class BrowserForm : Form
    {
        /// <summary>
        /// Every method here reads Controller.CurrentActionChain, so it must be assigned before
        /// ScriptProcessCompleteEvent runs or any page finishes loading.
        /// </summary>
        public ActionController Controller;
        /// <summary>
        /// Same object as webBrowser, exposed so the controller can set ObjectForScripting on it.
        /// </summary>
        public WebBrowser browser;
        /// <summary>
        /// Latches to true once the user confirms the filled debtor card with OK; until then the
        /// debtor-card branch of DocumentCompleted stops every matching page load.
        /// </summary>
        public bool isDataOK = false;


        /// <summary>
        /// конструктор. Привязывает события загрузки докумнтов и определяет внешний вид класса wwb
        /// </summary>
        public BrowserForm()
        {
            InitializeComponent();

            // DocumentCompleted is what advances the chain; Navigating only clears the prompt
            // text.
            this.webBrowser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(webBrowser_DocumentCompleted);
            this.webBrowser.Navigating += new WebBrowserNavigatingEventHandler(webBrowser_Navigating);

            webBrowser.ScriptErrorsSuppressed = false;
            infoBox.ReadOnly = true;
            browser = webBrowser;
        }

        /// <summary>
        /// выводить контростную подсказку
        /// </summary>
        /// <param name="text">текст подсказки</param>
        public void PrintTextOnInfoBox(string text)
        {
            infoBox.Text = text;
        }

        /// <summary>
        /// Метод для запуска цепочки  на этом методе завершается цепоочка, если исполняем действие без условий или загружается страница куда то
        /// </summary>
        public void ScriptProcessCompleteEvent()
        {
            // Login with a URL: if CheckParams finds every listed value in the vault, the login
            // page is loaded so its process script can fill it. If values are missing and login is
            // already executed, the chain advances and loads the next action's URL. Otherwise the
            // login page loads for manual entry.
            Action curAction = Controller.CurrentActionChain.CurrentAction;
            
            if (!string.IsNullOrEmpty(curAction.UrlForProcess))
            {

                if (curAction.SystemName == "login")
                {
                    if (curAction.CheckParams(Controller.ParamsVault))
                    {
                        webBrowser.Navigate(curAction.UrlForProcess);
                        return;
                    }
                    else
                    {
                        if (curAction.Status == ActionStatus.ActionExecuted)
                        {
                            Controller.CurrentActionChain.SetNextAction();
                            webBrowser.Navigate(Controller.CurrentActionChain.CurrentAction.UrlForProcess);
                            return;
                        }
                        else
                        {
                            webBrowser.Navigate(curAction.UrlForProcess);
                            return;
                        }
                       
                    }
                }

                // Non-login actions with their own URL are always reloaded, whatever their status.
                webBrowser.Navigate(Controller.CurrentActionChain.CurrentAction.UrlForProcess);
            }
            else
            {
                // With no URL of its own, an executed action first moves the chain forward so the
                // following action's URL is loaded.
                if (Controller.CurrentActionChain.CurrentAction.Status != ActionStatus.ActionExecuted)
                {
                    webBrowser.Navigate(Controller.CurrentActionChain.CurrentAction.UrlForProcess);
                }
                else
                {
                    Controller.CurrentActionChain.SetNextAction();
                    webBrowser.Navigate(Controller.CurrentActionChain.CurrentAction.UrlForProcess);
                }
            }
        }

        /// <summary>
        /// Only clears the info box.
        /// </summary>
        public void ExecuteAction(object aAction)
        {
            infoBox.Text = "";
        }

        void webBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            infoBox.Text = "";
        }

        /// <summary>
        /// The check script is chosen by config resource name, defined in the page through
        /// execScript, then its check function is called; any other config name yields false, which
        /// leaves the page waiting.
        /// </summary>
        public bool CheckDeptorFill()
        {
            if (Controller.ConfigName == "ActionConfig.xml")
            {
                 webBrowser.Document.InvokeScript("execScript", new object[] { Controller.LoadScriptByName("OrgFormCheckFill.js"), "JavaScript" });
                 return Convert.ToBoolean(webBrowser.Document.InvokeScript("check"));
            }
            if (Controller.ConfigName == "ActionConfigPhysical.xml")
            {             
                webBrowser.Document.InvokeScript("execScript", new object[] { Controller.LoadScriptByName("CheckFillDeptorFormPhyz.js"), "JavaScript" });
                return Convert.ToBoolean(webBrowser.Document.InvokeScript("check"));
            }
            return false;
        }


        /// <summary>
        /// событие - после загрузки страницы в браузере. Для параметров логин  и пароль страница до и после авторизации отличается, поэтому приходится обрабатывать действия до авторизации и после
        /// </summary>
        void webBrowser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs args)
        {
            //перед добавлением данных о должнике проверяем заполнение инфы о должнике
            if ((Controller.CurrentActionChain.CurrentAction.SystemName == "MessageTypeChoose" | Controller.CurrentActionChain.CurrentAction.SystemName == "MessageTypeChoosePhyz") && Controller.CurrentActionChain.CurrentAction.Status == ActionStatus.NonExecuted && !isDataOK && (browser.Url.ToString().ToLower().IndexOf("EgripCard.aspx".ToLower()) != -1 | browser.Url.ToString().ToLower().IndexOf("OrganizationCard.aspx".ToLower()) != -1))
            {
                // Reached only for a not yet executed message-type step on a debtor card page
                // before confirmation. A true check asks the user to confirm; Cancel returns with
                // isDataOK still false, so the next load asks again. Either way, no script runs
                // for this load.
                if (this.CheckDeptorFill())
                {
                    if (MessageBox.Show("Проверьте заполненные данные на форме, если все правильно нажмите Ок, иначе нажмите отмена", "Оповещение", MessageBoxButtons.OKCancel) != DialogResult.OK)
                    {
                        return;
                    }
                    isDataOK = true;
                }
                return;
            }



            // After a failed login the page is left for the user to log in by hand; no scripts run
            // while login has ActionError.
            if (Controller.CurrentActionChain.CurrentAction.SystemName == "login" && Controller.CurrentActionChain.CurrentAction.Status == ActionStatus.ActionError)
            {
                //загрузка новой страницы для ввода нового логина
                return;
            }

            //если цепочка зашла обратно на страницу для авторизации, выполняем повторный заход на страницу авторизации
            if (Controller.CurrentActionChain.CurrentAction.SystemName == "login" && webBrowser.Url.ToString().ToLower().IndexOf("error") != -1)
            {
                // A login that lands on a URL containing "error" is marked ActionError and sent
                // back to the start page, so the next load stops at the check above.
                Controller.CurrentActionChain.CurrentAction.Status = ActionStatus.ActionError;
                webBrowser.Navigate("http://bankrot.fedresurs.ru/");
                infoBox.Text = "Пожалуйста авторизуйтесь";
                return;
            }


            // Because && binds tighter than |, this reads as (CheckUrl set and MessageTypeChoose)
            // or (MessageTypeChoosePhyz and the URL lacks CheckUrl); a matching load is sent back
            // to UrlForProcess.
            if (!string.IsNullOrEmpty(Controller.CurrentActionChain.CurrentAction.CheckUrl) && Controller.CurrentActionChain.CurrentAction.SystemName == "MessageTypeChoose" | Controller.CurrentActionChain.CurrentAction.SystemName == "MessageTypeChoosePhyz" && !(webBrowser.Url.ToString().ToLower().IndexOf(Controller.CurrentActionChain.CurrentAction.CheckUrl.ToLower()) != -1))
            {
                browser.Navigate(Controller.CurrentActionChain.CurrentAction.UrlForProcess);
                return;
            }
            

            // Clears any prompt left by an earlier page before deciding what to show.
            infoBox.Text = "";

            //выводим сообщение о начале загрузки только после авторизации
            if (Controller.CurrentActionChain.CurrentAction.SystemName == "login" && Controller.CurrentActionChain.CurrentAction.Status == ActionStatus.ActionExecuted && webBrowser.Url.ToString().ToLower() == "http://bankrot.fedresurs.ru/BackOffice/Login.aspx".ToLower())
            {
                // Back on the login page after login was executed, only the prompt is shown and
                // nothing is injected.
                infoBox.Text = Controller.GetMsgTextToShow();
                return;
            }

            // цепочка быстро меняет страницы при проверке если есть зависимости. В условие ставим обязательное соответствие ссылки на странице ссылке, указанной в кофигурации(только если определена CheckUrl). 
            if (!string.IsNullOrEmpty(Controller.CurrentActionChain.CurrentAction.CheckUrl) && !(webBrowser.Url.ToString().ToLower().IndexOf(Controller.CurrentActionChain.CurrentAction.CheckUrl.ToLower()) != -1))
            {
                // Intermediate pages whose URL does not contain CheckUrl (case-insensitive
                // substring) are ignored, so scripts run only on the intended page.
                return;
            }

            // опередление стадии выполнения цепочки, для текущего дейcтвия
            if (Controller.CurrentActionChain.CurrentAction.Status != ActionStatus.ActionExecuted)
            {                
                // выводим сообщений если можно(например кнопку сохранить нажимать не надо)                           
                if (Controller.CurrentActionChain.CurrentAction.VisibleAction)
                {
                    // For login, the prompt appears only when credentials are missing from the
                    // vault, since otherwise the process script fills them.
                    if (Controller.CurrentActionChain.CurrentAction.SystemName != "login")
                    {
                        infoBox.Text = Controller.GetMsgTextToShow();
                    }
                    else
                    {
                        if (!Controller.CurrentActionChain.CurrentAction.CheckParams(Controller.ParamsVault))
                        {
                            infoBox.Text = Controller.GetMsgTextToShow();
                        }                       
                    }
                        
                }


                // определяем тип скрипта -обыный или чек(с проверкой), загружаем его и запускаем, если его нет обрабатывем условия после загрузки страницы
                if (!string.IsNullOrEmpty(Controller.CurrentActionChain.CurrentAction.LoadScriptByType(ScriptTypes.ProcessScript)))
                {
                    // The resource is the first whose name contains SystemName plus "_p".
                    // execScript defines it in the page, then process is called with vault values
                    // in ScriptParamsNames order, with "" for absent names. With no such script
                    // the handler ends without changing status.
                    Controller.CurrentActionChain.CurrentAction.Status = ActionStatus.ProcessSciptExecution;
                    webBrowser.Document.InvokeScript("execScript", new object[] { Controller.CurrentActionChain.CurrentAction.LoadScriptByType(ScriptTypes.ProcessScript), "JavaScript" });
                    webBrowser.Document.InvokeScript("process", Controller.CurrentActionChain.GetCurActionParams(Controller.ParamsVault));

                    //определяем  переходим ли на другую страницу после выполнения скрипта
                    if (Controller.CurrentActionChain.CurrentAction.WillNavigateAfterProcess)
                    {
                        // Marking executed and advancing now makes the next page load belong to
                        // the next action.
                        Controller.CurrentActionChain.CurrentAction.Status = ActionStatus.ActionExecuted;
                        Controller.CurrentActionChain.SetNextAction();
                    }
                    else
                    {
                        if (Controller.CurrentActionChain.CurrentAction.SystemName == "login")
                        {
                            // Login that stays on the page remains current but executed, so the
                            // next load takes the executed branch below.
                            Controller.CurrentActionChain.CurrentAction.Status = ActionStatus.ActionExecuted;
                        }
                        else
                        {
                            //переходим к следюущему действию
                            Controller.CurrentActionChain.CurrentAction.Status = ActionStatus.ActionExecuted;
                            Controller.CurrentActionChain.SetNextAction();
                        }
                    }
                    return;  
                }
            }
            //обработка в зависимости от того форма после авторизации или кнопка сохранить
            else
            {
                // A chain whose selected action is login ends once login is executed.
                if (Controller.CurrentActionChain.UserSecelctedAction.SystemName == "login" )
                {
                    return;
                }

                // Since && binds tighter than ||, the URL comparison applies only to
                // MessageTypeChoosePhyz; the other three next-action names match on name alone.
                if (Controller.CurrentActionChain.GetNextAction().SystemName == "FillOrganizationFormPhys" || Controller.CurrentActionChain.GetNextAction().SystemName == "FillOrganizationForm" || Controller.CurrentActionChain.GetNextAction().SystemName == "MessageTypeChoose" || Controller.CurrentActionChain.GetNextAction().SystemName == "MessageTypeChoosePhyz" && webBrowser.Url.ToString() != "http://bankrot.fedresurs.ru/BACKOFFICE/Login.aspx")
                {                  
                    var checkAction = Controller.CurrentActionChain.GetNextAction();
                    // The next action's check script (resource containing SystemName plus "_chk")
                    // is defined, then process is called with the current action's parameters to
                    // refresh the page's data.
                    browser.Document.InvokeScript("execScript", new object[] { checkAction.LoadScriptByType(ScriptTypes.CheckScript), "javaScript" });
                                        
                    //не даём данным должника в браузере устаревать
                    browser.Document.InvokeScript("process", Controller.CurrentActionChain.GetCurActionParams(Controller.ParamsVault));
                    
                    // AddData never stores empty values, so an empty result means the INN was
                    // never supplied; the form closes.
                    if (Controller.ParamsVault.GetDataByParamName("inn") == String.Empty)
                    {
                        MessageBox.Show("ИНН должника не введён в ПАУ", "Оповещение");
                        this.Close();
                        return;
                    }

                    // check receives the INN; a true result is treated as the debtor already
                    // existing.
                    bool result = Convert.ToBoolean(browser.Document.InvokeScript("check", new string[] { Controller.ParamsVault.GetDataByParamName("inn")}));                   
                    
                    if (!result)
                    {
                        // Debtor not found: the chain advances and ScriptProcessCompleteEvent
                        // loads the next action's page so it can be filled.
                        infoBox.Text = Controller.GetMsgTextToShow();
                        Controller.CurrentActionChain.SetNextAction();
                        ScriptProcessCompleteEvent();
                    } else
                    {

                        if (Controller.CurrentActionChain.UserSecelctedAction.SystemName == "FillOrganizationFormPhys" || Controller.CurrentActionChain.UserSecelctedAction.SystemName == "FillOrganizationForm")
                        {
                            MessageBox.Show("Такой должник уже существует", "Оповещение", MessageBoxButtons.OK);
                        }

                        if (Controller.CurrentActionChain.UserSecelctedAction.SystemName == "FillOrganizationFormPhys")
                        {
                            this.Close();                            
                        } else
                        {
                            // The next action is marked executed and skipped by advancing twice.
                            // Example: chain of two, index 0 executed; first SetNextAction gives
                            // index 1, and the second sees 2 < 2 fail, so only the index becomes
                            // 2. CurrentAction stays this[1] and its URL is loaded again.
                            Controller.CurrentActionChain[Controller.CurrentActionChain.CurrentActionIndexInChain + 1].Status = ActionStatus.ActionExecuted;
                            Controller.CurrentActionChain.SetNextAction();
                            Controller.CurrentActionChain.SetNextAction();
                            ScriptProcessCompleteEvent();
                        }
                        
                        
                    }
                    
                }
                else
                {
                    // Only the index moves here; the next action runs on the following page load.
                    Controller.CurrentActionChain.SetNextAction();
                }
                
            }                        
        }


        /// <summary>
        /// True when CheckUrl is empty or equals the whole URL string exactly, with case counted,
        /// unlike the case-insensitive substring test used in DocumentCompleted.
        /// </summary>
        public bool CheckUrl()
        {
            if (!string.IsNullOrEmpty(Controller.CurrentActionChain.CurrentAction.CheckUrl) && !string.Equals(Controller.CurrentActionChain.CurrentAction.CheckUrl, webBrowser.Url.ToString()))
            {
                return false;
            }
            return true;
        }
    }
}
