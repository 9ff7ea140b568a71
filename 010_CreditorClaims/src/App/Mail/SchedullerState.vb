' State class for a view that hands the view to AdapterDataView's constructor.
Imports GALRIRIX.GARTARO.UIBase

Namespace App.Mail
    Public Class SchedullerState
        Inherits CreditorClaims.AdapterDataView

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

    End Class

End Namespace
