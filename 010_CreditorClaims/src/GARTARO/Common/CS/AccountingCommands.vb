Imports GALRIRIX.Common.UI.Base

Namespace GARTARO.Common.CS
''' <summary>
''' The toolbar of the accounting section (AccountingAllController): the commands are the ones its
''' DoCommand and its base controllers handle.
''' </summary>
Public NotInheritable Class AccountingCommands
    Private Shared ReadOnly Income As New Action("NewAccountTransactionIncome", "Поступление")
    Private Shared ReadOnly Outcome As New Action("NewAccountTransactionOutcome", "Расход")
    Private Shared ReadOnly Transfer As New Action("NewAccountTransactionTransfer", "Перевод")

    Public Shared ReadOnly MainMenu As New Action("MainMenu", "Добавить", "TAddButton.png", ActionTypes.Menu, New Action() {Income, Outcome, Transfer})
    Public Shared ReadOnly Reglament As New Action("Reglament", "Добавить", "TAddButton.png", ActionTypes.Menu, New Action() {Income, Outcome, Transfer,
        New Action("NewAccountTransactionEfrsbOutcome", "Расход на публикацию в ЕФРСБ"),
        New Action("NewAccountTransactionNewspaperOutcome", "Расход на публикацию в газете"),
        New Action("NewAccountTransactionPostOutcome", "Почтовый расход"),
        New Action("NewAccountTransactionLivingWageOutcome", "Прожиточный минимум")})
    Public Shared ReadOnly Filter As New Action("OpenFormAccountSummaryFiltersDialog", "Фильтр", "TFilter.png")
    Public Shared ReadOnly PrintList As New Action("PrintList", "Печать списка", "print.png")
    Public Shared ReadOnly ReportParams As New Action("ReportParams", "Параметры отчёта", "print.png")
    Public Shared ReadOnly Search As New Action("Search", "Поиск", String.Empty, ActionTypes.Search)
    Public Shared ReadOnly ResetSearch As New Action("ResetSearch", "Сбросить поиск")
    Public Shared ReadOnly Batch As New Action("ExportExcel", "Выгрузить в Excel")
    Public Shared ReadOnly ZoomIn As New Action("ResizeCtrl", "По ширине окна")
    Public Shared ReadOnly Order As New Action("HighlightFirstGridRow", "К первой записи")
    Public Shared ReadOnly Undo As New Action("AccountTransactionCopy", "Клонировать", "TCopy.png")
    Public Shared ReadOnly Complex As New Action("AccountTransactionCopy", "Клонировать", "TCopy.png")
    Public Shared ReadOnly AccBalance As New Action("AccBalance", "Учётные группы", String.Empty, ActionTypes.Menu, New Action() {
        New Action("AccountGroupList", "Список учётных групп"),
        New Action("OpenCashAccountProps", "Касса"),
        New Action("OpenDebtorAccountProps", "Основной"),
        New Action("OpenDepositAccountProps", "Задатки"),
        New Action("OpenPledgeAccountProps", "Залоговый"),
        New Action("OpenManagerAccountProps", "Собственные средства АУ")})
End Class
End Namespace
