/*
 * Extension that turns any object into JSON text, using a new JavaScriptSerializer on each call.
 */
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.WebForms.Helpers
{
    public static class StringHelpers
    {
        public static string ToJsonString(this object obj)
        {
            var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            return serializer.Serialize(obj);
        }
    }
}
