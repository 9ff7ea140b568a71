/*
 * Wraps one JSON-named string. It is never parsed here and is null by default.
 */
namespace GALRIRIX.GARTARO.Model.Base
{
    public class PersonalItemModel
    {
        public string PersonalItemsJson { get; set; }
    }
}
