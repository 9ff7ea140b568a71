Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>The Bankro.TECH account data the page receives: whether it must be registered, its email, domain and password.</summary>
Public Class BankrotechAccountInfo(Of TNeedRegister, TEmail, TDomain, TPassword)
    Public Property NeedAccountRegister As TNeedRegister
    Public Property Email As TEmail
    Public Property Domain As TDomain
    Public Property Password As TPassword

    Public Sub New(needAccountRegister As TNeedRegister, email As TEmail, domain As TDomain, password As TPassword)
        Me.NeedAccountRegister = needAccountRegister
        Me.Email = email
        Me.Domain = domain
        Me.Password = password
    End Sub
End Class
End Namespace
