namespace GALRIRIX.WBI.Base
{
    /// <summary>
    /// Lifecycle of an action. ActionList.ResetActionStatuses resets every action to NonExecuted.
    /// </summary>
    public enum ActionStatus
    {
        NonExecuted,
        CheckScriptBeforeExecution, //Условия выполнения
        ProcessSciptExecution, //Скрипт выполняется
        CheckScriptExecution, //Скрипт проверки выполнения
        ProcessScriptExecComplete, //Скрипт выполнен
        ActionError,
        ActionProcComplete //Действие завершилось
    }
}
