' EnabledCommand gates each command on a selected procedure. Properties and copy also need a
' single claim row, and delete needs any selection. DoCommand checks this again before running a
' command, and creating, copying and deleting also need IsAllowed when the enterprise edition is
' on. Changes end in a Refresh that falls through to SectionController. The constructor and
' CreateInstance store the controller in one shared field, which is read back through
' RegistryControllerInstance.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Handles the commands of the claims list of the creditors' registry (RegistryClaimContentView):
''' registering a claim in a queue and part, its properties, a copy of it, and deleting claims.
''' The last instance created is the one the view uses.
''' </summary>
Public Class RegistryClaimController
    Inherits SectionController

    ''' <summary>
    ''' Each new controller overwrites this field, so only the latest one is reachable through
    ''' RegistryControllerInstance.
    ''' </summary>
    Private Shared _instance As RegistryClaimController = Nothing

    ''' <summary>
    ''' The keys NewClaim, ClaimProps, CloneClaim and DelClaim are the strings that EnabledCommand
    ''' and DoCommand match on.
    ''' </summary>
    Public Shared ReadOnly NewClaimAction As GALRIRIX.Common.UI.Base.Action = New ActionToolbar("NewClaim", "Зарегистрировать требование", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
    Public Shared ReadOnly ClaimPropsAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("ClaimProps", "Свойства", "TOpenInfo.png")
    Public Shared ReadOnly CloneClaimAction As GALRIRIX.Common.UI.Base.Action = New ActionToolbar("CloneClaim", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
    Public Shared ReadOnly DelClaimAction As GALRIRIX.Common.UI.Base.Action = New ActionToolbar("DelClaim", "Удалить", "TDelete.png") With {.IsVisibleText = True}

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
        _instance = Me
    End Sub

    Public Shared Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
        _instance = New RegistryClaimController(view)
    End Sub

    Public Shared ReadOnly Property RegistryControllerInstance() As RegistryClaimController
        Get
            Return _instance
        End Get
    End Property

    Private ReadOnly Property ClaimRow() As CreditorRegistryDS.CreditorClaimRow
        Get
            Return TryCast(GARTAROState.CurrentRow, CreditorRegistryDS.CreditorClaimRow)
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal actionKey As String) As Boolean
        Select Case actionKey
            ' A new claim needs only a selected procedure, not a selected row.
            Case "NewClaim", "BInsert"
                Return GARTAROState.IsProcedureSelected
            ' DClick and BEnter open the same form as ClaimProps, so they share its need for one
            ' selected claim row.
            Case "ClaimProps", "DClick", "BEnter", "CloneClaim"
                Return GARTAROState.IsProcedureSelected AndAlso GARTAROState.IsSingle AndAlso ClaimRow IsNot Nothing
            Case "DelClaim", "BDelete"
                Return GARTAROState.IsProcedureSelected AndAlso GARTAROState.IsHasSelection
            Case Else
                Return MyBase.EnabledCommand(actionKey)
        End Select
    End Function

    Public Overrides Sub DoCommand(ByVal actionKey As String)
        ' Disabled commands are ignored; errors are shown, not rethrown.
        If Not EnabledCommand(actionKey) Then Return
        Try
            Select Case actionKey
                Case "NewClaim", "BInsert"
                    If IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        ' The queue and part are chosen first, then the claim is entered in its form.
                        If ClaimDialogs.PickClaimFromQueue(GARTAROState.ManProcId, GARTAROState.IsBuilderDeptor, owner:=GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm) IsNot Nothing Then DoCommand("Refresh")
                    End If
                Case "ClaimProps", "DClick", "BEnter"
                    OpenClaim(False)
                Case "CloneClaim"
                    ' Copying needs the create permission, but viewing properties does not.
                    If IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then OpenClaim(True)
                Case "DelClaim", "BDelete"
                    DeleteClaims()
                Case Else
                    MyBase.DoCommand(actionKey)
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            ' The toolbar has no properties button; properties are reached by double-click, Enter
            ' or the popup menu.
            Return New GALRIRIX.Common.UI.Base.Action() {NewClaimAction, CloneClaimAction, DelClaimAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {ClaimPropsAction, CloneClaimAction, DelClaimAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PrintActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {PrintActionSet.Print}
        End Get
    End Property

    ''' <summary>The section's print: the registry's document (ActionRegistry.PrintRegistry).</summary>
    Protected Overrides Sub DoPrint()
        ' This prints for the currently selected procedure, not for the selected claims.
        ActionRegistry.PrintRegistry(GARTAROState.ManProcId)
    End Sub

    Private Function IsAllowed(ByVal operation As String) As Boolean
        ' Outside the enterprise edition every operation is allowed. Inside it, a refusal shows a
        ' warning with no owner window and returns False.
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, operation) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return False
        End If
        Return True
    End Function

    ''' <summary>The selected claim in its form; asCopy saves the edits as a new claim cloned from it.</summary>
    Private Sub OpenClaim(ByVal asCopy As Boolean)
        ' Using disposes the form whether or not it closes with OK, and the list refreshes only on
        ' OK.
        Using form As New CreditorClaimForm2(ClaimRow.claim_id, GARTAROState.ManProcId, asCopy, False, False, Guid.Empty)
            If form.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then DoCommand("Refresh")
        End Using
    End Sub

    ''' <summary>Deletes the selected claims after a question; claims with repayments only after a second one.</summary>
    Private Sub DeleteClaims()
        If Not IsAllowed(GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then Return
        ' Only selected rows that are claim rows are deleted, and other selected rows are ignored.
        Dim claims = GARTAROState.SelectedRows.OfType(Of CreditorRegistryDS.CreditorClaimRow)().ToList()
        If claims.Count = 0 OrElse Not GALRIRIX.GARTARO.Common.Alert.YesNo(GARTAROState.MainForm, If(claims.Count = 1, "Удалить выделенное требование из реестра?", "Удалить выделенные требования из реестра?")) Then Return
        ' A False return from the first Delete leads to the repayment question, and only a Yes
        ' repeats it with True. Answering No ends without a Refresh.
        If Not CreditorClaimBO.Delete(claims, False) Then
            If Not GALRIRIX.GARTARO.Common.Alert.YesNo(GARTAROState.MainForm, "По требованиям есть погашения. Удалить требования вместе с погашениями?") Then Return
            CreditorClaimBO.Delete(claims, True)
        End If
        DoCommand("Refresh")
    End Sub

End Class
End Namespace
