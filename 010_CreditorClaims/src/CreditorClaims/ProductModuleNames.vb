' Collects module display names as shared string constants in one NotInheritable class, so they
' are read through the type name.
Namespace CreditorClaims
Public NotInheritable Class ProductModuleNames
    ''' <summary>
    ''' Const values are copied into each calling assembly at compile time, so a changed value takes
    ''' effect there only after that assembly is rebuilt.
    ''' </summary>
    Public Const PrintDocuments As String = "Печать документов"
    Public Const Counterparties As String = "Контрагенты"
    Public Const CreditorRegister As String = "Реестр кредиторов"
    Public Const CurrentClaims As String = "Текущие требования"
    Public Const ResidentialRegister As String = "Реестр жилых помещений"
    Public Const RecordsManagement As String = "Делопроизводство"
    Public Const BankruptcyEstate As String = "Конкурсная масса"
    Public Const Analysis As String = "Анализ"
    Public Const IncomeExpenses As String = "Доходы/Расходы"
    Public Const CashOperations As String = "Денежные операции"
    Public Const Meetings As String = "Собрания"
    Public Const Analytics As String = "Аналитикс"
    Public Const Planning As String = "Планирование"
End Class
End Namespace
