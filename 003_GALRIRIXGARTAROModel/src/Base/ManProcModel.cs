/*
 * Carries one record's fields as independent settable auto-properties, with no validation,
 * conversion or links between them. The using directive supplies Guid for the identifier fields.
 * Each value starts at its type's default: null for strings, Guid.Empty for the Guid fields and 0
 * for the int and double fields.
 */
using System;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class ManProcModel
    {
        public Guid ManagerId { get; set; }
        public Guid ProcedureId { get; set; }
        public Guid DeptorId { get; set; }
        public string ProcedureType { get; set; }
        /// <summary>
        /// This and the other date-like properties are plain strings. Nothing here parses them or
        /// checks their format, so every caller must write and read the same format.
        /// </summary>
        public string DeclarationDate { get; set; }
        /// <summary>
        /// VerdictDefId, VerdictId and JudgeId are strings, unlike the Guid-typed ids, so they
        /// accept any text or null.
        /// </summary>
        public string VerdictDefId { get; set; }
        public string VerdictDefDate { get; set; }
        public string VerdictId { get; set; }
        public string VerdictDate { get; set; }
        /// <summary>
        /// BeginFoundation, AppointFoundation and Closed are ints with no range enforced here, so
        /// any int value is accepted.
        /// </summary>
        public int BeginFoundation { get; set; }
        public int AppointFoundation { get; set; }
        public string ProcedureStartDate { get; set; }
        public string ProcedureFinishDate { get; set; }
        public string AssignedManagerDate { get; set; }
        public string ProcedureContinue { get; set; }
        public Guid NewspaperContactId { get; set; }
        public string NewspaperNo { get; set; }
        public string PosterNo { get; set; }
        public string PublicationDate { get; set; }
        public string AssemblyDate { get; set; }
        public string AssemblyBuilderDate { get; set; }
        public string NextSessionDate { get; set; }
        public string RegistrycloseDate { get; set; }
        public Guid ContactId { get; set; }
        public int Closed { get; set; }
        public string LastRegistryDates { get; set; }
        /// <summary>
        /// OwnerContactId is a string while ContactId is a Guid, so the two cannot be compared
        /// without a conversion.
        /// </summary>
        public string OwnerContactId { get; set; }
        public Guid ManprocId { get; set; }
        public string EnsurenceDopNumber { get; set; }
        public string EnsurenceDopName { get; set; }
        /// <summary>
        /// Managerfee is a double, so amounts are held as binary floating point rather than
        /// decimal.
        /// </summary>
        public double Managerfee { get; set; }
        public string ManagerfeeDate { get; set; }
        public string JudgeId { get; set; }
        public string JudgeName { get; set; }
        public Guid DeclarantId { get; set; }
        public string DeclarantName { get; set; }
        public string Description { get; set; }
        public string MaskMailIn { get; set; }
        public string MaskMailOut { get; set; }
        public Guid SyncId { get; set; }
        public string FedresursDate { get; set; }
        public string FedresursNumber { get; set; }
        /// <summary>
        /// InventoryData, EstimateData and Appeals are free strings, and this class imposes no
        /// structure on their contents.
        /// </summary>
        public string InventoryData { get; set; }
        public string EstimateData { get; set; }
        public string Appeals { get; set; }
    }
}
