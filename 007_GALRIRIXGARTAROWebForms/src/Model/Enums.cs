namespace GALRIRIX.GARTARO.WebForms.Model
{
    // DebtorLeaderType stands twice in this part; the copy built is the one in Debtor.cs, beside
    // the Debtor.LeaderType it types.
    // /// <summary>
    // /// Values are explicit numbers, so stored or serialized values depend on them; renumbering
    // /// would misread existing data.
    // /// </summary>
    // public enum DebtorLeaderType
    // {
    //     /// <summary>
    //     /// Предприниматель
    //     /// </summary>
    //     Physical = 1,
    //     /// <summary>
    //     /// Компания
    //     /// </summary>
    //     Juradical = 2
    // }

    public enum ProcedureType
    {
        /// <summary>
        /// Zero is the default for an unset field, so a procedure with no known type reads as this
        /// member.
        /// </summary>
        Неизвестно = 0,
        /// <summary>
        /// Наблюдение
        /// </summary>
        Наблюдение = 5,
        /// <summary>
        /// Конкурсное производство
        /// </summary>
        Конкурсное_Производство = 6,
        /// <summary>
        /// Внешнее управление
        /// </summary>
        Внешнее_Управление = 7,
        /// <summary>
        /// Отсутствующий должник
        /// </summary>
        Отсутствующий_Должник = 8,
        /// <summary>
        /// Реструктуризация долгов
        /// </summary>
        Реструктуризация_Долгов = 9,
        /// <summary>
        /// Реализация имущества
        /// </summary>
        Реализация_Имущества = 10
    }
}
