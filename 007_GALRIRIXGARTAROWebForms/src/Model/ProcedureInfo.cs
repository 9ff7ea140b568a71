using System;
// using GARTARO.Common; -- no part declares it and nothing here uses it

namespace GALRIRIX.GARTARO.WebForms.Model
{
    /// <summary>
    /// Сведения по процедуре
    /// </summary>
    public class ProcedureInfo : IEquatable<ProcedureInfo>
    {
        /// <summary>Id арбитражного управляющего</summary>
        public Guid ManagerId { get; set; }

        /// <summary>Номер определения</summary>
        public string OrderNumber { get; set; }

        /// <summary>
        /// Guid арбитражного суда
        /// </summary>
        public Guid JudgeId { get; set; }

        /// <summary>
        /// Арбитражный суд
        /// </summary>
        public string Judge { get; set; }

        /// <summary>
        /// Имя судьи
        /// </summary>
        public string JudgeName { get; set; }

        /// <summary>
        /// ID судьи
        /// </summary>
        public string JudgePersonId { get; set; }

        /// <summary>
        /// Дата судопроизводства
        /// </summary>
        public string OrderDate { get; set; }

        /// <summary>
        /// Следующая дата заседания
        /// </summary>
        public string NextSessionDate { get; set; }

        /// <summary>
        /// Время заседания (часы)
        /// </summary>
        public string NextSessionTimeHours { get; set; }

        /// <summary>
        /// Время заседания (минуты)
        /// </summary>
        public string NextSessionTimeMinutes { get; set; }

        /// <summary>
        /// Дата окончания процедуры
        /// </summary>
        public string FinishDate { get; set; }

        /// <summary>
        /// Информация о должнике
        /// </summary>
        public Debtor Debtor { get; set; }

        /// <summary>
        /// Тип процедуры
        /// </summary>
        public Guid ProcedureType { get; set; }

        /// <summary>
        /// Сумма вознаграждения
        /// </summary>
        public string Cost { get; set; }

        /// <summary>
        /// Наименование отчета
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Полный путь к отчету
        /// </summary>
        public string FullFileName { get; set; }

        /// <summary>
        /// Two records are equal only when they have the same runtime type, so a derived type never
        /// equals a base ProcedureInfo even with identical fields.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != GetType()) return false;
            return Equals((ProcedureInfo) obj);
        }

        /// <summary>
        /// Only the court name, order number, judge name, order date, next session date, debtor,
        /// procedure type, fee and both file names are compared. ManagerId, JudgeId, JudgePersonId,
        /// session hours and minutes and FinishDate do not take part.
        /// </summary>
        public bool Equals(ProcedureInfo other)
        {
            if (ReferenceEquals(null, other)) return false;
            if (ReferenceEquals(this, other)) return true;
            // String fields compare ordinally, so a null and an empty string differ, and so do
            // dates that differ only in formatting. Debtor goes through the static object.Equals,
            // so two null debtors count as equal.
            return string.Equals(Judge, other.Judge)
                   && string.Equals(OrderNumber, other.OrderNumber)
                   && string.Equals(JudgeName, other.JudgeName)
                   && string.Equals(OrderDate, other.OrderDate)
                   && string.Equals(NextSessionDate, other.NextSessionDate)
                   && Equals(Debtor, other.Debtor)
                   && ProcedureType == other.ProcedureType
                   && string.Equals(Cost, other.Cost)
                   && string.Equals(FileName, other.FileName)
                   && string.Equals(FullFileName, other.FullFileName);
        }

        public override int GetHashCode()
        {
            // Multiplying by 397 is allowed to wrap around without throwing.
            unchecked
            {
                // A null field adds 0, so null and an empty string can hash differently while each
                // stays consistent with Equals.
                var hashCode = (Judge != null ? Judge.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (OrderNumber != null ? OrderNumber.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (JudgeName != null ? JudgeName.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (OrderDate != null ? OrderDate.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (NextSessionDate != null ? NextSessionDate.GetHashCode() : 0);
                // ProcedureType is left out of the hash. Equal records still hash equal, because
                // every hashed field is also compared in Equals.
                hashCode = (hashCode*397) ^ (Debtor != null ? Debtor.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (Cost != null ? Cost.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (FileName != null ? FileName.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (FullFileName != null ? FullFileName.GetHashCode() : 0);
                return hashCode;
            }
        }
    }
}
