Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>
''' The outcome of a Bankro.TECH account registration: success, or the error to show; on success
''' the account's email, subdomain and password (returned to the page as JSON).
''' </summary>
Public Class RegisterResult
    Public Property IsSuccessful As Boolean
    Public Property [Error] As String
    Public Property Email As String
    Public Property SubDomainName As String
    Public Property Password As String
End Class
End Namespace
