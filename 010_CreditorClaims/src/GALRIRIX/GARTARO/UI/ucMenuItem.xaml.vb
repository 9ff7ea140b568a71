' Menu item control: on PreviewMouseUp it marks the event handled when its UIAction is disabled.
' Because the preview and bubbling mouse-up events share event data, UCActionBase's MouseUp
' handler then does not run the command.
Imports System.Windows.Input

Namespace GALRIRIX.GARTARO.UI

    Partial Public Class UCMenuItem
        Inherits UCActionBase

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
            If TypeOf (Me.DataContext) Is UIAction Then
                e.Handled = Not DirectCast(Me.DataContext, UIAction).IsEnabled
            End If
        End Sub
    End Class
End Namespace
