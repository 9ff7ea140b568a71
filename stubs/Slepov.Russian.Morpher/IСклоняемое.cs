// Stand-in for Slepov.Russian.Morpher (the Russian declension library, not served): what
// Склонятель.Проанализировать returns. Callers: 003 AssemblyAdapter, 004 BaseGenerator,
// 010 (envelopes, document forms, manager search).
namespace Slepov.Russian.Morpher
{
    /// <summary>Разобранный текст: его формы в шести падежах, признак ФИО и род.</summary>
    public interface IСклоняемое
    {
        string Именительный { get; }
        string Родительный { get; }
        string Дательный { get; }
        string Винительный { get; }
        string Творительный { get; }
        string Предложный { get; }

        /// <summary>Текст - фамилия, имя и отчество человека (или фамилия с инициалами).</summary>
        bool ЯвляетсяФИО { get; }

        /// <summary>Род; callers read any value other than Женский as male.</summary>
        РодЧисло РодЧисло { get; }
    }

    public enum РодЧисло
    {
        Женский = 0,
        Мужской = 1
    }

    /// <summary>Подсказки разбору; the callers pass none.</summary>
    public enum Признак
    {
    }
}
