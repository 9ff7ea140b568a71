' Enumerates two procedure outcomes, each tagged with a CodeAndDescription code matching its
' integer value.
Imports GALRIRIX.Common.DataMap

Public Enum VUProcedureResult As Integer

    <CodeAndDescription("0", "Прекращение производства по делу о банкротстве")> ProcedureStopping = 0
    <CodeAndDescription("1", "Признание должника банкротом и открытие конкурсного производства")> DeclarationBankrupt = 1
End Enum
