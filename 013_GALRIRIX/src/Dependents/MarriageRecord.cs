/*
 * Marriage and divorce dates plus marriage-contract details, bound to JSON keys. The dates are
 * kept as raw unparsed strings, ExistContract defaults to false, and the contract fields stay null
 * until set.
 */
using Newtonsoft.Json;

namespace Dependents
{
    internal class MarriageRecord
    {
        [JsonProperty("dateOfMarriage")]
        public string DateOfMarriage { get; set; }

        [JsonProperty("dateOfDivorce")]
        public string DateOfDivorce { get; set; }

        [JsonProperty("existContract")]
        public bool ExistContract { get; set; }

        [JsonProperty("contractName")]
        public string ContractName { get; set; }

        [JsonProperty("contractDate")]
        public string ContractDate { get; set; }

        [JsonProperty("contractNumber")]
        public string ContractNumber { get; set; }
    }
}
