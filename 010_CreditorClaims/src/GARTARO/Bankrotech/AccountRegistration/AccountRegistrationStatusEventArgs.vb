Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>Tells whether the registration service reports the account as registered.</summary>
Public Class AccountRegistrationStatusEventArgs
    Inherits EventArgs

    Public ReadOnly Property IsRegistered As Boolean

    Public Sub New(isRegistered As Boolean)
        Me.IsRegistered = isRegistered
    End Sub
End Class
End Namespace
