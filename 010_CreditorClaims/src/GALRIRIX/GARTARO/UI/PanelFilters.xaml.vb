' Handles clicks on filter menu entries by sending the clicked entry's command to the shared
' controller. Only a FilterSimple entry runs a command.
Imports System.Windows

Namespace GALRIRIX.GARTARO.UI
Public Class PanelFilters
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Not e Is Nothing AndAlso Not e.OriginalSource Is Nothing Then
            Dim m_control = TryCast(e.OriginalSource, System.Windows.Controls.Control)
            If Not m_control Is Nothing AndAlso m_control.DataContext IsNot Nothing Then
                Dim action = TryCast(m_control.DataContext, FilterSimple)
                ' The entry whose Title equals this fixed literal runs no command. Any other
                ' FilterSimple runs its Command.
                If action IsNot Nothing AndAlso action.Title <> "Новый фильтр" Then
                    UIBase.GARTAROBaseController.Instance.DoCommand(action.Command)
                End If
            End If
        End If
    End Sub
End Class
End Namespace
