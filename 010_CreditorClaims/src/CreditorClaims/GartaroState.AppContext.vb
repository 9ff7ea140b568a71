Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Partial Public Class GartaroState
    ''' <summary>The state of the program's main window (that of the controller the program works through).</summary>
    Public Shared ReadOnly Property AppContext As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance.View.State, GartaroState)
        End Get
    End Property
End Class
End Namespace
