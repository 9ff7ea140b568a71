/*
 * Runs one named check from ActionRulesFuncs with arguments taken from its RuleParams.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace GALRIRIX.WBI.Base
{
    public sealed class ActionRule
    {
        public ActionRuleParam[] RuleParams;
        public string Name;
        public LaunchMonent LaunchTime;
        public LaunchCount LaunchCount;
        public RuleState State;

        /// <summary>
        /// Params marked IsSingleParam first take their value from ParamsVault by Key, and a
        /// missing key throws. Then every param value, in array order, is passed to the registered
        /// delegate's method, invoked with no target object.
        /// </summary>
        public object Invoke()
        {
            foreach (ActionRuleParam arp in RuleParams)
            {
                if (arp.IsSingleParam)
                    arp.value = ParamsVault.Instance.GetParamByName(arp.Key).value;
            }
           
            return (ActionRulesFuncs.Instance.GetParamByName(Name).value as Delegate).Method
                .Invoke(null, RuleParams.Select(x => x.value).ToArray());
            
        }
    }

    public sealed class ActionRuleParam : NamedParam
    {
        public bool IsSingleParam;
    }
}
