/*
 * Holds one assembly participant's data as settable properties: identity, address, claim sums,
 * registration and voting flags, and vote percentages, with no logic of its own.
 */
using System;

namespace GALRIRIX.GARTARO.Model.Assembly
{
    public class AssemblyParticipant
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
        public string Address { get; set; }
        public string RepresentativeName { get; set; }
        public bool Registred { get; set; }
        public decimal ClaimSum { get; set; }
        public decimal ClaimPawnSum { get; set; }
        /// <summary>
        /// Kept as text, unlike the decimal vote percentages below, so any formatting or parsing of
        /// it happens outside this class.
        /// </summary>
        public string ClaimSumPercent { get; set; }
        public string Document { get; set; }
        public string Status { get; set; }
        public bool CanVote { get; set; }
        public Guid ManProcID { get; set; }
        public int NumberInclude { get; set; }
        public int NumberNotInclude { get; set; }
        /// <summary>
        /// These four percentages are independent properties, and nothing in this class keeps them
        /// consistent with each other or with the claim sums.
        /// </summary>
        public decimal VotePercent { get; set; }
        public decimal PresentVotePercent { get; set; }
        public decimal VoteUnsecuredPercent { get; set; }
        public decimal PresentVoteUnsecuredPercent { get; set; }
        public string PassportData { get; set; }
        /// <summary>The participant votes with part of its claims only (the vote documents then check its claims).</summary>
        public bool VoteNotAllClaims { get; set; }
    }
}
