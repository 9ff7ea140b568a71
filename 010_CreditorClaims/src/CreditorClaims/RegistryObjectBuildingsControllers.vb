' Commands for construction objects pass through two gates: EnabledCommand decides from the
' builder-debtor flag, a single selection and a current row that is a building row, and DoCommand
' checks that again before it dispatches. The toolbar commands and their key and mouse aliases
' ("BInsert", "BEnter", "DClick", "BDelete") therefore take the same path. After the dialog
' returns OK or a delete succeeds, "Refresh" goes back through DoCommand to the base controller.
' The shared instance always points at the controller built last.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
	''' <summary>
	''' Controller for the registry view listed by construction object (RegistryBuildingsGrid): adds,
	''' shows and deletes the objects of the builder debtor. Every other command goes to
	''' RegistryBuildingsController.
	''' </summary>
	Public Class RegistryObjectBuildingsControllers
        Inherits RegistryBuildingsController

        ''' <summary>
        ''' Both the constructor and CreateInstance set this field, so a controller built for a
        ''' second view replaces the first one here.
        ''' </summary>
        Private Shared _registryObjectBuildingsControllerInstance As RegistryObjectBuildingsControllers = Nothing

        Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            _registryObjectBuildingsControllerInstance = Me
        End Sub

        Public Shared ReadOnly Property RegistryObjectBuildingsControllerInstance() As RegistryObjectBuildingsControllers
            Get
                Return _registryObjectBuildingsControllerInstance
            End Get
        End Property

        ''' <summary>
        ''' Shadows hides the base method, so a call made through the base class name runs the base
        ''' version, not this one.
        ''' </summary>
        Public Shared Shadows Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
            _registryObjectBuildingsControllerInstance = New RegistryObjectBuildingsControllers(view)
        End Sub

        Private ReadOnly Property BuildingRow() As BuildingDS.BuildingRow
            Get
                ' TryCast gives Nothing when the current row is some other row type, which
                ' disables show and delete instead of throwing.
                Return TryCast(GARTAROState.CurrentRow, BuildingDS.BuildingRow)
            End Get
        End Property

        Public Overrides Function EnabledCommand(ByVal Command As String) As Boolean
            Select Case Command
                Case RegistryBuildingCommands.AddBuildingCommand, "BInsert"
                    Return GARTAROState.IsBuilderDeptor
                Case RegistryBuildingCommands.ShowBuildingPropsCommand, RegistryBuildingCommands.DeleteBuildingCommand, "BEnter", "DClick", "BDelete"
                    ' Show and delete need exactly one selected building row, which is what lets
                    ' DoCommand and DeleteBuilding read BuildingRow without a null check.
                    Return GARTAROState.IsBuilderDeptor AndAlso GARTAROState.IsSingle AndAlso BuildingRow IsNot Nothing
            End Select
            Return MyBase.EnabledCommand(Command)
        End Function

        Public Overrides Sub DoCommand(ByVal Command As String)
            ' Commands can arrive without the UI having checked them, so a disabled command does
            ' nothing here.
            If Not EnabledCommand(Command) Then Return
            Try
                Select Case Command
                    Case RegistryBuildingCommands.AddBuildingCommand, "BInsert"
                        ShowBuilding(Guid.Empty)
                    Case RegistryBuildingCommands.ShowBuildingPropsCommand, "BEnter", "DClick"
                        ShowBuilding(BuildingRow.building_id)
                    Case RegistryBuildingCommands.DeleteBuildingCommand, "BDelete"
                        DeleteBuilding()
                    Case Else
                        ' "Refresh" and every other command reach the base only through this
                        ' branch, and EnabledCommand also falls back to the base for them.
                        MyBase.DoCommand(Command)
                End Select
            Catch ex As Exception
                ' Errors from the dialog, the delete or the nested refresh go to an error box and
                ' are not rethrown.
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingActions.AddBuilding, RegistryBuildingActions.PrintRegistry, RegistryBuildingActions.DeleteBuilding}
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {RegistryBuildingActions.ShowBuildingProps, RegistryBuildingActions.DeleteBuilding}
            End Get
        End Property

        ''' <summary>The object in its form (Guid.Empty: a new one); the list reloads on OK.</summary>
        Private Sub ShowBuilding(ByVal buildingId As Guid)
            Using form As New ConstructionObjectForm(GARTAROState.ManProcId, buildingId)
                ' Only OK reloads the list; on Cancel the grid stays as it was.
                If form.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then DoCommand("Refresh")
            End Using
        End Sub

        ''' <summary>Deletes the object after a question; an object with claims on it stays.</summary>
        Private Sub DeleteBuilding()
            If Not Alert.YesNo(GARTAROState.MainForm, "Удалить объект строительства «" & DBCommon.StringDBValue(BuildingRow, "name") & "»?") Then Return
            ' The list is reloaded only when the delete succeeds.
            If BuildingBO.Delete(BuildingRow.building_id) Then
                DoCommand("Refresh")
            Else
                Alert.Warning(GARTAROState.MainForm, "Объект строительства нельзя удалить, пока в реестре есть требования по нему.")
            End If
        End Sub

    End Class
End Namespace
