Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Resources
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
Public Class PanelNavigateMini

    Public State As PanelNavigateWPFState

    ''' <summary>
    ''' Builds a fresh state from the given sections and rebinds. Unlike RefreshView, it
    ''' does not call Refresh on the new state.
    ''' </summary>
    Public Sub SetSections(params As GARTAROSection())

        State = New PanelNavigateWPFState(params)
        Me.DataContext = State

    End Sub

    ''' <summary>
    ''' Replaces the whole state object, so the bindings move to the new instance before Refresh is
    ''' asked of it.
    ''' </summary>
    Public Sub RefreshView(id As Guid)

        State = New PanelNavigateWPFState(SectionCatalog.GetSections(id))
        Me.DataContext = State
        State.Refresh()

    End Sub
#Region "Обработчики событий"

    Private Sub View_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        GARTAROBaseController.Instance.DoCommand("ShowLeftPanel")

    End Sub

#End Region
End Class

End Namespace
