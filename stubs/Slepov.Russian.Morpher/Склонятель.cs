// Stand-in for Slepov.Russian.Morpher (the Russian declension library, not served): recognises a
// person's full name (Фамилия Имя Отчество, Имя Отчество Фамилия, Фамилия И.О., "оглы"/"кызы"),
// tells its gender and declines it into the six cases by the rules of the common Russian endings;
// agrees a noun with a number. Text that is not a person's name keeps its form in every case:
// the callers decline such text themselves (StringUtils.GetTextToPadezh).
using System;
using System.Text.RegularExpressions;
using Morpher;

namespace Slepov.Russian.Morpher
{
    public class Склонятель
    {
        private enum Роль { Фамилия, Имя, Отчество, Неизменяемое }

        private static readonly Regex слово = new Regex(@"^[А-ЯЁ][а-яёА-ЯЁ]*(-[а-яёА-ЯЁ]+)*$");
        private static readonly Regex инициалы = new Regex(@"^[А-ЯЁ]\.([А-ЯЁ]\.?)?$");
        private static readonly string[] мужскиеФамилии = { "ов", "ев", "ин", "ын", "ский", "цкий", "ой", "ый", "ий" };
        private static readonly string[] женскиеФамилии = { "ова", "ева", "ина", "ына", "ская", "цкая", "ая", "яя" };
        private static readonly string[] мужскиеИменаНаА = { "никита", "илья", "кузьма", "фома", "лука", "данила", "савва", "никола", "гаврила", "фока", "мина" };

        /// <summary>
        /// Разбирает текст. Пустой текст даёт null; ФИО - свои формы в шести падежах и род по
        /// отчеству (или по окончаниям фамилии и имени); прочий текст - себя во всех падежах.
        /// </summary>
        public IСклоняемое Проанализировать(string текст, params Признак[] признаки)
        {
            if (string.IsNullOrWhiteSpace(текст)) return null;
            string[] слова = текст.Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            Роль[] роли = Разобрать(слова);
            if (роли == null)
                return new Склоняемое(текст, РодЧисло.Мужской);

            bool мужской = Род(слова, роли);
            string[] формы = new string[6];
            for (int падеж = 0; падеж < 6; падеж++)
            {
                string[] склонённые = new string[слова.Length];
                for (int i = 0; i < слова.Length; i++)
                    склонённые[i] = Склонить(слова[i], роли[i], мужской, (Падеж)падеж);
                формы[падеж] = string.Join(" ", склонённые);
            }
            return new Склоняемое(формы, мужской ? РодЧисло.Мужской : РодЧисло.Женский);
        }

        /// <summary>Форма существительного при числе: 1 запись, 3 записи, 5 записей.</summary>
        public string Согласовать(uint число, string существительное)
        {
            uint сотни = число % 100, единицы = число % 10;
            if (сотни >= 11 && сотни <= 14 || единицы == 0 || единицы >= 5)
                return ФормаСуществительного(существительное, true);
            if (единицы == 1) return существительное;
            return ФормаСуществительного(существительное, false);
        }

        #region Разбор ФИО
        private static Роль[] Разобрать(string[] с)
        {
            int n = с.Length;
            if (n == 4 && (Н(с[3]) == "оглы" || Н(с[3]) == "кызы") && Имя(с[0]) && Имя(с[1]) && Имя(с[2]))
                return new[] { Роль.Фамилия, Роль.Имя, Роль.Неизменяемое, Роль.Неизменяемое };
            if (n == 3 && Имя(с[0]) && Имя(с[1]) && Имя(с[2]))
            {
                if (Отчество(с[2]) != null) return new[] { Роль.Фамилия, Роль.Имя, Роль.Отчество };
                if (Отчество(с[1]) != null) return new[] { Роль.Имя, Роль.Отчество, Роль.Фамилия };
            }
            if (n == 3 && Имя(с[0]) && инициалы.IsMatch(с[1]) && инициалы.IsMatch(с[2]))
                return new[] { Роль.Фамилия, Роль.Неизменяемое, Роль.Неизменяемое };
            if (n == 2 && Имя(с[0]) && инициалы.IsMatch(с[1]))
                return new[] { Роль.Фамилия, Роль.Неизменяемое };
            if (n == 2 && инициалы.IsMatch(с[0]) && Имя(с[1]))
                return new[] { Роль.Неизменяемое, Роль.Фамилия };
            // Two words without a patronymic: only a surname of the usual endings makes a name.
            if (n == 2 && Имя(с[0]) && Имя(с[1]) && с[1] != с[1].ToUpper()
                && Array.Exists(new[] { "ов", "ев", "ин", "ын", "ский", "цкий", "ова", "ева", "ина", "ына", "ская", "цкая" }, Н(с[0]).EndsWith))
                return new[] { Роль.Фамилия, Роль.Имя };
            return null;
        }

        private static bool Род(string[] с, Роль[] роли)
        {
            for (int i = 0; i < с.Length; i++)
                if (роли[i] == Роль.Отчество) return Отчество(с[i]).Value;
            string последнее = Н(с[с.Length - 1]);
            if (последнее == "оглы") return true;
            if (последнее == "кызы") return false;
            int ф = Array.IndexOf(роли, Роль.Фамилия);
            string фамилия = Н(с[ф]);
            if (Array.Exists(женскиеФамилии, фамилия.EndsWith)) return false;
            if (Array.Exists(мужскиеФамилии, фамилия.EndsWith)) return true;
            int и = Array.IndexOf(роли, Роль.Имя);
            if (и < 0) return true;
            string имя = Н(с[и]);
            return !((имя.EndsWith("а") || имя.EndsWith("я")) && Array.IndexOf(мужскиеИменаНаА, имя) < 0);
        }

        private static bool Имя(string с)
        {
            return слово.IsMatch(с);
        }

        /// <summary>true - мужское отчество, false - женское, null - не отчество.</summary>
        private static bool? Отчество(string с)
        {
            string н = Н(с);
            if (н.Length >= 5 && н.EndsWith("ич")) return true;
            if (н.Length >= 5 && (н.EndsWith("вна") || н.EndsWith("ична"))) return false;
            return null;
        }

        private static string Н(string с)
        {
            return с.ToLower().Replace('ё', 'е');
        }
        #endregion

        #region Склонение слов ФИО
        private static string Склонить(string слово, Роль роль, bool мужской, Падеж падеж)
        {
            if (роль == Роль.Неизменяемое || падеж == Падеж.Именительный) return слово;
            string[] части = слово.Split('-');
            for (int i = 0; i < части.Length; i++)
            {
                string часть = части[i];
                string н = Н(часть);
                if (роль == Роль.Имя && мужской && (н == "павел" || н == "лев"))
                {
                    // Беглая гласная: Павел - Павла, Лев - Льва.
                    часть = н == "павел" ? часть.Substring(0, 3) + часть.Substring(4) : часть.Substring(0, 1) + (часть == часть.ToUpper() ? "Ь" : "ь") + часть.Substring(2);
                    н = Н(часть);
                }
                int отрезать;
                string[] окончания = Правило(н, роль, мужской, out отрезать);
                if (окончания == null) continue;
                string окончание = окончания[(int)падеж - 1];
                if (часть.Length > 1 && часть == часть.ToUpper()) окончание = окончание.ToUpper();
                части[i] = часть.Substring(0, часть.Length - отрезать) + окончание;
            }
            return string.Join("-", части);
        }

        /// <summary>Окончания родительного, дательного, винительного, творительного, предложного.</summary>
        private static string[] Правило(string н, Роль роль, bool мужской, out int отрезать)
        {
            отрезать = 1;
            char последняя = н[н.Length - 1];
            char предпоследняя = н.Length > 1 ? н[н.Length - 2] : ' ';
            bool заднеязычная = "гкх".IndexOf(предпоследняя) >= 0, шипящая = "жшчщ".IndexOf(предпоследняя) >= 0;

            if (роль == Роль.Отчество)
            {
                if (мужской) { отрезать = 0; return new[] { "а", "у", "а", "ем", "е" }; }
                return new[] { "ы", "е", "у", "ой", "е" };
            }
            if (роль == Роль.Фамилия && мужской)
            {
                if (н.Length > 4 && н.EndsWith("ий"))
                {
                    отрезать = 2;
                    char перед = н[н.Length - 3];
                    return "гкх".IndexOf(перед) >= 0 ? new[] { "ого", "ому", "ого", "им", "ом" } : new[] { "его", "ему", "его", "им", "ем" };
                }
                if (н.Length > 3 && (н.EndsWith("ый") || н.EndsWith("ой")))
                {
                    отрезать = 2;
                    return new[] { "ого", "ому", "ого", "гкхжшчщ".IndexOf(н[н.Length - 3]) >= 0 ? "им" : "ым", "ом" };
                }
                if (н.EndsWith("ов") || н.EndsWith("ев") || н.EndsWith("ин") || н.EndsWith("ын"))
                {
                    отрезать = 0;
                    return new[] { "а", "у", "а", "ым", "е" };
                }
                if (н.EndsWith("ых") || н.EndsWith("их")) return null;
            }
            if (роль == Роль.Фамилия && !мужской)
            {
                if (н.EndsWith("ова") || н.EndsWith("ева") || н.EndsWith("ина") || н.EndsWith("ына"))
                    return new[] { "ой", "ой", "у", "ой", "ой" };
                if (н.EndsWith("ая")) { отрезать = 2; return new[] { "ой", "ой", "ую", "ой", "ой" }; }
                if (н.EndsWith("яя")) { отрезать = 2; return new[] { "ей", "ей", "юю", "ей", "ей" }; }
            }
            if (н.EndsWith("ия")) return new[] { "и", "и", "ю", "ей", "и" };
            if (последняя == 'я') return new[] { "и", "е", "ю", "ей", "е" };
            if (последняя == 'а')
                return new[] { заднеязычная || шипящая ? "и" : "ы", "е", "у", шипящая || предпоследняя == 'ц' ? "ей" : "ой", "е" };
            if (!мужской) // женские фамилии и имена на согласную не склоняются, кроме имён на -ь
                return роль == Роль.Имя && последняя == 'ь' ? new[] { "и", "и", "ь", "ью", "и" } : null;
            if (роль == Роль.Имя && н.EndsWith("ий")) return new[] { "я", "ю", "я", "ем", "и" };
            if (последняя == 'ь' || последняя == 'й') return new[] { "я", "ю", "я", "ем", "е" };
            if ("оеиуыэю".IndexOf(последняя) >= 0) return null;
            отрезать = 0;
            return new[] { "а", "у", "а", "жшчщц".IndexOf(последняя) >= 0 ? "ем" : "ом", "е" };
        }
        #endregion

        #region Существительные при числе
        private static readonly string[] мужскиеНаМягкийЗнак = { "тель", "арь", "ярь", "бль", "иль", "день", "ень" };

        /// <summary>Родительный падеж единственного (false) или множественного (true) числа.</summary>
        private static string ФормаСуществительного(string с, bool множественное)
        {
            if (string.IsNullOrEmpty(с)) return с;
            string н = Н(с);
            char последняя = н[н.Length - 1];
            char предпоследняя = н.Length > 1 ? н[н.Length - 2] : ' ';
            string основа = с.Substring(0, с.Length - 1);
            string результат;
            if (последняя == 'ь')
                результат = основа + (множественное ? "ей" : Array.Exists(мужскиеНаМягкийЗнак, н.EndsWith) ? "я" : "и");
            else if (н.EndsWith("ия") || н.EndsWith("ие"))
                результат = основа + (множественное ? "й" : последняя == 'я' ? "и" : "я");
            else if (последняя == 'я')
                результат = !множественное ? основа + "и" : предпоследняя == 'ь' ? основа.Substring(0, основа.Length - 1) + "ей" : основа + "ь";
            else if (последняя == 'а')
                результат = !множественное ? основа + ("гкхжшчщ".IndexOf(предпоследняя) >= 0 ? "и" : "ы") : БеглаяГласная(основа);
            else if (последняя == 'о')
                результат = множественное ? основа : основа + "а";
            else if (последняя == 'е')
                результат = основа + (множественное ? "ей" : "я");
            else if (последняя == 'й')
                результат = основа + (множественное ? "ев" : "я");
            else if ("иуыэю".IndexOf(последняя) >= 0)
                результат = с;
            else
                результат = с + (!множественное ? "а" : "жшчщ".IndexOf(последняя) >= 0 ? "ей" : последняя == 'ц' ? "ев" : "ов");
            return с.Length > 1 && с == с.ToUpper() ? результат.ToUpper() : результат;
        }

        /// <summary>Основа на согласную + к получает беглую гласную: копеек, ручек, сумок.</summary>
        private static string БеглаяГласная(string основа)
        {
            int n = основа.Length;
            if (n < 3 || char.ToLower(основа[n - 1]) != 'к' || "аеёиоуыэюя".IndexOf(char.ToLower(основа[n - 2])) >= 0)
                return основа;
            char перед = char.ToLower(основа[n - 2]);
            if (перед == 'й' || перед == 'ь') return основа.Substring(0, n - 2) + "ек";
            return основа.Substring(0, n - 1) + ("жшчщ".IndexOf(перед) >= 0 ? "ек" : "ок");
        }
        #endregion

        private sealed class Склоняемое : IСклоняемое
        {
            private readonly string[] формы;

            public Склоняемое(string[] формы, РодЧисло род)
            {
                this.формы = формы;
                РодЧисло = род;
                ЯвляетсяФИО = true;
            }

            public Склоняемое(string текст, РодЧисло род)
            {
                формы = new[] { текст, текст, текст, текст, текст, текст };
                РодЧисло = род;
            }

            public string Именительный { get { return формы[(int)Падеж.Именительный]; } }
            public string Родительный { get { return формы[(int)Падеж.Родительный]; } }
            public string Дательный { get { return формы[(int)Падеж.Дательный]; } }
            public string Винительный { get { return формы[(int)Падеж.Винительный]; } }
            public string Творительный { get { return формы[(int)Падеж.Творительный]; } }
            public string Предложный { get { return формы[(int)Падеж.Предложный]; } }
            public bool ЯвляетсяФИО { get; private set; }
            public РодЧисло РодЧисло { get; private set; }
        }
    }
}
