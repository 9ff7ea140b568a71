using System;
using System.Collections.Generic;
using System.Linq;

namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Класс представляющий определение действий(методов) которые выполняюттся над формами
    /// </summary>
    public class ActionList : List<Action>
    {
        /// <summary>
        /// Получить действие по его читаемому имени
        /// </summary>
        /// <param name="name">читаемое имя действия</param>
        /// <returns></returns>
        public Action GetActionByReadbleName(string name)
        {
            if (this.Any(x => x.ReadbleName == name))
            {
                return this.First(x => x.ReadbleName == name);
            }
            else return null;
        }

        /// <summary>
        /// Получить действие по его системному имени
        /// </summary>
        /// <param name="name">Системное имя действия</param>
        /// <returns></returns>
        public Action GetActionBySystemName(string name)
        {
            if (this.Any(x => x.SystemName == name))
            {
                return this.First(x => x.SystemName == name);
            }
            else return null;
        }

        /// <summary>
        /// Получить читаемые имена всех скриптов
        /// </summary>
        /// <returns></returns>
        public string[] GetReadbleNames()
        {
            return this.Where(x => x.VisibleAction).Select(x => x.ReadbleName).ToArray();
        }

        /// <summary>
        /// Сбросить статусы выполнения действий
        /// </summary>
        public void ResetActionStatuses()
        {
            foreach (Action action in this)
            {
                action.Status = ActionStatus.NonExecuted;
            }

        }
    }
}
