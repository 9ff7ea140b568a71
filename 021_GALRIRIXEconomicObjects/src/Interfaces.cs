using System;
using GALRIRIX.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects
{
    /// <summary>
    /// A record of the estate or of the accounts that the import creates, edits and deletes in a
    /// transaction.
    /// </summary>
    public interface IObject : IEconomicItem, INoteable, IEditable
    {
        void Delete(ITransaction t);
    }

    /// <summary>
    /// An income or expense on the debtor's account.
    /// </summary>
    public interface IAccountTransaction : IObject
    {
        string DoumentNumber { get; set; }
        string Contact { get; set; }
        string DocumentType { get; set; }
        double Amount { get; set; }
        DateTime DateDocument { get; set; }
        DateTime DateTransaction { get; set; }
        string BasePayment { get; set; }
        string Category { get; set; }
        string SubCategory { get; set; }
        object DeptorAccount { get; set; }
        UIParameter Account { get; set; }
    }

    /// <summary>
    /// An item of the bankruptcy estate, numbered and named.
    /// </summary>
    public interface IMassa : IObject, INamed, INumbered
    {
    }

    /// <summary>
    /// A property item of the estate.
    /// </summary>
    public interface IMassaObject : IMassa
    {
        string InventoryNumber { get; set; }
        int? MadeYear { get; set; }
        double? Quantity { get; set; }
        string QuantityUnit { get; set; }
        double PriceBalance { get; set; }
        double PricePermanent { get; set; }
        double PriceEstimation { get; set; }
        DateTime? WriteOffDate { get; set; }
        string WriteOffReason { get; set; }
        bool IsExclude { get; set; }
        bool IsAvailable { get; set; }
        bool IsAtBalance { get; set; }
        double PriceSold { get; set; }
        string SoldContractNumber { get; set; }
        DateTime? SoldDate { get; set; }
        object Group { get; set; }
        object SubGroup { get; set; }
        object Claim { get; set; }
    }

    /// <summary>
    /// Money of the estate.
    /// </summary>
    public interface IMassaCash : IMassa, IQuantifiable
    {
        string QuantityUnit { get; set; }
        int TypeCash { get; set; }
        object Bank { get; set; }
    }

    /// <summary>
    /// VAT of the estate.
    /// </summary>
    public interface IMassaNDS : IMassa, IQuantifiable
    {
    }

    /// <summary>
    /// A receivable of the estate: what a debitor owes the debtor.
    /// </summary>
    public interface IMassaDeptorsDebt : IMassa, IQuantifiable, IDated
    {
        string Debitor { get; set; }
        string DebitorAddress { get; set; }
        string INN { get; set; }
        double AssessedValue { get; set; }
        bool IsExclude { get; set; }
    }
}
