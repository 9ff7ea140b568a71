' Opens the procedure properties dialog for the current procedure and, once it closes, updates the
' shared state and procedure list to match what the dialog did. The button does nothing when no
' procedure is selected (Guid.Empty). RefreshControls uses the dialog's result and LastCommand to
' decide which updates apply.
Imports System.Windows
Imports CreditorClaims
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.Data

Namespace GALRIRIX.GARTARO.UI
Public Class UCMainProcedureProps

    Private Sub BtnProcedureProps_Click(sender As Object, e As RoutedEventArgs)
        Dim procId = CurrentState.ManProcId
        If procId = Guid.Empty Then Return

        DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Procedure)
        Using frmProcedure = New ManagerProcedureForm(procId)
            frmProcedure.ShowDialog()

            RefreshControls(frmProcedure)
        End Using

        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Click", "Верхняя панель")
    End Sub
    ''' <summary>
    ''' Acts only on OK, DeptorChanged or ProcedureDelete. Example: a cancelled dialog with
    ''' ProcedureDelete skips the manager lookup and the ProcedureID change but still refreshes the
    ''' list. An OK with PacketRequest updates Manager_ID only.
    ''' </summary>
    Private Sub RefreshControls(dlg As ManagerProcedureForm)
        Dim controller = DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController)
        Dim procId = controller.GARTAROState.ManProcId
        If dlg.DialogResult = Forms.DialogResult.OK OrElse
           dlg.LastCommand = ProcedureEvent.DeptorChanged OrElse dlg.LastCommand = ProcedureEvent.ProcedureDelete Then
            If dlg.LastCommand <> ProcedureEvent.ProcedureDelete AndAlso dlg.LastCommand <> ProcedureEvent.MoveProcedure Then
                ' Assigned through the GartaroState type name, so this is a shared value rather
                ' than a member of the controller's instance.
                GartaroState.Manager_ID = BO.ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure(0).manager_id
            End If
            If dlg.LastCommand = ProcedureEvent.MoveProcedure OrElse dlg.LastCommand = ProcedureEvent.ActionReplacement Then
                controller.GARTAROState.ProcedureID = dlg.ProcedureId
            End If
            If dlg.LastCommand <> ProcedureEvent.PacketRequest Then
                controller.DoCommand("RefreshProcedureList")
            End If
        End If
    End Sub
    Private ReadOnly Property CurrentState As GartaroState
        Get
            Return DirectCast(UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property
End Class
End Namespace
