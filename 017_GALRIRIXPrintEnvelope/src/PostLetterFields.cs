using GALRIRIX.Common;
using GALRIRIX.Common.Plugable;
using System.Xml.Serialization;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    ///     Почтовые поля.
    /// </summary>
    public class PostLetterFields : IPostLetterFields
    {
        /// <summary>
        ///     Вес.
        /// </summary>
        public double Weight { get; set; }

        /// <summary>
        ///     Объявленная ценность.
        /// </summary>
        public double Price { get; set; }

        /// <summary>
        ///     Плата за пересылку.
        /// </summary>
        public double FeeForShipping { get; set; }

        /// <summary>
        ///     Сумма наложеного платежа.
        /// </summary>
        public double AmountOfCOD { get; set; }

        /// <summary>
        ///     Отметки особые.
        /// </summary>
        public string SpecialNote { get; set; }

        /// <summary>
        ///     Номер почтового идентификатора
        /// </summary>
        public string PostalNumber { get; set; }
    }
}
