/*
 * Models configured browser actions and orders them for running. ActionList holds the available
 * actions and finds them by name. ActionChain takes one selected action plus the actions it lists
 * in ActionSysNamesToConnect, and tracks the current one by an index that callers advance with
 * SetNextAction. Building a chain first resets every available action to NonExecuted, and each
 * Status change raises ActionStatusChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GALRIRIX.WBI.Base
{
    /// <summary>
    /// Класс для описания работы с определенным совокупностью страниц.
    /// (В настоящий момент один Action один сайт)
    /// </summary>
    public sealed class Action
    {
        public string SystemName;
        public string ReadbleName;
        public string ProcScriptName;
        public bool VisibleAction;
        public string[] ActionSysNamesToConnect;
        public string[] ScriptParamsNames;
        public string UrlForProcess;
        public string CheckUrl;
        public bool WillNavigateAfterProcess;
        public string[] Behavior;
        public int pageLoadCount;
        public ActionRule[] rules;

        ActionStatus actionStat;
        /// <summary>
        /// Every assignment, even of the same value, raises ActionStatusChanged with a null sender
        /// and null arguments, so ActionList.ResetActionStatuses fires it once per action.
        /// </summary>
        public ActionStatus Status
        {
            get { return actionStat; }
            set
            {
                actionStat = value;
                ActionStatusChanged.Invoke(null, null);
            }
        }
        /// <summary>
        /// Starts with an empty handler so Invoke in the Status setter never meets a null event.
        /// </summary>
        public event EventHandler ActionStatusChanged = delegate { };

        private Action() { }
        /// <summary>
        /// True when every parameter named in ScriptParamsNames has a non-null value in the
        /// vault. Throws if any name is missing from the vault.
        /// </summary>
        public bool CheckParams()
        {
            NamedParamList NPL = ParamsVault.Instance.GetParamsByNames(ScriptParamsNames);
            return NPL.All(x => x.value != null);
        }
    }

    public class ActionList : List<Action>
    {
        /// <summary>
        /// Returns the first action whose ReadbleName matches exactly, or null when none does;
        /// later duplicates are never returned.
        /// </summary>
        public Action GetActionByReadbleName(string name)
        {
            if (this.Any(x => x.ReadbleName == name))
                return this.First(x => x.ReadbleName == name);
            else return null;
        }
        public Action GetActionBySystemName(string name)
        {
            if (this.Any(x => x.SystemName == name))
                return this.First(x => x.SystemName == name);
            else return null;
        }
        public string[] GetReadbleNames()
        {
            return this.Where(x => x.VisibleAction).Select(x => x.ReadbleName).ToArray();
        }
        public void ResetActionStatuses()
        {
            foreach (Action act in this)
                act.Status = ActionStatus.NonExecuted;
        }
    }

    public sealed class ActionChain : ActionList
    {
        public int CurrentActionIndexInChain;
        public Action UserSecelctedAction;
        public Action CurrentAction;
        /// <summary>
        /// Example: connect names ["a", "b"] give the chain [a, b, aAction], with CurrentAction a
        /// at index 0; with no names the chain is just [aAction]. A name not found in avlblActions
        /// adds a null entry.
        /// </summary>
        public ActionChain(ActionList avlblActions, Action aAction)
        {
            avlblActions.ResetActionStatuses();

            if (!((avlblActions == null) || (aAction == null)))
                if (aAction.ActionSysNamesToConnect != null)
                    foreach (string sysName in aAction.ActionSysNamesToConnect)
                        this.Add(avlblActions.GetActionBySystemName(sysName));
            this.Add(aAction);
            CurrentAction = this[0];
            UserSecelctedAction = aAction;
            CurrentActionIndexInChain = 0;
        }

        public event EventHandler LastActionInChainComplete = delegate { };
        public void RaiseChainComplete() { LastActionInChainComplete.Invoke(null, null); }

        /// <summary>
        /// Looks one step ahead without moving the index; null when the current action is last.
        /// </summary>
        public Action GetNextAction()
        {
            if (CurrentActionIndexInChain + 1 < this.Count)
            {
                return this[CurrentActionIndexInChain + 1];
            }
            else
                return null;
        }
        public bool IsLastActionInChain()
        {
            if (CurrentActionIndexInChain == this.Count - 1)
            {
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// At the last action the index stays unchanged; raising LastActionInChainComplete is left
        /// to callers through RaiseChainComplete.
        /// </summary>
        public void SetNextAction()
        {
            if (!IsLastActionInChain())
            {
                CurrentActionIndexInChain++;
                this.CurrentAction = this[CurrentActionIndexInChain];
            }
        }
        public Action GetPrevAction()
        {
            if (CurrentActionIndexInChain - 1 != -1)
            {
                return this[CurrentActionIndexInChain - 1];
            }
            else
                return null;
        }
    }
}
