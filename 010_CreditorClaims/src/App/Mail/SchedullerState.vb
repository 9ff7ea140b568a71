Imports GALRIRIX.GARTARO.UIBase

Namespace App.Mail
    Public Class SchedullerState
        Inherits CreditorClaims.AdapterDataView

        Public Sub New(ByVal et_ArbitrMenu As IView)
            MyBase.New(et_ArbitrMenu)
        End Sub

    End Class

End Namespace
