/*
 * Holds an address as it comes in the petition data, as plain public fields with no logic. Each
 * AddressField pairs an id with a text, and the number fields are plain strings.
 */
using System.Web;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class AddressField
    {
        public string id;
        public string text;
    }


    public class Address { 
        
        public AddressField Country;
        public AddressField Region;
        public AddressField Area;
        public AddressField City;
        public AddressField Town;
        public string text;
        public AddressField Street;
        public string HouseNumber;
        public string KorpusNumber;
        public string FlatNumber;



    }
}
