/*
 * Holds an item's name, three separate price figures, a quantity and two flags as plain settable
 * properties, with no checks or derived values.
 */
namespace GALRIRIX.GARTARO.Model.Base
{
    public class ItemsListModel
    {
        public string Name { get; set; }
        public double PriceBalance { get; set; }
        public double PricePermanent { get; set; }
        public double PriceEstimation { get; set; }
        public bool Exclude { get; set; }
        public bool Mortagee { get; set; }
        public double Quantity { get; set; }
        public string Gname { get; set; }
    }
}
