Imports System.ComponentModel
Imports System.Windows.Controls

Namespace GALRIRIX.GARTARO.UI

    Public Class UCActionBase
        Inherits UserControl

        Private ReadOnly Property State() As UIActionBase
            Get
                ' A DataContext of any other type makes CType throw InvalidCastException. A null
                ' DataContext passes through, and State.Command then throws
                ' NullReferenceException.
                Return CType(Me.DataContext, UIActionBase)

            End Get
        End Property

        Private Sub Me_MouseUp() Handles Me.MouseUp
            ' The command string goes out as is. A separator (EmptyUIAction) sends String.Empty.
            GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand(State.Command)
        End Sub
    End Class

End Namespace
