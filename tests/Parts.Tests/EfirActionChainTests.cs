using GALRIRIX.EfirLib;
using Xunit;

namespace Parts.Tests
{
    public class EfirActionChainTests
    {
        [Fact]
        public void Chain_runs_the_actions_a_message_depends_on_before_it_with_their_parameters()
        {
            var login = new Action("Вход", "login", "https://fedresurs.example/login", null, new[] { "user", "password" }, true, false, null);
            var message = new Action("Сообщение о собрании", "meeting", "https://fedresurs.example/new", new[] { "login" }, new[] { "debtor" }, false, true, null);
            var available = new ActionList { login, message };
            var vault = new ActionParams();
            vault.AddData("user", "ivanov");
            vault.AddData("debtor", "ООО Ромашка");

            var chain = new ActionChain(available, message);

            Assert.Same(login, chain.CurrentAction);
            Assert.Equal(new[] { "ivanov", "" }, chain.GetCurActionParams(vault));
            chain.SetNextAction();
            Assert.Same(message, chain.CurrentAction);
            Assert.Null(chain.GetNextAction());
            Assert.Equal(new[] { "ООО Ромашка" }, chain.GetCurActionParams(vault));
        }

        [Fact]
        public void Login_lacks_its_data_while_one_of_its_parameters_is_empty()
        {
            var login = new Action("Вход", "login", "https://fedresurs.example/login", null, new[] { "user", "password" }, true, false, null);
            var vault = new ActionParams();
            vault.AddData("user", "ivanov");

            Assert.False(login.CheckParams(vault));
        }
    }
}
