' Holds a claim history row together with a flag saying whether an outcome needs adding, so both
' travel as one object; the class itself only stores and returns them.
Imports GALRIRIX.GARTARO.Data
Namespace CreditorClaims
Public Class ClaimHistoryState
    Private _histRow As CreditorRegistryDS.CreditorClaimHistoryRow
    Private _needAddOutcome As Boolean
    Public Property HistRow() As CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            Return _histRow
        End Get
        Set(ByVal value As CreditorRegistryDS.CreditorClaimHistoryRow)
            _histRow = value
        End Set
    End Property
    Public Property NeedAddOutcome() As Boolean
        Get
            Return _needAddOutcome
        End Get
        Set(ByVal value As Boolean)
            _needAddOutcome = value
        End Set
    End Property
End Class
End Namespace
