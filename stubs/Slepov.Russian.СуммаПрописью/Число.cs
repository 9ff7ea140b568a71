// Stand-in for Slepov.Russian.СуммаПрописью (the amount-in-words library, not served):
// writes whole numbers in Russian words, in the gender asked and with the unit in the form
// the number takes (1 / 2-4 / 5 and more, 11-14 always the third). Callers: 017 Data.PriceToPrint,
// 004 ReportBO (ItemCount).
using System;
using System.Text;

namespace Slepov.Russian.СуммаПрописью
{
    /// <summary>Грамматический род числа или единицы измерения.</summary>
    public enum РодЧисло
    {
        Мужской,
        Женский,
        Средний
    }

    /// <summary>Единица измерения: её род и три формы (для 1, для 2-4, для 5 и больше).</summary>
    public class ЕдиницаИзмерения
    {
        public ЕдиницаИзмерения(РодЧисло род, string один, string два, string пять)
        {
            Род = род;
            Один = один;
            Два = два;
            Пять = пять;
        }

        public РодЧисло Род { get; private set; }
        public string Один { get; private set; }
        public string Два { get; private set; }
        public string Пять { get; private set; }

        /// <summary>Форма единицы, согласованная с числом.</summary>
        public string Форма(decimal число)
        {
            decimal сотни = Math.Abs(Math.Truncate(число)) % 100;
            if (сотни >= 11 && сотни <= 14) return Пять;
            switch ((int)(сотни % 10))
            {
                case 1: return Один;
                case 2: case 3: case 4: return Два;
                default: return Пять;
            }
        }
    }

    public static class Число
    {
        private static readonly string[] единицыМ = { "", "один", "два", "три", "четыре", "пять", "шесть", "семь", "восемь", "девять" };
        private static readonly string[] десятьДевятнадцать = { "десять", "одиннадцать", "двенадцать", "тринадцать", "четырнадцать", "пятнадцать", "шестнадцать", "семнадцать", "восемнадцать", "девятнадцать" };
        private static readonly string[] десятки = { "", "", "двадцать", "тридцать", "сорок", "пятьдесят", "шестьдесят", "семьдесят", "восемьдесят", "девяносто" };
        private static readonly string[] сотни = { "", "сто", "двести", "триста", "четыреста", "пятьсот", "шестьсот", "семьсот", "восемьсот", "девятьсот" };

        private static readonly ЕдиницаИзмерения[] разряды =
        {
            new ЕдиницаИзмерения(РодЧисло.Женский, "тысяча", "тысячи", "тысяч"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "миллион", "миллиона", "миллионов"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "миллиард", "миллиарда", "миллиардов"),
            new ЕдиницаИзмерения(РодЧисло.Мужской, "триллион", "триллиона", "триллионов"),
        };

        /// <summary>
        /// Пропись целой части числа с единицей измерения: 0,55 даёт "ноль гривен", 21 копейку -
        /// "двадцать одна копейка".
        /// </summary>
        public static string Пропись(double число, ЕдиницаИзмерения единица)
        {
            // The whole part; the small guard keeps 54.9999999 (from 0.55 * 100) at 55.
            decimal целое = Math.Truncate((decimal)число + (число < 0 ? -0.000001m : 0.000001m));
            return Пропись(целое, единица.Род) + " " + единица.Форма(целое);
        }

        /// <summary>Дописывает число прописью в нужном роде к строке и возвращает её.</summary>
        public static StringBuilder Пропись(long число, РодЧисло род, StringBuilder результат)
        {
            return результат.Append(Пропись((decimal)число, род));
        }

        internal static string Пропись(decimal число, РодЧисло род)
        {
            if (число == 0) return "ноль";
            StringBuilder слова = new StringBuilder();
            if (число < 0)
            {
                слова.Append("минус");
                число = -число;
            }
            decimal[] тройки = new decimal[разряды.Length + 1];
            for (int i = 0; i < тройки.Length; i++)
            {
                тройки[i] = число % 1000;
                число = Math.Truncate(число / 1000);
            }
            for (int i = тройки.Length - 1; i >= 0; i--)
            {
                if (тройки[i] == 0) continue;
                ЕдиницаИзмерения разряд = i == 0 ? null : разряды[i - 1];
                Тройка(слова, (int)тройки[i], разряд == null ? род : разряд.Род);
                if (разряд != null) Добавить(слова, разряд.Форма(тройки[i]));
            }
            return слова.ToString();
        }

        private static void Тройка(StringBuilder слова, int число, РодЧисло род)
        {
            Добавить(слова, сотни[число / 100]);
            int остаток = число % 100;
            if (остаток >= 10 && остаток < 20)
            {
                Добавить(слова, десятьДевятнадцать[остаток - 10]);
                return;
            }
            Добавить(слова, десятки[остаток / 10]);
            int единица = остаток % 10;
            if (единица == 1 && род != РодЧисло.Мужской)
                Добавить(слова, род == РодЧисло.Женский ? "одна" : "одно");
            else if (единица == 2 && род == РодЧисло.Женский)
                Добавить(слова, "две");
            else
                Добавить(слова, единицыМ[единица]);
        }

        private static void Добавить(StringBuilder слова, string слово)
        {
            if (string.IsNullOrEmpty(слово)) return;
            if (слова.Length > 0) слова.Append(' ');
            слова.Append(слово);
        }
    }
}
