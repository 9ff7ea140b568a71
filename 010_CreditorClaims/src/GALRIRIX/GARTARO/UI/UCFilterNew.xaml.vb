' Action control that swallows mouse-up clicks while its UIAction DataContext is disabled; marking
' the tunneling preview event as handled stops the normal MouseUp handlers from running.
Imports System.Windows
Imports System.Windows.Input

Namespace GALRIRIX.GARTARO.UI
Partial Public Class UCFilterNew
    Inherits UCActionBase
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(ByVal _sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
        If TypeOf Me.DataContext Is UIAction Then
            e.Handled = Not CType(Me.DataContext, UIAction).IsEnabled
        End If
    End Sub
End Class
End Namespace
