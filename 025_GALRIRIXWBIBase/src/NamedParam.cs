/*
 * Key-value pair and a list of such pairs searched by Key, used as the base of ParamsVault and
 * ActionRulesFuncs.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace GALRIRIX.WBI.Base
{
    public class NamedParam
    {
        public string Key;
        public object value;
        public NamedParam(string aKey, object aValue)
        {
            Key = aKey; value = aValue;
        }
        public NamedParam() { }
    }

    public class NamedParamList : List<NamedParam>
    {
        /// <summary>
        /// The first match wins for duplicate keys; a missing key throws InvalidOperationException
        /// from First.
        /// </summary>
        public NamedParam GetParamByName(string name)
        {
            return this.First(x => x.Key == name);
        }
        /// <summary>
        /// The result keeps the order of names, and the method throws at the first missing one.
        /// </summary>
        public NamedParamList GetParamsByNames
            (string[] names)
        {
            NamedParamList NPL = new NamedParamList();
            foreach (string name in names)
                NPL.Add(this.First(x => x.Key == name));
            return NPL;
        }
        /// <summary>
        /// Stops at the first missing name and appends one empty-string entry instead. Example:
        /// names [a, x, b] with x missing give [value of a, ""].
        /// </summary>
        public object[] GetParamsValuesByNames(string[] names)
        {
            NamedParamList NPL = new NamedParamList();
            try
            {
                foreach (string name in names)
                    NPL.Add(this.First(x => x.Key == name));
            }
            catch (Exception e)
            { NPL.Add(new NamedParam() { Key = string.Empty, value = string.Empty }); }
            return NPL.Select(x => x.value).ToArray();
        }
        public object GetParamValueByName
            (string name)
        {
            return this.First(x => x.Key == name).value;
        }
        public bool CheckExistParam(string name)
        {
            return this.Any(x => x.Key == name);
        }
    }
}
