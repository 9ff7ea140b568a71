' Each string constant's value equals its own name, so callers use compile-checked identifiers in
' place of repeated literal resource keys.
Namespace CreditorClaims
Public NotInheritable Class ResourceNames
    Public Const Resize As String = "Resize"
    Public Const Settings As String = "Settings"

    Public Const CreateItem As String = "CreateItem"
    Public Const DeleteItem As String = "DeleteItem"

    Public Const CalcRealExpense As String = "CalcRealExpense"
    Public Const PrintBudget As String = "PrintBudget"

    Public Const ReCalcSumm As String = "ReCalcSumm"
End Class
End Namespace
