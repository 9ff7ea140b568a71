/*
 * Describes one real-estate object in eleven settable fields and gives it value equality. Two
 * instances are equal when their runtime types match and all eleven fields match, and the hash
 * code mixes the same eleven fields so that equal instances hash alike.
 */
namespace GALRIRIX.GARTARO.Model
{
    public class RealEstateInfo
    {
        #region [ Свойства ]

        /// <summary>
        /// Назначение имущества
        /// </summary>
        public string Appointment { get; set; }

        /// <summary>
        /// Местонахождение [Адрес объекта]
        /// </summary>
        public string Address { get; set; }
    
        /// <summary>
        /// Площадь объекта
        /// </summary>
        public double SquareObject { get; set; }
    
        /// <summary>
        /// Кадастровый номер
        /// </summary>
        public string KadastrNumber { get; set; }
    
        /// <summary>
        /// Вид права
        /// </summary>
        public string VidRight { get; set; }
    
        /// <summary>
        /// Дата госрегистрации [Дата регистрации права]
        /// </summary>
        public string DateGosReg { get; set; }
    
        /// <summary>
        /// Номер госрегистрации [Номер регистрации права]
        /// </summary>
        public string NumberGosReg { get; set; }
    
        /// <summary>
        /// Основание госрегистрации [Документ права]
        /// </summary>
        public string FoundationGosReg { get; set; }
    
        /// <summary>
        /// Дата прекращения права
        /// </summary>
        public string DateTerminationRight { get; set; }

        /// <summary>
        /// Ограничения
        /// </summary>
        public string RestrictionRight { get; set; }

        /// <summary>
        /// Информация/Комментарии
        /// </summary>
        public string Info { get; set; }

        /// <summary>
        /// The exact runtime type must match, so an instance of a derived class never equals a base
        /// instance; otherwise the typed overload decides.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != this.GetType()) return false;
            return Equals((RealEstateInfo)obj);
        }

        public override int GetHashCode()
        {
            // unchecked lets the multiplications wrap on overflow instead of throwing, even in a
            // checked build.
            unchecked
            {
                // A null string contributes 0. For example, with Appointment null and Address
                // hashing to h, the second step gives (0*397)^h = h; each later field multiplies
                // the running value by 397 before XORing in its own hash.
                var hashCode = (Appointment != null ? Appointment.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Address != null ? Address.GetHashCode() : 0);
                // Equal doubles produce equal hashes, which keeps this line consistent with
                // SquareObject.Equals in the typed overload.
                hashCode = (hashCode * 397) ^ SquareObject.GetHashCode();
                hashCode = (hashCode * 397) ^ (KadastrNumber != null ? KadastrNumber.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (VidRight != null ? VidRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (DateGosReg != null ? DateGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (NumberGosReg != null ? NumberGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (FoundationGosReg != null ? FoundationGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (DateTerminationRight != null ? DateTerminationRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (RestrictionRight != null ? RestrictionRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Info != null ? Info.GetHashCode() : 0);
                return hashCode;
            }
        }

        /// <summary>
        /// Strings are compared ordinally and case-sensitively, and two nulls count as equal.
        /// Because every field is settable, changing one after the instance is placed in a
        /// hash-based collection leaves it under its old hash.
        /// </summary>
        public bool Equals(RealEstateInfo other)
        {
            if (ReferenceEquals(null, other)) return false;
            if (ReferenceEquals(this, other)) return true;
            return string.Equals(Appointment, other.Appointment) && string.Equals(Address, other.Address) && SquareObject.Equals(other.SquareObject) && string.Equals(KadastrNumber, other.KadastrNumber) && string.Equals(VidRight, other.VidRight) && string.Equals(DateGosReg, other.DateGosReg) && string.Equals(NumberGosReg, other.NumberGosReg) && string.Equals(FoundationGosReg, other.FoundationGosReg) && string.Equals(DateTerminationRight, other.DateTerminationRight) && string.Equals(Info, other.Info) && string.Equals(RestrictionRight, other.RestrictionRight);
        }

        #endregion
    }
}
