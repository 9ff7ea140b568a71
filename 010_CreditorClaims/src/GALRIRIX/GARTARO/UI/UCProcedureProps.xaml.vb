' Handles a click on a procedure properties element. It works out which manager procedure the
' clicked row stands for and opens that procedure's dialog modally over the main form. Afterwards
' it updates global state and refreshes the procedure list according to the dialog's last command.
' The handler requires the controller singleton to be a MainMenuController.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims


Namespace GALRIRIX.GARTARO.UI
    Partial Public Class UCProcedureProps

        Public Sub New()
            Me.InitializeComponent()

        End Sub

        ''' <summary>
        ''' The row's DataContext picks the procedure: a ProcedureItem uses its own Id, a
        ''' MainToolbarState uses the current procedure. Any other DataContext leaves manProcId empty, so
        ''' no dialog opens but the analytics action is still sent.
        ''' </summary>
        Private Sub Me_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
            If TypeOf sender Is UCProcedureProps Then
                Dim rowData As Object = DirectCast(sender, UCProcedureProps).DataContext
                Dim controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)

                Dim manProcId = Guid.Empty
                If TypeOf rowData Is ProcedureItem Then
                    manProcId = DirectCast(rowData, ProcedureItem).Id
                ElseIf TypeOf rowData Is MainToolbarState Then
                    manProcId = controller.GARTAROState.ManProcId
                End If

                ' Read before the dialog opens, so global state is changed only when the edited
                ' procedure was the active one at click time.
                Dim currentManProcId As Guid = controller.GARTAROState.ManProcId

                If manProcId <> Guid.Empty Then
                    ' The first row of the lookup supplies the manager, procedure and debtor ids
                    ' the dialog is built from.
                    Dim procedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)

                    Using procedureForm As New ManagerProcedureForm(procedureRow.manager_id, procedureRow.procedure_id, procedureRow.deptor_id)
                    ' Follow-up work runs on OK, and also when the dialog ends with a debtor
                    ' change or a deletion without OK.
                    If procedureForm.ShowDialog(controller.GARTAROState.MainForm) = System.Windows.Forms.DialogResult.OK _
                        OrElse procedureForm.LastCommand = ProcedureEvent.DeptorChanged _
                        OrElse procedureForm.LastCommand = ProcedureEvent.ProcedureDelete Then

                        If manProcId = currentManProcId Then
                            ' After a delete or a move the manager id is left alone; otherwise it
                            ' is re-read from a fresh lookup, since the dialog may have changed
                            ' it.
                            If procedureForm.LastCommand <> ProcedureEvent.ProcedureDelete _
                                AndAlso procedureForm.LastCommand <> ProcedureEvent.MoveProcedure Then
                                GartaroState.Manager_ID = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).manager_id
                            End If

                            ' A move or an action replacement can leave the dialog holding a
                            ' different procedure id, which then becomes current.
                            If procedureForm.LastCommand = ProcedureEvent.MoveProcedure OrElse procedureForm.LastCommand = ProcedureEvent.ActionReplacement Then
                                controller.GARTAROState.ProcedureID = procedureForm.ProcedureId
                            End If
                        End If

                        ' Every qualifying outcome refreshes the procedure list except a packet
                        ' request.
                        If procedureForm.LastCommand <> ProcedureEvent.PacketRequest Then controller.DoCommand("RefreshProcedureList")
                    End If
                    End Using
                End If

                GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Click", "Список процедур")
            End If
            ' Set whatever the sender was, so the click stops here.
            e.Handled = True
        End Sub

    End Class


End Namespace
