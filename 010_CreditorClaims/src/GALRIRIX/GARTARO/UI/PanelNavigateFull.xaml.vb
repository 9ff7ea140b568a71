' Binds the navigation panel to a new PanelNavigateWPFState, built either from the sections passed
' in or from the catalog for a project group. A mouse-up anywhere in the view hides the left
' panel.
Imports System.Windows.Input
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
Public Class PanelNavigateFull
    Public State As PanelNavigateWPFState

    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
    End Sub
    Public Sub SetSections(sections As GARTAROSection())
        State = New PanelNavigateWPFState(sections)
        DataContext = State
    End Sub
    Public Sub RefreshView(projectGroup As Guid)

        ' Each call builds a new state and binds it before Refresh runs on it.
        State = New PanelNavigateWPFState(SectionCatalog.GetSections(projectGroup))
        DataContext = State
        State.Refresh()

    End Sub

    Private Sub View_MouseUp(sender As Object, e As MouseButtonEventArgs)
        UIBase.GARTAROBaseController.Instance.DoCommand("HideLeftPanel")
    End Sub
End Class
End Namespace
