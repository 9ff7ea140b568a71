/*
 * Script kinds that pick the resource-name suffix in ScriptLoader.LoadScriptByType.
 */
namespace GALRIRIX.WBI.Base
{
    public enum ScriptTypes
    {

        ProcessScript,
        CheckScript,
        EmptyType,
        
    }
}
