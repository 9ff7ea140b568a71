Imports System.Windows
Imports GALRIRIX.GARTARO.UIBase

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' The toolbar's offline-mode menu, shown while the program works on its local database: the
    ''' main database's availability and the ways back to the main mode.
    ''' </summary>
    Partial Public Class UCOfflineMenu
        Private _state As UCUserMenuState

        Public Sub Init()
            _state = New UCUserMenuState("Автономный режим", New List(Of UIActionBase) From {
                New UIActionStatus(),
                New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"),
                New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica")})
            DataContext = _state
            Refresh()
        End Sub

        Public Sub Refresh()
            Visibility = If(Common.Settings.Instance.IsLocalDB, Visibility.Visible, Visibility.Collapsed)
            _state.Refresh()
        End Sub

        Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
            Dim action = TryCast(CType(e.OriginalSource, FrameworkElement).DataContext, UIActionBase)
            If action IsNot Nothing AndAlso Not String.IsNullOrEmpty(action.Command) Then
                GARTAROBaseController.Instance.DoCommand(action.Command)
            End If
        End Sub
    End Class
End Namespace
