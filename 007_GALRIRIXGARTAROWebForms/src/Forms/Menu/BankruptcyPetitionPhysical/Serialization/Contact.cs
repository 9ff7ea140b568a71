/*
 * A person or organisation in the petition data; ArbitrTransformer matches the creditor_id and
 * debtor_id of monetary entries against its id.
 */
using System.Web;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class Contact
    {
        public Address address;
        public string id;
        public string name;
        public string type;
        public string inn;
        public string type_contact;
    }
}
