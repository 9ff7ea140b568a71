Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>The manager's data a Bankro.TECH account is registered with (the page sends it as JSON).</summary>
Public Class BankrotechAccountRegisterInfo
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Email As String
    Public Property Phone As String
    Public Property Inn As String
End Class
End Namespace
