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
        ''' MainToolbarState uses the current procedure. Any other DataContext leaves chav empty, so
        ''' no dialog opens but the analytics action is still sent.
        ''' </summary>
        Private Sub Me_MouseUp(ableProjectGroup As Object, on_type As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
            If TypeOf ableProjectGroup Is UCProcedureProps Then
                Dim rowData As Object = DirectCast(ableProjectGroup, UCProcedureProps).DataContext
                Dim m_controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)

                Dim chav = Guid.Empty
                If TypeOf rowData Is ProcedureItem Then
                    chav = DirectCast(rowData, ProcedureItem).Id
                ElseIf TypeOf rowData Is MainToolbarState Then
                    chav = m_controller.GARTAROState.ManProcId
                End If

                ' Read before the dialog opens, so the check below compares against the current
                ' procedure as it was before any edit in the dialog.
                Dim mpp As Guid = m_controller.GARTAROState.ManProcId

                If chav <> Guid.Empty Then
                    Dim wrv = ManagerProcedureBO.GetByManProcId(chav).ManagerProcedure(0)

                    Using m_alt As New ManagerProcedureForm(wrv.manager_id, wrv.procedure_id, wrv.deptor_id)
                    ' A debtor change or a delete is acted on even when the dialog was not closed
                    ' with OK.
                    If m_alt.ShowDialog(m_controller.GARTAROState.MainForm) = System.Windows.Forms.DialogResult.OK _
                        OrElse m_alt.LastCommand = ProcedureEvent.DeptorChanged _
                        OrElse m_alt.LastCommand = ProcedureEvent.ProcedureDelete Then

                        If chav = mpp Then
                            ' The manager id is reread from the database only when the procedure
                            ' was neither deleted nor moved.
                            If m_alt.LastCommand <> ProcedureEvent.ProcedureDelete _
                                AndAlso m_alt.LastCommand <> ProcedureEvent.MoveProcedure Then
                                GartaroState.Manager_ID = ManagerProcedureBO.GetByManProcId(chav).ManagerProcedure(0).manager_id
                            End If

                            If m_alt.LastCommand = ProcedureEvent.MoveProcedure OrElse m_alt.LastCommand = ProcedureEvent.ActionReplacement Then
                                m_controller.GARTAROState.ProcedureID = m_alt.ProcedureId
                            End If
                        End If

                        ' Every accepted outcome except a packet request refreshes the list.
                        If m_alt.LastCommand <> ProcedureEvent.PacketRequest Then m_controller.DoCommand("RefreshProcedureList")
                    End If
                    End Using
                End If

                GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Click", "Список процедур")
            End If
            ' Set even when the sender is not a UCProcedureProps, so the click never reaches
            ' parent elements.
            on_type.Handled = True
        End Sub

    End Class


End Namespace
