/*
 * Root of the petition data: the profile, the inventory, creditor and debtor claims, and the
 * contacts those claims refer to by id.
 */
using System.Collections.Generic;


namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class DataBankrot 
    {
        public Main Main;
        public Inventory Inventory;
        public Creditors Creditors;
        public Debtors Debtors;
        public IList<Contact> Contacts;
        public InfoJson Info; 
        
    }
}
