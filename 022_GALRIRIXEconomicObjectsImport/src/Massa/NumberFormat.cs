/*
 * Parses the cell as an integer and stores it in the item's Number, under id 'z'.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NumberFormat : IntParser
    {
        public NumberFormat() : base('z', "Номер", "Massa") { }
        protected override void ApplyValue(int value, IEconomicItem em)
        {
            ((IMassa)em).Number = value;
        }
    }
}
