/*
 * Progress states and launch options for an ActionRule.
 */
namespace GALRIRIX.WBI.Base
{
    public enum RuleState
    {

        NonExecuted,
        Execution,
        ExecitionComplete

    }
    public enum LaunchCount
    {
        LaucnhOnce,
        LaunchManyTimes
    }
    public enum LaunchMonent
    {
        BeforeScriptExecition,
        AfterScriptExecution
    }
}
