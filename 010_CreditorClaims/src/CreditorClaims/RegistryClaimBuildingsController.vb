' EnabledCommand gates the grid's commands on the debtor being a builder and on the current
' selection, and DoCommand then runs them; anything not handled here falls to the base controller.
' Creating, copying, moving and importing also require IsAllowed, which checks the user's rights
' only in the enterprise edition. Every path that changes data ends with a Refresh command that
' goes back through DoCommand to the base. The constructor and CreateInstance both overwrite one
' shared instance, which the content control reads as its controller.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.UserPermission

Namespace CreditorClaims
	''' <summary>
	''' Controller for the registry of premises listed by claim (RegistryClaimBuildingsContentControl):
	''' registers, shows, copies and deletes the claims for the transfer of premises in their form
	''' (CreditorClaimForm), imports them from the clipboard and moves one into the registry of
	''' monetary claims. Every other command goes to RegistryBuildingsController.
	''' </summary>
	Public Class RegistryClaimBuildingsController
        Inherits RegistryBuildingsController

        ''' <summary>
        ''' Every constructor call writes this field, so it holds the most recently created
        ''' controller.
        ''' </summary>
        Private Shared _registryClaimBuildingsControllerInstance As RegistryClaimBuildingsController = Nothing

        Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            _registryClaimBuildingsControllerInstance = Me
        End Sub

        Public Shared ReadOnly Property RegistryClaimBuildingsControllerInstance() As RegistryClaimBuildingsController
            Get
                Return _registryClaimBuildingsControllerInstance
            End Get
        End Property

        ''' <summary>
        ''' This hides the base CreateInstance. Called through this class, it stores the new
        ''' controller here, and the constructor has already stored it too.
        ''' </summary>
        Public Shared Shadows Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
            _registryClaimBuildingsControllerInstance = New RegistryClaimBuildingsController(view)
        End Sub

        Private ReadOnly Property ClaimRow() As CreditorRegistryDS.CreditorClaimRow
            Get
                ' This is Nothing when there is no current row or the current row is not a claim
                ' row, and the single-claim commands test that first.
                Return TryCast(GARTAROState.CurrentRow, CreditorRegistryDS.CreditorClaimRow)
            End Get
        End Property

        Public Overrides Function EnabledCommand(ByVal Command As String) As Boolean
            ' Add needs only a builder debtor; properties, copy and move also need exactly one
            ' selected claim row; delete needs any selection. Every other command, archive and
            ' import among them, is decided by the base.
            Dim isBuilderDeptor As Boolean = GARTAROState.IsBuilderDeptor
            Select Case Command
                Case RegistryBuildingCommands.AddClaimCommand, "BInsert"
                    Return isBuilderDeptor
                Case RegistryBuildingCommands.ShowClaimPropsCommand, RegistryBuildingCommands.CloneClaimCommand, RegistryBuildingCommands.MoveClaimCommand, "BEnter", "DClick"
                    Return isBuilderDeptor AndAlso GARTAROState.IsSingle AndAlso ClaimRow IsNot Nothing
                Case RegistryBuildingCommands.DeleteClaimCommand, "BDelete"
                    Return isBuilderDeptor AndAlso GARTAROState.IsHasSelection
            End Select
            Return MyBase.EnabledCommand(Command)
        End Function

        Public Overrides Sub DoCommand(ByVal Command As String)
            ' The enable check is repeated so that a disabled command reached by key or
            ' double-click does nothing. Exceptions from the handlers are shown in an error box
            ' and not rethrown.
            If Not EnabledCommand(Command) Then Return
            Try
                Select Case Command
                    Case RegistryBuildingCommands.ShowArchiveCommand
                        MyBase.EnableArchive()
                    Case RegistryBuildingCommands.HideArchiveCommand
                        MyBase.DisableArchive()
                    Case RegistryBuildingCommands.AddClaimCommand, "BInsert"
                        If IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then ShowClaim(New CreditorClaimForm(GARTAROState.ManProcId, Guid.Empty))
                    Case RegistryBuildingCommands.ShowClaimPropsCommand, "BEnter", "DClick"
                        ShowClaim(New CreditorClaimForm(ClaimRow.claim_id, GARTAROState.ManProcId, False, False))
                    Case RegistryBuildingCommands.CloneClaimCommand
                        ' This opens the same form as properties, with True as its third argument
                        ' where properties passes False.
                        If IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then ShowClaim(New CreditorClaimForm(ClaimRow.claim_id, GARTAROState.ManProcId, True, False))
                    Case RegistryBuildingCommands.DeleteClaimCommand, "BDelete"
                        DeleteClaims()
                    Case RegistryBuildingCommands.MoveClaimCommand
                        MoveClaim(ClaimRow.claim_id)
                    Case "BImport", RegistryBuildingCommands.ImportClipboardCommand
                        If IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                            ' The clipboard import runs only after the create permission passes.
                            ' Opening the sample template needs no permission.
                            Dim importer As New RegistryClipboardImporter()
                            importer.ImportFromClipboard()
                        End If
                    Case RegistryBuildingCommands.OpenTemplateCommand
                        Dim importer As New RegistryClipboardImporter()
                        importer.OpenSampleFile()
                    Case Else
                        MyBase.DoCommand(Command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingActions.AddClaim, RegistryBuildingActions.PrintRegistry, RegistryBuildingActions.DeleteClaim, RegistryBuildingActions.OtherClaimMenu}
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingActions.ShowClaimProps, RegistryBuildingActions.CloneClaim, RegistryBuildingActions.DeleteClaim}
            End Get
        End Property

        Private Function IsAllowed(ByVal operation As String) As Boolean
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, operation) Then
                Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return False
            End If
            Return True
        End Function

        ''' <summary>The claim's form; the list reloads on OK.</summary>
        Private Sub ShowClaim(ByVal form As CreditorClaimForm)
            Using form
                ' Refresh re-enters DoCommand and, since it is not handled here, reaches the base.
                ' A form closed without OK leaves the list as it is.
                If form.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then DoCommand("Refresh")
            End Using
        End Sub

        ''' <summary>
        ''' Moves the claim for premises into the registry of monetary claims: in the queue and part
        ''' chosen in the registration dialog (a builder's), on the creditor's line there, as a claim
        ''' with the same content. Its line in the premises' registry is marked as moved, with a note
        ''' of where to.
        ''' </summary>
        Friend Sub MoveClaim(ByVal claimId As Guid)
            If Not IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then Return
            Dim queue, part As Byte
            Using dialog As New ClaimRegistrationForm(True)
                ' Cancelling the queue and part dialog ends the move before anything is read or
                ' written.
                If dialog.ShowDialog(GAppContext.Instance.MainForm) <> DialogResult.OK Then Return
                queue = dialog.GetSelectedQueue
                part = dialog.GetSelectedPart
            End Using
            Dim manProcId = GARTAROState.ManProcId
            Dim source = CreditorClaimBO.GetById(claimId)
            Dim claim = source.CreditorClaim(0)
            ' The claim's own dataset also holds its registry line, found by the claim's
            ' registry_id. That line's contact_id names the creditor for the target line.
            Dim line = source.CreditorRegistry.FindByregistry_id(claim.registry_id)
            Dim target = CreditorRegistryBO.GetByCreditor(manProcId, queue, part, line.contact_id)
            ' If the creditor has no line in the chosen queue and part, a new one is built. It
            ' gets the next creditor number, the next line number and the claim's inclusion date
            ' when the claim has one.
            If target.CreditorRegistry.Count = 0 Then
                Dim newLine = CreditorRegistryBO.NewCreditorRegistryRow(target)
                newLine.manproc_id = manProcId
                newLine.contact_id = line.contact_id
                newLine.queue = queue
                newLine.part = part
                newLine.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcId, line.contact_id, Nothing)
                newLine.number_line = CreditorRegistryBO.GetNextNumberLine(manProcId, queue, part)
                If Not claim.Isdate_inNull() Then newLine.date_in = claim.date_in
                target.CreditorRegistry.AddCreditorRegistryRow(newLine)
            End If
            Dim moved = CreditorClaimBO.NewCreditorClaimRow(target)
            CreditorClaimBO.CloneFieldValue(claim, moved)
            ' Index 0 is either the line just added or the first line found, so the copy always
            ' lands on the target queue and part. Its claim number and line number are drawn
            ' afresh for that queue.
            moved.registry_id = target.CreditorRegistry(0).registry_id
            moved.manproc_id = manProcId
            moved.claim_no = CreditorClaimBO.GetNextNumber(manProcId, Guid.Empty, queue)
            moved.number_line = CreditorClaimBO.GetNextNumberLine(manProcId, queue, part, Guid.Empty)
            target.CreditorClaim.AddCreditorClaimRow(moved)
            ' The copy is created before the source line is marked, so if Create throws, the
            ' marking and the update below are not reached.
            CreditorClaimBO.Create(target, "", Nothing)
            line.is_moved = True
            line.move_note = "Требование перенесено в реестр требований кредиторов: " & StringUtils.RegistryQueueName(queue, part, True)
            CreditorRegistryBO.Update(line, line, False, source)
            DoCommand("Refresh")
        End Sub

        ''' <summary>Deletes the selected claims after a question; claims with repayments only after a second one.</summary>
        Private Sub DeleteClaims()
            If Not IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then Return
            Dim claims = GARTAROState.SelectedRows.OfType(Of CreditorRegistryDS.CreditorClaimRow)().ToList()
            ' An empty selection or a No answer stops before anything is deleted. The question is
            ' worded in the singular for one claim.
            If claims.Count = 0 OrElse Not Alert.YesNo(GARTAROState.MainForm, If(claims.Count = 1, "Удалить выделенное требование из реестра?", "Удалить выделенные требования из реестра?")) Then Return
            ' When Delete with False returns False, the user is asked about repayments, and only a
            ' Yes repeats it with True. A No returns without a Refresh.
            If Not CreditorClaimBO.Delete(claims, False) Then
                If Not Alert.YesNo(GARTAROState.MainForm, "По требованиям есть погашения. Удалить требования вместе с погашениями?") Then Return
                CreditorClaimBO.Delete(claims, True)
            End If
            DoCommand("Refresh")
        End Sub

    End Class
End Namespace
