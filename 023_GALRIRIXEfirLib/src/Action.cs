using System;
using System.Xml.Serialization;
using System.IO;
using System.Reflection;

/// <summary>
/// Основная библиотека классов
/// </summary>
namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Типы действий
    /// </summary>
    public enum ActionStatus
    {
        /// <summary>
        /// Не выполнено
        /// </summary>
        NonExecuted,
        /// <summary>
        /// Проверка возможности выполнения- до выполнения
        /// </summary>
        CheckScriptBeforeExecution,
        /// <summary>
        /// Выполняется
        /// </summary>
        ProcessSciptExecution,
        /// <summary>
        /// Проверка - после выполнения
        /// </summary>
        CheckScriptExecutionAfterProcess,
        /// <summary>
        /// Выполнено успешно
        /// </summary>
        ActionExecuted,
        /// <summary>
        /// Содержит ошибку
        /// </summary>
        ActionError
    }

    /// <summary>
    /// Класс представляющий действие. Над выбранными формами
    /// </summary>
    public class Action
    {
        /// <summary>
        /// Системное имя для Action, системное имя(соответствие имени файла со скриптом, от которого зависим
        /// </summary>
        public string SystemName;

        /// <summary>
        /// Удобочитаемое для пользователя имя Action
        /// </summary>
        public string ReadbleName;

        /// <summary>
        /// Статус
        /// </summary>
        private ActionStatus _actionStatus;
        
        /// <summary>
        /// Свойство для статуса с оповещением об его изменении
        /// </summary>
        public ActionStatus Status
        {
            get { return _actionStatus; }
            set
            {
               _actionStatus = value;
               if (value == ActionStatus.ActionExecuted) ActionStatusChanged(this, null);

            }
        }

        /// <summary>
        /// Событие изменения статуса.
        /// </summary>
        public event EventHandler ActionStatusChanged = delegate { };

        /// <summary>
        /// Url страницы для обработки стринцы
        /// </summary>
        public string UrlForProcess;

        /// <summary>
        /// Видно ли действие в основном меню ParserForm(например нажимать кнопку сохранить не надо)
        /// </summary>
        public bool VisibleAction;

        /// <summary>
        /// системные имена действий, от которых зависим. При зависимостях спсиок дейтсвий становится цепочкой
        /// </summary>
        public string[] ActionSysNamesToConnect;
        
        /// <summary>
        /// Параметры, которые передаются в скрипт
        /// </summary>
        public string[] ScriptParamsNames;

        /// <summary>
        /// Перейдет ли браузер на другую страницу после дейтсвия. если да то следующим будет шаг валидации чтобы отловить ошибки
        /// </summary>
        public bool WillNavigateAfterProcess;

        /// <summary>
        /// С какой старницей связано дейтсвие(без этого может глючить браузер)
        /// </summary>
        public string CheckUrl;

        /// <summary>
        /// конструктор без параметров
        /// </summary>
        public Action() { }

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="aReadbleName"> удобочитаемое меню</param>
        /// <param name="aSystemName">системное имя дейтсвия</param>
        /// <param name="aUrlForProcess">ссыылка на ресурс для обработки</param>
        /// <param name="aDependencies">имена зависимостей</param>
        /// <param name="aScriptParamsNames">имена передаваемых параматлров</param>
        /// <param name="aWillNavigateAfterProcess">переходит ли браузер после обработки</param>
        /// <param name="aVisibleAction">видно ли действие, выводить ли информационное сообщеие при выполнении этого действия</param>
        /// <param name="aCheckUrl">Url - для более надежной обработки переходов браузера, чтобы не запутаться. Если определен то будет ждать пока браузер перейдет на прнужную нам страницу и только после этого грузить скрипт.</param>
        public Action(string aReadbleName, string aSystemName, string aUrlForProcess, string[] aDependencies, string[] aScriptParamsNames, bool aWillNavigateAfterProcess, bool aVisibleAction, string aCheckUrl)
        {
            ReadbleName = aReadbleName;
            SystemName = aSystemName;
            UrlForProcess = aUrlForProcess;
            ActionSysNamesToConnect = aDependencies;
            ScriptParamsNames = aScriptParamsNames;
            WillNavigateAfterProcess = aWillNavigateAfterProcess;
            VisibleAction = aVisibleAction;
            CheckUrl = aCheckUrl;
        }

        /// <summary>
        /// Загружает скрипт соответствующий переданному типу
        /// </summary>
        public string LoadScriptByType(ScriptTypes type)
        {
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                          return GetCurActionScriptByType(SystemName + "_p");                    
                case ScriptTypes.CheckScript:
                    return GetCurActionScriptByType(SystemName + "_chk");
                case ScriptTypes.EmptyType:
                    return GetCurActionScriptByType(SystemName);
            }
            return string.Empty;            
        }

        /// <summary>
        /// Возвращает скрипт соответствующий переданному имени
        /// </summary>
        /// <param name="name">имя скрипта</param>
        /// <returns></returns>
        public string GetCurActionScriptByType(string name)
        {
            var assembly = Assembly.GetExecutingAssembly();
            string script = "";

            foreach (var resource in assembly.GetManifestResourceNames())
            {
                
                if (resource.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    var stream = assembly.GetManifestResourceStream(resource);
                    var reader = new StreamReader(stream);
                    script = reader.ReadToEnd();
                    break;
                }
            }
            return script;            
        }


        /// <summary>
        /// Макрос- проверить введены ли обязательные данные для выполнения скрипта
        /// </summary>
        /// <param name="vault"></param>
        /// <returns></returns>
        public bool CheckParams(ActionParams vault)
        {
            string[] emptyCheker = vault.GetParamsDataByNames(ScriptParamsNames);
            return Array.TrueForAll(emptyCheker, x => x != "");
        }
        
    }
}
