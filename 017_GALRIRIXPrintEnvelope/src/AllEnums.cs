/*
 * Enumerations shared by the envelope printing code: text alignment, the two blank kinds with code
 * and description attributes, envelope and form layouts, address direction and field kind.
 */
#region

using System.Xml.Serialization;
using GALRIRIX.Common.DataMap;
#endregion
namespace GALRIRIX.PrintEnvelope
{
    public enum AlignMode
    {
        Left,
        Middle,
        Right,
        None
    }

    public enum ETypeBlank
    {
        [CodeAndDescription("0", "Уведомление")]
        Notify,
        [CodeAndDescription("1", "Конверт")]
        Letter,
    }

    public enum EnvelopeSize
    {
        /// <summary>
        /// EnvelopeNone is -1, so EnvelopeC6 starts at 0, and End follows CustomBlank as the last
        /// value.
        /// </summary>
        EnvelopeNone = -1,
        EnvelopeC6,
        EnvelopeE65,
        EnvelopeC5,
        EnvelopeC4,
        EnvelopeB4,
        FormJaF7p,
        Form119,
        Form119_new,
        Form119_ua,
        Form119_Kamch,
        Form119_Irkutsk,
        CustomBlank,
        End
    }

    public enum TypeData
    {
        To,
        From
    }

    public enum TypeField
    {
        Name,
        Address,
        Index
    }
}
