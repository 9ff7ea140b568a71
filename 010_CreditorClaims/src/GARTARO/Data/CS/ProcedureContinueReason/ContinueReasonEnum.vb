' Lists the reasons a procedure can be extended for as bit flags, so several combine into one
' value. The wording in each Description is what GetDescription returns and what the list shows.
Imports System.ComponentModel

Namespace GARTARO.Data.CS.ProcedureContinueReason
''' <summary>The reasons a procedure is asked to be extended for; several may be chosen.</summary>
<Flags>
Public Enum ContinueReasonEnum
    ''' <summary>
    ''' The empty set; the form and the helper skip it when listing reasons.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Powers of two combine with Or, e.g. PropertyNotSold Or DealsDisputed is 5.
    ''' </summary>
    <Description("не завершена реализация имущества должника")> PropertyNotSold = 1
    <Description("не рассмотрены требования кредиторов")> ClaimsNotConsidered = 2
    <Description("не завершено оспаривание сделок должника")> DealsDisputed = 4
    <Description("не завершено взыскание дебиторской задолженности")> ReceivablesNotCollected = 8
    <Description("не получены ответы на запросы арбитражного управляющего")> RepliesNotReceived = 16
    <Description("не рассмотрено заявление о привлечении к субсидиарной ответственности")> SubsidiaryLiability = 32
    <Description("иная причина")> Other = 64
End Enum
End Namespace
