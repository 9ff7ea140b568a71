/*
 * Holds one record's names, addresses, contact details, document numbers, login fields and two
 * JSON-named strings as independent settable properties with no logic. Only Id and SyncId are
 * Guids, which default to Guid.Empty. Sex is an int defaulting to 0, and every other property is a
 * string defaulting to null.
 */
using System;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class ManagerModel
    {
        public Guid Id { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string LastName { get; set; }
        /// <summary>
        /// Sex is a bare int, and no allowed values are defined here.
        /// </summary>
        public int Sex { get; set; }
        /// <summary>
        /// The A-, H- and C-prefixed address fields are separate strings. Nothing here keeps them
        /// consistent with each other or with CorrespAddressJson.
        /// </summary>
        public string AIndex { get; set; }
        public string ARegion { get; set; }
        public string ACity { get; set; }
        public string AAdress { get; set; }
        public string HIndex { get; set; }
        public string HRegion { get; set; }
        public string HCity { get; set; }
        public string HAddress { get; set; }
        public string CAddress { get; set; }
        public string Phone { get; set; }
        public string Fax { get; set; }
        public string Email { get; set; }
        public string PassportSeries { get; set; }
        public string PassportNumber { get; set; }
        public string PassportGiven { get; set; }
        public string MemeberOf { get; set; }
        public string ShortSro { get; set; }
        public string MemberNumber { get; set; }
        public string SroAddress { get; set; }
        public string SroInn { get; set; }
        public string SroOgrn { get; set; }
        public string EnsurNumber { get; set; }
        public string EnsurName { get; set; }
        public string DiplomaNumber { get; set; }
        public string DefaultPostAddress { get; set; }
        public string Inn { get; set; }
        public string Snils { get; set; }
        public string PhotoImage { get; set; }
        public string DebtorCheckSum { get; set; }
        public string DebtorInfo { get; set; }
        public string EfirLogin { get; set; }
        public string EfirPswrd { get; set; }
        public Guid SyncId { get; set; }
        public string Filestorage { get; set; }
        public string AnaliticsLogin { get; set; }
        public string AnaliticsPswrd { get; set; }
        public string ArbitrLogin { get; set; }
        public string ArbitrPswrd { get; set; }
        /// <summary>
        /// CorrespAddressJson and SroAddressJson are plain strings. This class neither parses nor
        /// produces JSON, so any JSON in them is written and read by callers.
        /// </summary>
        public string CorrespAddressJson { get; set; }
        public string SroAddressJson { get; set; }
    }
}
