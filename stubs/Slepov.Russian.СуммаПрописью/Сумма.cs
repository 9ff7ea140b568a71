// Stand-in for Slepov.Russian.СуммаПрописью (the amount-in-words library, not served):
// a money amount in words, the main unit in words and the fraction in two digits, as in
// "Сто двадцать три рубля 45 копеек". Caller: 017 Data.PriceToPrint.
using System;

namespace Slepov.Russian.СуммаПрописью
{
    /// <summary>Валюта: основная и дробная единица.</summary>
    public class Валюта
    {
        public static readonly Валюта Рубли = new Валюта(
            new ЕдиницаИзмерения(РодЧисло.Мужской, "рубль", "рубля", "рублей"),
            new ЕдиницаИзмерения(РодЧисло.Женский, "копейка", "копейки", "копеек"));

        public Валюта(ЕдиницаИзмерения основная, ЕдиницаИзмерения дробная)
        {
            Основная = основная;
            Дробная = дробная;
        }

        public ЕдиницаИзмерения Основная { get; private set; }
        public ЕдиницаИзмерения Дробная { get; private set; }
    }

    public static class Сумма
    {
        /// <summary>Сумма прописью с заглавной буквы, копейки цифрами.</summary>
        public static string Пропись(double сумма, Валюта валюта)
        {
            decimal точно = Math.Round((decimal)сумма, 2, MidpointRounding.AwayFromZero);
            decimal целое = Math.Truncate(точно);
            int дробь = (int)Math.Abs((точно - целое) * 100);
            string слова = Число.Пропись(целое, валюта.Основная.Род);
            string текст = string.Format("{0} {1} {2:00} {3}", слова, валюта.Основная.Форма(целое), дробь, валюта.Дробная.Форма(дробь));
            return char.ToUpper(текст[0]) + текст.Substring(1);
        }
    }
}
