/*
 * Describes the property listed in the petition data as nested plain classes. Immovable and
 * movable property are split into categories, and alongside them come accounts, shares, other
 * securities and a Cash group of five lists. Categories of one kind share a base class and add no
 * fields, so they differ only by the list that holds them. Every value, including cost, area,
 * balance and dates, is a string, and places are given by a nested Address.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class Inventory
    {
        public InventoryData Data;
    }

    /// <summary>
    /// Root of the inventory. Accounts, Shares and OtherSecurities are flat lists, while immovable,
    /// movable and Cash property split further into category lists.
    /// </summary>
    public class InventoryData
        {
            public ImmovableProperty Immovable;
            public MovableProperty Movable;
            public IList<Accounts> Accounts;
            public IList<Shares> Shares;
            public IList<OtherSecurities> OtherSecurities;
            public Cash Cash;
           
    }

    /// <summary>
    /// Five category lists, all of ImmovableBase-derived types.
    /// </summary>
    public class ImmovableProperty
    {
        public IList<ImmovableLand> Land;
        public IList<ImmovableHome> Home;
        public IList<ImmovableApartments> Apartments;
        public IList<ImmovableGarages> Garages;
        public IList<ImmovableOther> Other;
    }

    /// <summary>
    /// Fields shared by every immovable category. Cost and area are strings, so any sum or
    /// comparison needs parsing by the reader.
    /// </summary>
    public class ImmovableBase
    {
        public Address address;
        public string name;
        public string description;
        public string type;
        public string ownership_type;
        public string ownership;
        public string area;
        public string cost;
        public string purchase_name;
        public string purchase_date;
        public string purchase_number;
        public string mortgageeId;
        public string group;
    }
    /// <summary>
    /// Adds nothing to ImmovableBase, as with the other four immovable categories; only the list it
    /// sits in sets it apart.
    /// </summary>
    public class ImmovableLand : ImmovableBase
    {
        
    }
    public class ImmovableHome : ImmovableBase
    {
        
    }
    public class ImmovableApartments : ImmovableBase
    {
        
    }
    public class ImmovableGarages : ImmovableBase
    {
        
    }
    public class ImmovableOther : ImmovableBase
    {
        
    }

    


    /// <summary>
    /// Seven category lists, all of MovableBase-derived types.
    /// </summary>
    public class MovableProperty
    {
        public IList<MovableCars> Cars;
        public IList<MovableLorries> Lorries;
        public IList<MovableMoto> Moto;
        public IList<MovableAgricultural> Agricultural;
        public IList<MovableWater> Water;
        public IList<MovableAir> Air;
        public IList<MovableOther> Other;
    }

    /// <summary>
    /// Fields shared by every movable category. Unlike ImmovableBase, it has model, year and
    /// identification_number but no area or purchase fields.
    /// </summary>
    public class MovableBase
    {
        public Address address;
        public string name;
        public string model;
        public string year;
        public string description;
        public string type;
        public string ownership_type;
        public string ownership;
        public string identification_number;
        public string cost;
        public string mortgageeId;
        public string group;
    }
    /// <summary>
    /// Adds no fields to MovableBase, like the other six movable categories.
    /// </summary>
    public class MovableCars : MovableBase
    {
        
    }
    public class MovableLorries : MovableBase
    {
        
    }
    public class MovableMoto : MovableBase
    {
        
    }
    public class MovableAgricultural : MovableBase
    {
        
    }
    public class MovableWater : MovableBase
    {
        
    }
    public class MovableAir : MovableBase
    {
        
    }
    public class MovableOther : MovableBase
    {
        
    }





/// <summary>
/// One account entry; it has no categories and no base class, unlike the property kinds above.
/// </summary>
public class Accounts
    {
        public Address address;
        public string name;
        public string description;
        public string type;
        public string valuta;
        public string date_opening;
        public string balance;
        public string group;
        public string account_number;
        public string account_bik;
    }

    /// <summary>
    /// One share entry with its capital and proportion values, all strings; it has no ownership or
    /// mortgageeId field.
    /// </summary>
    public class Shares
    {
        public Address address;
        public string name;
        public string description;
        public string form_incorporation;
        public string capital;
        public string proportion_portion;
        public string proportion_nominal;
        public string proportion_stock;
        public string participation_agreement;
        public string participation_date;
        public string participation_number;
        public string capital_sum;
        public string farm_property;
        public string farm_share;
        public string group;

    }
    /// <summary>
    /// One security entry; nominal, total and total_cost are strings.
    /// </summary>
    public class OtherSecurities
    {
        public Address address;
        public string description;
        public string person_released_security;
        public string nominal;
        public string total;
        public string total_cost;
        public string name;
        public string group;
    }

    /// <summary>
    /// Five category lists, all of CashBase-derived types.
    /// </summary>
    public class Cash
    {
        public IList<CashFund> Fund;
        public IList<CashJewelry> Jewelry;
        public IList<CashArt> Art;
        public IList<CashProfessional> Professional;
        public IList<CashOther> Other;
    }

    /// <summary>
    /// Fields shared by the Cash categories; cost_sum and the location_ fields are strings, like
    /// every other value here.
    /// </summary>
    public class CashBase
    {
        public Address address;
        public string type;
        public string name;
        public string cost_sum;
        public string location_type;
        public string location_credit_institution;
        public string location_agreement;
        public string location_number;
        public string location_date;
        public string description;
        public string mortgageeId;
        public string group;
    }

    /// <summary>
    /// Adds nothing to CashBase, as with the other four Cash categories.
    /// </summary>
    public class CashFund : CashBase
    {
        
    }
    public class CashJewelry : CashBase
    {
        
    }
    public class CashArt : CashBase
    {
        
    }
    public class CashProfessional : CashBase
    {
        
    }
    public class CashOther : CashBase
    {
        
    }
}
