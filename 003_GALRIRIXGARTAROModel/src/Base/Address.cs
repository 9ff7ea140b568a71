/*
 * Models an address made of an index string, four AddressField levels and house-level strings. It
 * can be built empty or from a JSON string read with Newtonsoft.Json, and GetAAddress joins the
 * street-level parts into one line.
 */
using System.Linq;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.Model.Base
{
    /// <summary>
    /// One address level holding its shown text and its id, both of which default to empty strings.
    /// </summary>
    public class AddressField
    {
        public string text = "";
        public string id = "";
    }

    public class AddressModel
    {

        public string индекс = "";
        public AddressField субъект = new AddressField();
        public AddressField район = new AddressField();
        public AddressField город = new AddressField();
        public AddressField улица = new AddressField();
        public string дом = "";
        public string корпус = "";
        public string квартира = "";
        public string полныйАдрес = "";

        public AddressModel()
        {
        }

        /// <summary>
        /// The street part (street, house, building, flat) joined with ", " as the address columns
        /// hold it, empty parts left out: "Lenina, 5, 12".
        /// </summary>
        public string GetAAddress()
        {
            return string.Join(", ", new[] { улица.text, дом, корпус, квартира }.Where(part => !string.IsNullOrEmpty(part)));
        }

        /// <summary>
        /// Null or empty input leaves every field at its default. Otherwise the JSON is
        /// deserialized into a temporary model whose fields are copied one by one, and any
        /// exception while parsing or copying is rethrown as BOException.
        /// </summary>
        public AddressModel(string addressJSONString)
        {
            if (!string.IsNullOrEmpty(addressJSONString))
            {
                var address = new AddressModel();
                try
                {
                    address = Newtonsoft.Json.JsonConvert.DeserializeObject<AddressModel>(addressJSONString);
                    this.индекс = address.индекс;
                    this.субъект = address.субъект;
                    this.район = address.район;
                    this.город = address.город;
                    this.улица = address.улица;
                    this.дом = address.дом;
                    this.корпус = address.корпус;
                    this.квартира = address.квартира;
                    this.полныйАдрес = address.полныйАдрес;
                }
                catch (System.Exception exc)
                {
                    throw new BOException("Ошибка при получении адреса", exc.InnerException);
                }

            }
        }
    }
}
