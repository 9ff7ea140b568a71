/*
 * Model of a debtor company with value equality over its names, INN, OGRN, address and leader
 * details. Equals and GetHashCode use the same ten members, so equal debtors hash alike in
 * dictionaries and sets. Id and the LastName, FirstName and MiddleName properties take part in
 * neither.
 */
using System;

namespace GALRIRIX.GARTARO.WebForms.Model
{
    /// <summary>
    /// Тип представителя компании должника
    /// </summary>
    public enum DebtorLeaderType
    {

        /// <summary>
        /// Генеральный директор
        /// </summary>
        General,
        /// <summary>
        ///Конкурсный управляющий
        /// </summary>
        Administrative,
    }

    /// <summary>
    /// Модель представляющая Должника в форме создания производства
    /// </summary>
    public class Debtor:IEquatable<Debtor>
    {        
        /// <summary>
        /// Уникальный идентификатор
        /// </summary>
        public Guid Id { get; set; }
        /// <summary>
        /// Полное имя компании
        /// </summary>
        public string FullName { get; set; }
        /// <summary>
        /// Сокращенное имя компании
        /// </summary>
        public string ShortName { get; set; }
        /// <summary>
        /// ИНН компании
        /// </summary>
        public string Inn { get; set; }
        /// <summary>
        /// ОГРН компании
        /// </summary>
        public string Ogrn { get; set; }
        /// <summary>
        /// Адрес местоположения компании
        /// </summary>
        public Address Address { get; set; }
        /// <summary>
        /// Фамилия представителя
        /// </summary>
        public string LeaderLastName { get; set; }
        /// <summary>
        /// Имя представителя
        /// </summary>
        public string LeaderFirstName { get; set; }
        /// <summary>
        /// Ортество представителя
        /// </summary>
        public string LeaderMiddleName { get; set; }
        /// <summary>
        /// Полное имя представителя
        /// </summary>
        public string LeaderFullName  { get; set; }
        /// <summary>
        /// Вид представителя
        /// </summary>
        public DebtorLeaderType LeaderType { get; set; }
        /// <summary>
        /// These three names, like Id, are ignored by Equals and GetHashCode, so two debtors that
        /// differ only here compare equal.
        /// </summary>
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }


        /// <summary>
        /// Only objects of exactly the same runtime type are compared further; a null or
        /// differently typed argument gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj))
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != GetType())
            {
                return false;
            }
            return Equals((Debtor)obj);
        }

        /// <summary>
        /// Handles a null argument itself, returning false, and the same reference, returning true,
        /// before any member is compared.
        /// </summary>
        public bool Equals(Debtor other)
        {
            if (ReferenceEquals(null, other))
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // Strings are compared ordinally and case-sensitively. Address goes through the static
            // object.Equals, so two null addresses match; otherwise Address.Equals(object) decides
            // by the eight parts. LeaderType is compared by value.
            return string.Equals(FullName, other.FullName) && string.Equals(ShortName, other.ShortName) && string.Equals(Inn, other.Inn) && string.Equals(Ogrn, other.Ogrn) && string.Equals(LeaderFirstName, other.LeaderFirstName) && string.Equals(LeaderFullName, other.LeaderFullName) && string.Equals(LeaderLastName, other.LeaderLastName) && string.Equals(LeaderMiddleName, other.LeaderMiddleName) && Equals(Address, other.Address) && Equals(LeaderType, other.LeaderType);
        }

        /// <summary>
        /// Folds the same ten members as Equals, each step computing hash*397 xor the next member's
        /// hash. Null strings and a null Address add 0, and unchecked lets the overflow wrap.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hashCode = (FullName != null ? FullName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (ShortName != null ? ShortName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Inn != null ? Inn.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Ogrn != null ? Ogrn.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Address != null ? Address.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (LeaderLastName != null ? LeaderLastName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (LeaderFirstName != null ? LeaderFirstName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (LeaderMiddleName != null ? LeaderMiddleName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (LeaderFullName != null ? LeaderFullName.GetHashCode() : 0);
                // An enum's hash is its underlying value, so General adds 0 here and
                // Administrative adds 1.
                hashCode = (hashCode * 397) ^ LeaderType.GetHashCode();
                return hashCode;
            }
        }
    }
}
