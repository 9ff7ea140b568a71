using GALRIRIX.WBI.Base;
using Xunit;

namespace Parts.Tests
{
    public class ActionRuleTests
    {
        [Fact]
        public void Load_count_rule_takes_its_sender_from_the_vault_and_holds_until_the_count()
        {
            ParamsVault.Instance.ClearVault();
            ParamsVault.Instance.AddData("sender", "openCard");
            var rule = new ActionRule
            {
                Name = "CheckLoadsCount",
                RuleParams = new[]
                {
                    new ActionRuleParam { Key = "count", value = "2" },
                    new ActionRuleParam { Key = "sender", IsSingleParam = true },
                },
            };

            Assert.Equal(false, rule.Invoke());
            Assert.Equal(true, rule.Invoke());
            Assert.Equal(1, ParamsVault.Instance.GetParamValueByName("openCardCheckLoadsCountLoadCount"));
        }

        [Fact]
        public void Url_rule_compares_the_whole_address()
        {
            var rule = new ActionRule
            {
                Name = "CheckUrl",
                RuleParams = new[]
                {
                    new ActionRuleParam { value = "http://kad.example/Card" },
                    new ActionRuleParam { value = "http://kad.example/card" },
                },
            };

            Assert.Equal(false, rule.Invoke());
        }
    }
}
