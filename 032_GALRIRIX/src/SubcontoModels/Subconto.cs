/*
 * Wraps one subconto value. Description and Code are server properties cast to string. IsGroup
 * calls the server method and counts only a double 1.0 as true.
 */
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace SubcontoModels
{
    /// <summary>
    /// Значение субконто.
    /// </summary>
    internal class Subconto : BaseObject, ISubconto
    {
        public Subconto(object parent) : base(parent){}

        public string Description
        {
            get { return (string)GetProperty("Description"); }
        }

        public string Code
        {
            get { return (string)GetProperty("Code"); }
        }

        public bool IsGroup()
        {
            return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
        }
    }
}
