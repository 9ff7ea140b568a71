using System.ComponentModel;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Group of a search result. Files and folders store the value as a number (FileDocument,
    /// FolderDocument), objects as the string of SearchResultGroupConverter; the description is
    /// the group's title (Utils.FormatEnum), and groups are listed in the order of the values.
    /// </summary>
    public enum SearchResultGroup : byte
    {
        [Description("Все")] All = 0,
        [Description("Лучшие результаты")] Top5 = 1,
        [Description("Документы")] Documents = 2,
        [Description("Папки")] DialogPhrase = 3,
        [Description("Контакты")] Contacts = 4,
        [Description("Управляющие")] Manager = 5,
        [Description("Действия")] Action = 6,
        [Description("Процедуры")] Procedure = 7,
        [Description("Входящая корреспонденция")] MailIn = 8,
        [Description("Исходящая корреспонденция")] MailOut = 9,
        [Description("Имущество")] Item = 10,
        [Description("Образцы документов")] DocTemplate = 11,
        [Description("Реестр требований")] Registry = 12,
        [Description("Текущие платежи")] CurrRegistry = 13,
        [Description("Финансовый анализ")] Finanalyze = 14,
        [Description("Договоры")] Agreement = 15,
        [Description("Распоряжения")] Order = 16,
        [Description("Прочие документы")] OtherDoc = 17,
        [Description("Счета")] Account = 18,
        [Description("Проводки")] Transaction = 19,
        [Description("Переводы")] Transfer = 20,
        [Description("Собрания")] Assembly = 21,
        [Description("Аналитика")] Analytics = 22,
        // The names the search command of the program (SearchCommandHandler) reads the groups by;
        // each stands for the group above that it opens.
        [Description("Контакты")] contact = Contacts,
        [Description("Действия")] manager_procedure = Action,
        [Description("Процедуры")] procedure_step = Procedure,
        [Description("Входящая корреспонденция")] mail_in = MailIn,
        [Description("Исходящая корреспонденция")] mail_out = MailOut,
        [Description("Образцы документов")] assembly_info = DocTemplate,
        [Description("Реестр требований")] protocol = Registry,
        [Description("Текущие платежи")] protocol_task = CurrRegistry,
        [Description("Финансовый анализ")] finanaliz = Finanalyze,
        [Description("Договоры")] arb_claim = Agreement,
        [Description("Распоряжения")] credit_claim = Order,
        [Description("Прочие документы")] meeting_protocol = OtherDoc,
        [Description("Переводы")] transaction_daily = Transfer,
        [Description("Графики погашения")] deb_repayment_plan = 23,
    }
}
