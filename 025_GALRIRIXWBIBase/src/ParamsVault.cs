/*
 * Process-wide store of named values shared between actions and rules, created on first access to
 * Instance.
 */
using System.Linq;

namespace GALRIRIX.WBI.Base
{
    public sealed class ParamsVault : NamedParamList
    {
        static ParamsVault manager;
        public static ParamsVault Instance
        {
            get
            {
                return manager ?? new ParamsVault();
            }
        }
        /// <summary>
        /// Adds a new key or overwrites the value of the existing one, so keys stay unique.
        /// </summary>
        public void AddData(string key, object value)
        {
            if (this.All(x => x.Key != key))
                this.Add(new NamedParam(key, value));
            else
                this.First(x => x.Key == key).value = value;
        }
        public void ClearVault() { this.Clear(); }
        private ParamsVault()
        {
            manager = this;

        }
    }
}
