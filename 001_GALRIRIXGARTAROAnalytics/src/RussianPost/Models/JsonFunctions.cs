// Part of the Russian Post service stand-in: the JSON text its requests are built from.
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Analytics.RussianPost.Models
{
    public static class JsonFunctions
    {
        public static string WriteToString(object value)
        {
            return new JavaScriptSerializer().Serialize(value);
        }
    }
}
