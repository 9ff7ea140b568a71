using System;

namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Класс представляющий цепочку действий, которая созадется в зависмимости от действия, выбранного пользователем
    /// </summary>
    public class ActionChain : ActionList
    {
        /// <summary>
        /// Текущий индекс действия в цепочке определяется конструктором
        /// </summary>
        public int CurrentActionIndexInChain;

        /// <summary>
        /// Текущее выполняемое дейтвие
        /// </summary>
        public Action CurrentAction;

        /// <summary>
        /// выбранне пользователем действие
        /// </summary>
        public Action UserSecelctedAction;

        /// <summary>
        /// Событие завершения цепочки
        /// </summary>
        public event EventHandler ActionChainCompleted = delegate { };

        
        public ActionChain(ActionList avlblActions, Action aAction)
        {
            avlblActions.ResetActionStatuses();
            // добавляем в цепочку зависимые действия
            if (avlblActions != null && aAction != null && aAction.ActionSysNamesToConnect !=null)
            {
                foreach (string name in aAction.ActionSysNamesToConnect)
                {
                    Add(avlblActions.GetActionBySystemName(name));
                }
            }
            //добавляем выбранное действие
            Add(aAction);

            CurrentAction = this[0];
            UserSecelctedAction = aAction;
            CurrentActionIndexInChain = 0;
        }

        /// <summary>
        /// Получить следующее действие
        /// </summary>
        /// <returns></returns>
        public Action GetNextAction()
        {
            if (CurrentActionIndexInChain + 1 < Count)
            {
                return this[CurrentActionIndexInChain + 1];
            }
            else return null;
        }




        /// <summary>
        /// Установить действием текущим следующее действие
        /// </summary>
        public void SetNextAction()
        {
            //не даем выйти за границы массива 
            if (CurrentActionIndexInChain + 1 < Count && Count > 1)
            {
                CurrentActionIndexInChain++;
                CurrentAction = this[CurrentActionIndexInChain];
            }
            else CurrentActionIndexInChain++;
        }

        /// <summary>
        /// Получить предыдущее действие
        /// </summary>
        /// <returns></returns>
        public Action GetPrevAction()
        {
            if (CurrentActionIndexInChain > 0 && CurrentActionIndexInChain - 1 < Count)
            {
                return this[CurrentActionIndexInChain - 1];
            }
            else return null;
        }

        /// <summary>
        /// Получить данные для передачи в текщий скрипт на основе списка параметров, задливающихся из файла конфигурации
        /// </summary>
        /// <param name="vault"></param>
        /// <returns></returns>
        public string[] GetCurActionParams(ActionParams vault)
        {
            return vault.GetParamsDataByNames(CurrentAction.ScriptParamsNames);
        }
    }
}
