/*
 * Declares a public class with no fields, properties or methods.
 */
using System.Web;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class AssemblySerializer
    {
    }
}
