' Opens the debtor properties dialog for the current procedure from the top panel. It sends a
' datamart statistic before the dialog opens and an analytics action after it closes. When the
' dialog ends with OK, it asks the controller to refresh the procedure list.
Imports System.Windows
Imports CreditorClaims
Imports Interop.Datamart

Namespace GALRIRIX.GARTARO.UI
Public Class UCMainDebtorProps

    Private Sub BtnDebtorProps_Click(sender As Object, e As RoutedEventArgs)
        DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Debtor)
        Using dlg = New DebtorPropertiesForm(CurrentState.ManProcId)
            dlg.ShowDialog()
            RefreshControls(dlg)
        End Using

        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Должник", "Click", "Верхняя панель")
    End Sub
    Private Sub RefreshControls(dlg As DebtorPropertiesForm)
        If dlg.DialogResult = Forms.DialogResult.OK Then
            DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")
        End If
    End Sub

    Private ReadOnly Property CurrentState As GartaroState
        Get
            ' Assumes the shared controller is a MainMenuController, since DirectCast throws for
            ' any other type.
            Return DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property
End Class
End Namespace
