' When a section is clicked (on mouse-up), sends the command of the bound section to the shared
' controller.
Imports System.Windows.Input
Namespace GALRIRIX.GARTARO.UI
Public Class PanelSection
    Private ReadOnly Property State As GARTAROSection
        Get
            ' CType throws when DataContext is not an GARTAROSection.
            Return CType(DataContext, GARTAROSection)
        End Get
    End Property

    Private Sub Section_MouseUp(sender As Object, e As MouseButtonEventArgs)
        UIBase.GARTAROBaseController.Instance.DoCommand(State.Command)
    End Sub
End Class
End Namespace
