Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.UIBase

Namespace GALRIRIX.GARTARO.UI
Public Class PanelSectionMini

    Private ReadOnly Property State As GARTAROSection
        Get
            ' The item template sets DataContext to an GARTAROSection. Any other type throws
            ' InvalidCastException, and Nothing makes State.Command throw.
            Return DirectCast(Me.DataContext, GARTAROSection)
        End Get
    End Property

#Region "Обработчики событий"

    Private Sub Section_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        GARTAROBaseController.Instance.DoCommand(State.Command)
    End Sub

    Private Sub MenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' One handler serves all three menus. Click bubbles from a sub-item through its parent
        ' MenuItem, and the parent's DataContext is the GARTAROSection, not a UIActionBase, so only
        ' the clicked item's command runs.
        If e IsNot Nothing AndAlso e.OriginalSource IsNot Nothing Then
            Dim clickedControl = TryCast(e.OriginalSource, System.Windows.Controls.Control)
            If clickedControl IsNot Nothing AndAlso clickedControl.DataContext IsNot Nothing Then
                Dim action = TryCast(clickedControl.DataContext, UIActionBase)
                If action IsNot Nothing Then
                    GARTAROBaseController.Instance.DoCommand(action.Command)
                End If
            End If
        End If
    End Sub

#End Region



End Class
End Namespace
