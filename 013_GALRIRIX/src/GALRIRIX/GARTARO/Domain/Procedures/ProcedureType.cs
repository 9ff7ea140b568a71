using System;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.Domain.Procedures
{
    /// <summary>
    /// The procedures of a citizen's bankruptcy, numbered as their ProcedureList ids
    /// (DBCommon.GetGuid): debt restructuring, sale of the estate, out-of-court bankruptcy.
    /// </summary>
    public enum ProcedureType
    {
        Гражданин = 9,
        Реализация = 10,
        Банкротство = 11,
    }

    public static class ProcedureTypeExtensions
    {
        public static Guid GetGuid(this ProcedureType type) => DBCommon.GetGuid(type);
    }
}
