' Controller for the creditor list of the construction-object registry, built on
' RegistryBuildingsController and sharing its gating, cursor handling and printing. EnabledCommand
' adds creditor commands and keyboard aliases that need a builder debtor, several of them also a
' single selected row. DoCommand routes these to dialog, delete, card and import helpers, and the
' creditor helpers read the current row through CreditorRow. Deleting a creditor also subtracts
' the removed claim and remaining sums from the building's totals before the view is refreshed.
' Delete, creditor card and clipboard import first check the employee permission in enterprise
' mode.
Imports GALRIRIX.GARTARO.Data.CreditorRegistryDS
Imports GALRIRIX.GARTARO.Data.BO
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.UserPermission

Namespace CreditorClaims
	Public Class RegistryCreditorBuildingsController
        Inherits RegistryBuildingsController

        ''' <summary>
        ''' Private, so it does not clash with the base class's logger; messages here go under this
        ''' type's name.
        ''' </summary>
        Private ReadOnly logger As ILog = LogManager.GetLogger(GetType(RegistryCreditorBuildingsController))
        ''' <summary>
        ''' Set by the constructor, so it holds the latest creditor controller; the base constructor
        ''' also points RegistryBuildingsControllerInstance at the same object.
        ''' </summary>
        Private Shared _registryCreditorBuildingsControllerInstance As RegistryCreditorBuildingsController = Nothing
		Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            _registryCreditorBuildingsControllerInstance = Me

        End Sub
        ''' <summary>
        ''' TryCast yields Nothing when the current row is not a creditor registry row; the helpers
        ''' read it after EnabledCommand's single-selection check.
        ''' </summary>
        Private ReadOnly Property CreditorRow() As CreditorRegistryRow
            Get
                Return TryCast(GARTAROState.CurrentRow, CreditorRegistryRow)

            End Get
        End Property
        Public Shared Property RegistryCreditorBuildingsControllerInstance() As RegistryCreditorBuildingsController
            Get
                Return _registryCreditorBuildingsControllerInstance
            End Get
            Set(ByVal Value As RegistryCreditorBuildingsController)
                _registryCreditorBuildingsControllerInstance = Value
            End Set
        End Property

        ''' <summary>
        ''' Shadows, not Overrides: calling CreateInstance through RegistryBuildingsController
        ''' creates a base controller instead.
        ''' </summary>
        Public Shared Shadows Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
            _registryCreditorBuildingsControllerInstance = New RegistryCreditorBuildingsController(view)
        End Sub

        ''' <summary>
        ''' BEnter and BDelete are keyboard aliases that follow the same rule as their commands: a
        ''' builder debtor plus a single selected row. DClick is not listed, so its availability
        ''' comes from the base classes.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal Command As String) As Boolean
            Dim isBuilderDeptor As Boolean = MyBase.GARTAROState.IsBuilderDeptor

            Select Case Command
                Case RegistryBuildingCommands.ShowCreditorPropsCommand, RegistryBuildingCommands.ShowCreditorCardCommand, "BEnter"
                    Return isBuilderDeptor AndAlso MyBase.GARTAROState.IsSingle
                Case RegistryBuildingCommands.DeleteCreditorCommand, "BDelete"
                    Return isBuilderDeptor AndAlso MyBase.GARTAROState.IsSingle
                Case RegistryBuildingCommands.ShowArchiveCommand
                    Return isBuilderDeptor AndAlso Not Settings.Instance.ARegistryBShowArch
                Case RegistryBuildingCommands.HideArchiveCommand
                    Return isBuilderDeptor AndAlso Settings.Instance.ARegistryBShowArch
                ' BInsert is enabled here, but DoCommand's empty BInsert case does nothing with
                ' it.
                Case RegistryBuildingCommands.AddClaimCommand, "BInsert"
                    Return isBuilderDeptor
            End Select
            Return MyBase.EnabledCommand(Command)
        End Function

        Public Overrides Sub DoCommand(ByVal Command As String)
            If Not EnabledCommand(Command) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case Command
                    ' The archive toggles call DoCommand("Refresh") again; that nested call resets
                    ' the cursor to default in its own Finally before this call's Finally runs.
                    Case RegistryBuildingCommands.ShowArchiveCommand
                        MyBase.EnableArchive()
                    Case RegistryBuildingCommands.HideArchiveCommand
                        MyBase.DisableArchive()
                    Case RegistryBuildingCommands.ShowCreditorPropsCommand, "DClick", "BEnter"
                        ShowCreditorProps()
                    Case RegistryBuildingCommands.DeleteCreditorCommand, "BDelete"
                        Me.DeleteCreditor()
                    Case RegistryBuildingCommands.ShowCreditorCardCommand
                        Me.CreditorCard()
                    Case "BImport", RegistryBuildingCommands.ImportClipboardCommand
                        Me.ImportFromClipboard()
                    Case RegistryBuildingCommands.OpenTemplateCommand
                        Me.OpenImportTemplate()
                    ' Empty case: BInsert is consumed here so it does not reach the base
                    ' DoCommand.
                    Case "BInsert"
                    Case Else
                        MyBase.DoCommand(Command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End Sub
        ''' <summary>
        ''' Toolbar holds print, delete creditor and the creditor "Ещё" menu; the popup below swaps
        ''' print for creditor properties.
        ''' </summary>
        Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingsController.RegistryBuildingActions.PrintRegistry, RegistryBuildingsController.RegistryBuildingActions.DeleteCreditor, RegistryBuildingsController.RegistryBuildingActions.OtherCreditorMenu}
            End Get
        End Property
        Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingsController.RegistryBuildingActions.ShowCreditorProps, RegistryBuildingsController.RegistryBuildingActions.DeleteCreditor, RegistryBuildingsController.RegistryBuildingActions.OtherCreditorMenu}
            End Get
        End Property

        ''' <summary>
        ''' A null number_line becomes an empty string for the dialog; the view is refreshed only
        ''' when the dialog returns OK.
        ''' </summary>
        Private Sub ShowCreditorProps()
            Dim numberLine As String = String.Empty
            If Not CreditorRow.Isnumber_lineNull Then
                numberLine = CreditorRow.number_line.ToString()
            End If
            Dim idlg As New CreditorEditDialog(CreditorRow.registry_id, CreditorRow.queue, CreditorRow.part, CreditorRow.manproc_id, numberLine)
            If idlg.ShowDialog() = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub
        ''' <summary>
        ''' Requires the Delete operation in enterprise mode; if the check fails with an error, it
        ''' is logged and the deletion is abandoned without a message.
        ''' </summary>
        Private Sub DeleteCreditor()
            Dim q As String
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    Dim appRole As PermissionChecker.ApplicationRole = PermissionChecker.ApplicationRole.fao
                    If Not PermissionChecker.IsOperationAvailable(appRole, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            q = "Вы действительно хотите удалить выделенную запись о кредиторе из реестра?"
            ' When root_id equals registry_id, the question also warns that all of this creditor's
            ' claims and the linked archive records will be deleted.
            If CreditorRow.root_id = CreditorRow.registry_id Then
                q = q & vbNewLine & "Внимание! Будут удалены все требования этого кредитора." & _
              " Также будут удалены связанные архивные записи о кредиторе."
            End If

            ' The building id is read before Delete, while the current row still describes the
            ' creditor being removed.
            Dim BuildingID As Guid = CreditorRow.building_id
            Dim delClaimSum As Decimal = 0
            Dim delRestSum As Decimal = 0
            If Alert.YesNo(GARTAROState.MainForm, q) Then
                ' Delete receives all selected rows, while the building id comes from the current
                ' row; EnabledCommand allows this command only for a single selection. The sums
                ' start at zero, and RecalcBuildingTotals gets whatever Delete leaves in them;
                ' when Delete returns False, nothing is recalculated or refreshed.
                If CreditorRegistryBO.Delete(GARTAROState.SelectedRows, False, Nothing, False, delClaimSum, delRestSum) Then
                    RecalcBuildingTotals(BuildingID, delClaimSum, delRestSum)

                    DoCommand("Refresh")
                End If
            End If

        End Sub
        ''' <summary>
        ''' Loads the building, takes its first row and subtracts the removed sums; for example,
        ''' building_sum 500000 minus delClaimSum 120000 leaves 380000. Any failure is wrapped with
        ''' the original as the inner exception and reaches DoCommand's error box after the deletion
        ''' has already happened, and the Refresh in DeleteCreditor is then skipped.
        ''' </summary>
        Private Sub RecalcBuildingTotals(ByVal buildingId As Guid, ByVal delClaimSum As Decimal, ByVal delRestSum As Decimal)
            Try
                Dim buildingds As GALRIRIX.GARTARO.Data.BuildingDS = GALRIRIX.GARTARO.Data.BO.BuildingBO.GetById(buildingId)
                Dim buildRow As GALRIRIX.GARTARO.Data.BuildingDS.BuildingRow = buildingds.Building(0)

                buildRow.building_sum -= delClaimSum
                buildRow.building_rest -= delRestSum
                GALRIRIX.GARTARO.Data.BO.BuildingBO.Update(buildingds)
            Catch ex As Exception
                Throw New Exception("Ошибка при обновлении общих сумм по объекту строительства", ex)
            End Try
        End Sub
        ''' <summary>
        ''' Requires the Update operation in enterprise mode; the warning here is shown without an
        ''' owner form.
        ''' </summary>
        Private Sub CreditorCard()
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    Dim appRole As PermissionChecker.ApplicationRole = PermissionChecker.ApplicationRole.fao
                    If Not PermissionChecker.IsOperationAvailable(appRole, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                        Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim dlg As New CreditorContactDialog(CreditorRow.contact_id, CreditorRow.manproc_id, False, True)
            If dlg.ShowDialog() = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub
        ''' <summary>
        ''' Requires the Create operation in enterprise mode; the import itself is done by
        ''' RegistryClipboardImporter.
        ''' </summary>
        Private Sub ImportFromClipboard()
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    Dim appRole As PermissionChecker.ApplicationRole = PermissionChecker.ApplicationRole.fao
                    If Not PermissionChecker.IsOperationAvailable(appRole, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim klipX As New RegistryClipboardImporter()
            klipX.ImportFromClipboard()
        End Sub
        ''' <summary>
        ''' Opens the sample file through a new RegistryClipboardImporter.
        ''' </summary>
        Private Sub OpenImportTemplate()
            Dim klipX As New RegistryClipboardImporter()
            klipX.OpenSampleFile()
        End Sub

    End Class
End Namespace
