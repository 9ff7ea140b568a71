' Defines the accounting section's toolbar as shared Action objects. In each one the first string
' is the command name the controller's DoCommand receives, and the second is the caption shown.
' Menu actions carry child actions that become their drop-down items. The Add button comes in two
' variants, MainMenu and Reglament, which share the same three entry actions. Everything is built
' once, when the class is first used, and is not changed afterwards.
Imports GALRIRIX.Common.UI.Base

Namespace GARTARO.Common.CS
''' <summary>
''' The toolbar of the accounting section (AccountingAllController): the commands are the ones its
''' DoCommand and its base controllers handle.
''' </summary>
Public NotInheritable Class AccountingCommands
    ''' <summary>
    ''' Shared field initializers run in the order they are written, so these three must stay above
    ''' MainMenu and Reglament. If they were moved below, those menus would be built with Nothing in
    ''' their child arrays.
    ''' </summary>
    Private Shared ReadOnly Income As New Action("NewAccountTransactionIncome", "Поступление")
    Private Shared ReadOnly Outcome As New Action("NewAccountTransactionOutcome", "Расход")
    Private Shared ReadOnly Transfer As New Action("NewAccountTransactionTransfer", "Перевод")

    Public Shared ReadOnly MainMenu As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("MainMenu", "Добавить", "TAddButton.png", ActionTypes.Menu, New Action() {Income, Outcome, Transfer}) With {.IsVisibleText = True}
    ''' <summary>
    ''' This is the same Add menu as MainMenu, extended with four specific outcome commands. Its
    ''' Income, Outcome and Transfer items are the very same instances as in MainMenu, so a change
    ''' to one shows in both menus.
    ''' </summary>
    Public Shared ReadOnly Reglament As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("Reglament", "Добавить", "TAddButton.png", ActionTypes.Menu, New Action() {Income, Outcome, Transfer,
        New Action("NewAccountTransactionEfrsbOutcome", "Расход на публикацию в ЕФРСБ"),
        New Action("NewAccountTransactionNewspaperOutcome", "Расход на публикацию в газете"),
        New Action("NewAccountTransactionPostOutcome", "Почтовый расход"),
        New Action("NewAccountTransactionLivingWageOutcome", "Прожиточный минимум")}) With {.IsVisibleText = True}
    Public Shared ReadOnly Filter As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("OpenFormAccountSummaryFiltersDialog", "Фильтр", "TFilter.png") With {.IsVisibleText = True}
    Public Shared ReadOnly PrintList As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("PrintList", "Печать списка", "print.png") With {.IsVisibleText = True}
    Public Shared ReadOnly ReportParams As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("ReportParams", "Параметры отчёта", "print.png") With {.IsVisibleText = True}
    ''' <summary>
    ''' Only this entry is a plain Action of type ActionTypes.Search with an empty image name,
    ''' rather than an ActionToolbar with visible text.
    ''' </summary>
    Public Shared ReadOnly Search As New Action("Search", "Поиск", String.Empty, ActionTypes.Search)
    Public Shared ReadOnly ResetSearch As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("ResetSearch", "Сбросить поиск") With {.IsVisibleText = True}
    Public Shared ReadOnly Batch As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("ExportExcel", "Выгрузить в Excel") With {.IsVisibleText = True}
    Public Shared ReadOnly ZoomIn As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("ResizeCtrl", "По ширине окна") With {.IsVisibleText = True}
    Public Shared ReadOnly Order As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("HighlightFirstGridRow", "К первой записи") With {.IsVisibleText = True}
    Public Shared ReadOnly Undo As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("AccountTransactionCopy", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
    Public Shared ReadOnly Complex As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("AccountTransactionCopy", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
    Public Shared ReadOnly AccBalance As Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("AccBalance", "Учётные группы", String.Empty, ActionTypes.Menu, New Action() {
        New Action("AccountGroupList", "Список учётных групп"),
        New Action("OpenCashAccountProps", "Касса"),
        New Action("OpenDebtorAccountProps", "Основной"),
        New Action("OpenDepositAccountProps", "Задатки"),
        New Action("OpenPledgeAccountProps", "Залоговый"),
        New Action("OpenManagerAccountProps", "Собственные средства АУ")}) With {.IsVisibleText = True}
End Class
End Namespace
