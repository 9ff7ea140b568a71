' Stands in for the registration server's client (trial contracts: start, confirmation code, e-mail,
' confirmation). The licence and registration server can't be had here, so, like the licence server's
' other stand-ins (LicenseChecker), every request is refused: no contract is started or confirmed.
Namespace GARTARO.ServerLicense.Ralt

''' <summary>The manager a trial contract is asked for.</summary>
Public Class RaltManager
    Public Property Lastname As String
    Public Property Firstname As String
    Public Property Middlename As String
    Public Property EFRSB_Number As String
    Public Property INN As String
    Public Property Phone As String
    Public Property ManagerRegType As RaltManagerRegType
End Class

''' <summary>Who the manager registers as.</summary>
Public Enum RaltManagerRegType
    ArbitrManager = 1
    CreditManager = 2
    TutorManager = 3
End Enum

''' <summary>Why the registration server refused a request.</summary>
Public Enum RaltAPIErrors
    none
    raltServerError
    invalidEmailFormat
End Enum

''' <summary>The server's answer to a request.</summary>
Public Class RaltResult
    Public Property IsSuccess As Boolean
    Public Property ErrorType As RaltAPIErrors
    Public Property Message As String
End Class

''' <summary>The answer to a trial contract's start: the trial's id.</summary>
Public Class RaltContractStartResult
    Inherits RaltResult
    Public Property IdTrial As String
End Class

''' <summary>The answer to a trial contract's confirmation: the contract's number.</summary>
Public Class RaltContractRegResult
    Inherits RaltResult
    Public Property ContractNumber As String
End Class

''' <summary>The registration server's client: it refuses every request.</summary>
Public Class RaltAPI
    Private Const Refusal As String = "Сервер регистрации недоступен"

    Private Shared Function Refuse(Of T As {RaltResult, New})() As T
        Return New T() With {.IsSuccess = False, .ErrorType = RaltAPIErrors.raltServerError, .Message = Refusal}
    End Function

    Public Function ContractStart(manager As RaltManager, productVersion As String) As RaltContractStartResult
        Return Refuse(Of RaltContractStartResult)()
    End Function

    Public Function ResendCode(idTrial As String, manager As RaltManager) As RaltResult
        Return Refuse(Of RaltResult)()
    End Function

    Public Function ContractReg(idTrial As String, code As String) As RaltResult
        Return Refuse(Of RaltResult)()
    End Function

    Public Function ContractRegEmail(idTrial As String, email As String) As RaltResult
        Return Refuse(Of RaltResult)()
    End Function

    Public Function ContractRegConfirm(idTrial As String) As RaltContractRegResult
        Return Refuse(Of RaltContractRegResult)()
    End Function
End Class

End Namespace
