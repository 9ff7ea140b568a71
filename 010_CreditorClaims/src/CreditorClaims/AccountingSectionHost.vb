Namespace CreditorClaims
''' <summary>
''' The accounting section's controller as the section list starts it and its content view reads
''' it: the controller built last stands in AccountingControllerInstance.
''' </summary>
Public Class AccountingSectionHost
    Inherits SectionController

    Private Shared s_controller As AccountingSectionHost

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        s_controller = Me
    End Sub

    Public Shared Sub CreateInstance(ByVal view As IView)
        s_controller = New AccountingAllController(view)
    End Sub

    ''' <summary>The account the section's operations are entered on (that of its grids' state).</summary>
    Protected Shared ReadOnly Property AccountingAccount As Guid
        Get
            Return AccountViewBase.AccountingAccount
        End Get
    End Property

    Public Shared ReadOnly Property AccountingControllerInstance As AccountingSectionHost
        Get
            Return s_controller
        End Get
    End Property
End Class
End Namespace
