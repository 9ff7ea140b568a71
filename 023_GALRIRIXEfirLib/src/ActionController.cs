using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

/// <summary>
/// Основная библиотека классов
/// </summary>
namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Типы скриптов которые подлежат выполнению
    /// </summary>
    public enum ScriptTypes
    {
        /// <summary>
        /// Основной скрипт, обрабатывающий страницу
        /// </summary>
        ProcessScript,
        /// <summary>
        /// Скрипт, кооторый выполняется в условии, для проверки прошлого дейтсвия
        /// </summary>
        CheckScript,
        /// <summary>
        /// Существуют скрипты без типа. Который возвращают данные
        /// </summary>
        EmptyType
    }

    /// <summary>
    /// Класс представляющий действие. Над выбранными формами
    /// </summary>
    [ComVisible(true)]
    public class ActionController
    {
        /// <summary>
        /// Доступные действия
        /// </summary>
        public ActionList AvelableActions;

        /// <summary>
        /// Хранилище параметров, которые можно передать в скрипт
        /// </summary>
        public ActionParams ParamsVault;

        /// <summary>
        /// Цепочка связанных действий
        /// </summary>
        public ActionChain CurrentActionChain;
        
        /// <summary>
        /// конфиг
        /// </summary>
        public readonly string ConfigName;

        /// <summary>
        /// Событие завершения скрипта
        /// </summary>
        public event EventHandler ScriptComplete = delegate { };

        /// <summary>
        /// конструктор точки входа
        /// </summary>
        public ActionController(string configName)
        {
            ParamsVault = new ActionParams();
            AvelableActions = LoadActionsList(configName);
            ConfigName = configName;
        }

        /// <summary>
        /// Открываем форму нажатием кнопки
        /// </summary>
        /// <param name="readbleName">выбранное действие</param>
        /// <returns></returns>
        public BrowserForm OpenFormWithAction(string readbleName)
        {
            BrowserForm browser = new BrowserForm();
            browser.Controller = this;
                     
            CurrentActionChain = new ActionChain(AvelableActions, AvelableActions.GetActionByReadbleName(readbleName));
            
            if (Screen.PrimaryScreen.Bounds.Width < 1650)
            {
                browser.Size = new Size(new Point(810, 600));
            }
            
            browser.Show();
            browser.ScriptProcessCompleteEvent();
            browser.browser.ObjectForScripting = this;
            return browser;
        }
        
        /// <summary>
        /// Вызвать событие обработки цепочки
        /// </summary>
        public void RaiseCompleteScript()
        {
            ScriptComplete(null, null);
        }

        /// <summary>
        /// Текст оповещения перед обработкой скрипта
        /// </summary>
        /// <returns></returns>
        public string GetMsgTextToShow()
        {
            switch (CurrentActionChain.CurrentAction.SystemName)
            {
                case "login":
                    return "Для доступа к ЕФРСБ введите ваши учетные данные";                    
                case "FillOrganizationForm":
                    return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления должника нужно сохранить и подписать информацию";
                default:
                    return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления сообщения нужно сохранить и подписать информацию";
            }
            
        }

        /// <summary>
        /// Доступные конфигурации действий
        /// </summary>
        /// <returns></returns>
        public List<string> GetConfigNames()
        {
            
            var assembly = Assembly.GetExecutingAssembly();
            
            List<string> configsNames = new List<string>();

           
            foreach (var resource in assembly.GetManifestResourceNames())
            {
                if (resource.ToLower().IndexOf(@"ActionConfig".ToLower()) != -1)
                {
                    configsNames.Add(resource);
                }

            }
            return configsNames;
        }

        /// <summary>
        /// Загрузить скрипт по имени
        /// </summary>
        /// <param name="name">имя скрипта</param>
        /// <returns></returns>
        public string LoadScriptByName(string name)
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
        /// Загрузка настроек форм по спсику имен которые бдут предлагаться пользователю
        /// </summary>
        private ActionList LoadActionsList(string name)
        {
            //сериализатор который формирует объект из конфига
            XmlSerializer ser = new XmlSerializer(typeof(ActionList));
            var assembly = Assembly.GetExecutingAssembly();

            foreach (var resource in assembly.GetManifestResourceNames())
            {
                
                if (resource.IndexOf(name) != -1)
                {
                    var stream = assembly.GetManifestResourceStream(resource);
                    return ser.Deserialize(stream) as ActionList;
                }
            }
            return null;
            
        }

        
    }
}
