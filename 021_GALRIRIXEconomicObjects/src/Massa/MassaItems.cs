/*
 * Four buffered estate item classes, one per estate interface: property, money, VAT and
 * receivable. Each class holds its interface's fields as plain auto-properties and overrides Type
 * to return itself. Its CopyTo assigns the inherited Number, Name and Note, then its own fields,
 * onto another object of the same interface. Values pass straight through, so nulls in nullable
 * fields stay null, and the object-typed fields hand over the same references rather than new
 * objects.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Buffered property item; CopyTo writes every field into the item of the target store.
    /// </summary>
    public class MassaObject : Massa, IMassaObject
    {
        /// <summary>
        /// Returns this concrete class, the same pattern each class in this file follows with its
        /// own type.
        /// </summary>
        public override Type Type { get { return typeof(MassaObject); } }

        public string InventoryNumber { get; set; }
        public int? MadeYear { get; set; }
        public double? Quantity { get; set; }
        public string QuantityUnit { get; set; }
        public double PriceBalance { get; set; }
        public double PricePermanent { get; set; }
        public double PriceEstimation { get; set; }
        public DateTime? WriteOffDate { get; set; }
        public string WriteOffReason { get; set; }
        public bool IsExclude { get; set; }
        public bool IsAvailable { get; set; }
        public bool IsAtBalance { get; set; }
        public double PriceSold { get; set; }
        public string SoldContractNumber { get; set; }
        public DateTime? SoldDate { get; set; }
        /// <summary>
        /// Group, SubGroup and Claim are untyped references; CopyTo assigns the same instances to
        /// the target, so both objects then point at one group, subgroup and claim.
        /// </summary>
        public object Group { get; set; }
        public object SubGroup { get; set; }
        public object Claim { get; set; }

        /// <summary>
        /// Number, Name and Note are inherited and come first; the rest follow IMassaObject's
        /// declaration order. A property added to the interface needs a matching line here, or the
        /// target silently keeps its old value.
        /// </summary>
        public void CopyTo(IMassaObject obj)
        {
            obj.Number = Number;
            obj.Name = Name;
            obj.Note = Note;
            obj.InventoryNumber = InventoryNumber;
            obj.MadeYear = MadeYear;
            obj.Quantity = Quantity;
            obj.QuantityUnit = QuantityUnit;
            obj.PriceBalance = PriceBalance;
            obj.PricePermanent = PricePermanent;
            obj.PriceEstimation = PriceEstimation;
            obj.WriteOffDate = WriteOffDate;
            obj.WriteOffReason = WriteOffReason;
            obj.IsExclude = IsExclude;
            obj.IsAvailable = IsAvailable;
            obj.IsAtBalance = IsAtBalance;
            obj.PriceSold = PriceSold;
            obj.SoldContractNumber = SoldContractNumber;
            obj.SoldDate = SoldDate;
            obj.Group = Group;
            obj.SubGroup = SubGroup;
            obj.Claim = Claim;
        }
    }

    /// <summary>
    /// Buffered money item of the estate.
    /// </summary>
    public class MassaCash : Massa, IMassaCash
    {
        public override Type Type { get { return typeof(MassaCash); } }

        /// <summary>
        /// Amount fulfils IQuantifiable, which IMassaCash inherits.
        /// </summary>
        public double Amount { get; set; }
        public string QuantityUnit { get; set; }
        public int TypeCash { get; set; }
        /// <summary>
        /// Bank is whatever object the editor or import stored; UCMassaCash puts a picked
        /// UIParameter here.
        /// </summary>
        public object Bank { get; set; }

        public void CopyTo(IMassaCash obj)
        {
            obj.Number = Number;
            obj.Name = Name;
            obj.Note = Note;
            obj.Amount = Amount;
            obj.QuantityUnit = QuantityUnit;
            obj.TypeCash = TypeCash;
            obj.Bank = Bank;
        }
    }

    /// <summary>
    /// Buffered VAT item of the estate.
    /// </summary>
    public class MassaNDS : Massa, IMassaNDS
    {
        public override Type Type { get { return typeof(MassaNDS); } }

        /// <summary>
        /// Amount is the only field of its own here, fulfilling IQuantifiable.
        /// </summary>
        public double Amount { get; set; }

        public void CopyTo(IMassaNDS obj)
        {
            obj.Number = Number;
            obj.Name = Name;
            obj.Note = Note;
            obj.Amount = Amount;
        }
    }

    /// <summary>
    /// Buffered receivable of the estate.
    /// </summary>
    public class MassaDeptorsDebt : Massa, IMassaDeptorsDebt
    {
        public override Type Type { get { return typeof(MassaDeptorsDebt); } }

        public double Amount { get; set; }
        /// <summary>
        /// Nullable to satisfy IDated, so an unknown date is carried as null into the target.
        /// </summary>
        public DateTime? Date { get; set; }
        public string Debitor { get; set; }
        public string DebitorAddress { get; set; }
        public string INN { get; set; }
        public double AssessedValue { get; set; }
        public bool IsExclude { get; set; }

        /// <summary>
        /// Copies the inherited number, name and note, then the amount, date, debitor fields,
        /// assessed value and exclusion flag, in that order.
        /// </summary>
        public void CopyTo(IMassaDeptorsDebt obj)
        {
            obj.Number = Number;
            obj.Name = Name;
            obj.Note = Note;
            obj.Amount = Amount;
            obj.Date = Date;
            obj.Debitor = Debitor;
            obj.DebitorAddress = DebitorAddress;
            obj.INN = INN;
            obj.AssessedValue = AssessedValue;
            obj.IsExclude = IsExclude;
        }
    }
}
