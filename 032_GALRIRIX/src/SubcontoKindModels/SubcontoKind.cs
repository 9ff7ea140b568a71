/*
 * Wraps one subconto kind from the server, and each member is a late-bound call on the wrapped
 * object. Selected passes its result through TypesUtils.DoubleToBool, which tests
 * value.Equals(1.0). So only a boxed double 1.0 gives true, and a boxed int 1 gives false. String
 * results are cast directly, so a non-string result throws.
 */
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace SubcontoKindModels
{
    /// <summary>
    /// Вид субконто.
    /// </summary>
    internal class SubcontoKind : BaseObject, ISubcontoKind
    {
        public SubcontoKind(object parent) : base(parent){}

        public bool Selected()
        {
            return TypesUtils.DoubleToBool(InvokeMethod("Selected"));
        }

        public int Number()
        {
            // The value is converted to int whatever numeric type the server returns.
            return System.Convert.ToInt32(InvokeMethod("Number"));
        }

        public string SubcontoType()
        {
            return (string)InvokeMethod("SubcontoType");
        }

        public string Identifier()
        {
            return (string)InvokeMethod("Identifier");
        }
    }
}
