' Runs the creditor registry section. EnabledCommand decides which actions are available, and
' DoCommand runs them under a wait cursor, showing any exception in an error box. The card,
' contact and delete actions open a dialog or confirmation and call DoCommand("Refresh") only on
' success. In enterprise mode, Delete and the contact card first check the user's permission.
' Every controller constructed becomes the shared RegistryCreditorControllerInstance, which the
' content view returns as its Controller.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common
Imports log4net

Namespace CreditorClaims
Public Class RegistryCreditorController
    Inherits SectionController
    Private ReadOnly log As ILog = LogManager.GetLogger(GetType(RegistryCreditorController))

    Public Sub New(ByVal broker As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(broker)
        ' Each new controller replaces the shared instance, so the last one constructed wins;
        ' Create then reassigns the same object.
        RegistryCreditorControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Re-cast from GARTAROState.CurrentRow on each access, so it throws if the current row is not
    ''' a CreditorRegistryRow.
    ''' </summary>
    Private ReadOnly Property CreditorRow() As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow
        Get
            Return CType(GARTAROState.CurrentRow, GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow)
        End Get
    End Property

    Public Shared Sub Create(ByVal broker As GALRIRIX.Common.UI.Base.IView)
        RegistryCreditorControllerInstance = New RegistryCreditorController(broker)
    End Sub

    ''' <summary>
    ''' Backing field of the shared instance; it is Nothing until a controller is constructed.
    ''' </summary>
    Private Shared s_ArbitrManagerController As RegistryCreditorController = Nothing
    Public Shared Property RegistryCreditorControllerInstance() As RegistryCreditorController
        Get
            Return s_ArbitrManagerController
        End Get
        Set(ByVal Value As RegistryCreditorController)
            s_ArbitrManagerController = Value
        End Set
    End Property

    ''' <summary>
    ''' The card, properties, Enter and delete keys need a selected procedure and
    ''' GARTAROState.IsSingle. Every other key, including DClick and BInsert, defers to the base
    ''' rules.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal actionKey As String) As Boolean
        Dim b_rgt_crd_menu As Boolean = GARTAROState.IsProcedureSelected

        Select Case actionKey
            Case "CreditorProps", "CreditorCard", "BEnter"
                ' Действие показать только при доступности меню объект
                b_rgt_crd_menu = b_rgt_crd_menu AndAlso GARTAROState.IsSingle

                Return b_rgt_crd_menu
            Case "DelCreditor", "BDelete"
                b_rgt_crd_menu = b_rgt_crd_menu AndAlso GARTAROState.IsSingle

                Return b_rgt_crd_menu

            Case Else
                Return MyBase.EnabledCommand(actionKey)
        End Select
    End Function

    Public Overrides Sub DoCommand(ByVal actionKey As String)
        ' A command that EnabledCommand refuses is dropped without notice, so DClick reaches
        ' CreditorCard only if the base allows it.
        If EnabledCommand(actionKey) Then
            GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case actionKey
                    Case "CreditorProps", "DClick", "BEnter"
                        CreditorCard()
                    Case "DelCreditor", "BDelete"
                        Delete()
                    Case "BInsert"
                    Case "CreditorCard"
                        OpenCreditorCard()
                    Case Else
                        MyBase.DoCommand(actionKey)
                End Select
            Catch ex As Exception
                GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
            Finally
                GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            ' Builds a new array on each read; PopupActions has the same shape, with msubmenu in
            ' place of Bsubmenu.
            Return New GALRIRIX.Common.UI.Base.Action() _
                   {ActionRegistry.Bsubmenu, _
                    ActionRegistry.MenuSeparator, _
                    ActionRegistry.GetPreviewAction(TypeDeptor)}
        End Get

    End Property

    Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() _
                   {ActionRegistry.msubmenu, _
                    ActionRegistry.MenuSeparator, _
                    ActionRegistry.GetPreviewAction(TypeDeptor)}
        End Get

    End Property

    ''' <summary>The section's print: the registry's document (ActionRegistry.PrintRegistry).</summary>
    Protected Overrides Sub DoPrint()
        ActionRegistry.PrintRegistry(GARTAROState.ManProcId)
    End Sub

    Private Sub CreditorCard()
        ' number_line stays an empty string when the column is null, so the dialog always receives
        ' a string.
        Dim number_line As String = String.Empty
        If Not CreditorRow.Isnumber_lineNull Then
            number_line = CreditorRow.number_line.ToString()
        End If

        ' For a percent claim the dialog gets part 3 instead of the row's own part.
        Dim dlg As New CreditorEditDialog(CreditorRow.registry_id, CreditorRow.queue, IIf(CreditorRow._isPercent, 3, CreditorRow.part), CreditorRow.manproc_id, number_line)
        If dlg.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    Private Sub Delete()
        Try
            ' The Delete permission is checked only in enterprise mode. If the check itself
            ' throws, the error is only logged and nothing is deleted.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim question As String = "Вы действительно хотите удалить выделенную запись о кредиторе из реестра?"
        ' When root_id equals registry_id, the question adds that all of the creditor's claims and
        ' linked archive records go too.
        If CreditorRow.root_id = CreditorRow.registry_id Then
            question &= vbCrLf & "Внимание! Будут удалены все требования этого кредитора."
            question &= vbCrLf & "Также будут удалены связанные архивные записи о кредиторе."
        End If

        ' Deletion needs IsSingle and a Yes answer. It receives all SelectedRows but only the
        ' current row's _isPercent flag, and the view refreshes only if Delete returns True.
        If GARTAROState.IsSingle AndAlso GALRIRIX.GARTARO.Common.Alert.YesNo(GARTAROState.MainForm, question) Then
            If GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.Delete(GARTAROState.SelectedRows, CreditorRow._isPercent, Nothing, CreditorRow._isPercent) Then
                DoCommand("Refresh")
            End If
        End If
    End Sub

    Private Sub OpenCreditorCard()
        Try
            ' Same gate as Delete, but for the Update permission.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' Opens the contact dialog for the creditor's contact_id; OK triggers a refresh.
        Dim dlg As New CreditorContactDialog(CreditorRow.contact_id, CreditorRow.manproc_id, False, False)

        If dlg.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

End Class
End Namespace
