using GALRIRIX.PrintEnvelope;
using GALRIRIX.PrintEnvelope.CustomBlank;
namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Вспомогательный класс для работы с CustomBlank
    /// </summary>
    public class CustomBlankUtil
    {
        /// <summary>
        /// Создает строковое представление размера блака
        /// </summary>
        /// <param name="blank"></param>
        /// <returns></returns>
        public static string BuildSizeText(ICustomBlank blank)
        {
            // The size is printed in millimetres, width first and then height.
            return string.Format("{0} x {1} мм", blank.Width, blank.Height);
        }
    }
}
