' Handles the new-procedure button and formats debtor names for the procedure list. Registration
' requires at least one manager record, runs ProcedureRegistrar and, on success, switches to the
' new procedure. A finish dialog then returns a pending-action string that opens one follow-up
' form or sends the Fedresurs message. DebtorNameConverter turns a ProcedureItem into a short
' display name, using person-name shortening for citizen procedures and organization shortening
' otherwise.
Imports System.Windows
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports Interop.Datamart
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' Логика взаимодействия для UCTopProcedureItem.xaml
    ''' </summary>
    Partial Public Class UCTopProcedureItem

        Public Sub New()
            ' Этот вызов является обязательным для конструктора.
            InitializeComponent()
        End Sub

        Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
            Dim tempManagerGuid As Guid = Guid.Empty
            tempManagerGuid = GartaroState.Manager_ID
            RegisterNewProcedure(tempManagerGuid)

            ' Marks the routed click handled so it does not bubble further to parent elements.
            e.Handled = True
        End Sub

        Private Sub RegisterNewProcedure(managerGuid As Guid)
            ' Registration stops with a message when no manager record exists.
            Dim managers = ManagerBO.GetAll(Nothing)
            If managers.Manager.Count = 0 Then
                Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
                Return
            Else
                ' When the state has no manager, the current user's own manager id is used if one
                ' is set.
                If managerGuid = Guid.Empty AndAlso GartaroState.CurrentUser.ManagerId <> Guid.Empty Then
                    managerGuid = GartaroState.CurrentUser.ManagerId
                End If
            End If
            Dim controller = New ProcedureRegistrar(managerGuid, GartaroState.CurrentUser.Id)
            Dim container = controller.RunRegistration()
            If container.IsRegisterFinished Then
                ' The action section is opened and the list refreshed before the finish dialog, so
                ' the new procedure is already present.
                DirectCast(GARTAROBaseController.Instance, MainMenuController).OpenActionSection()
                DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")

                Dim debtorList = DeptorBO.GetById(container.DebtorId)

                Dim tempProcedureList = ManagerProcedureBO.GetByManProcId(container.ManProcId)
                ' Uses the first row returned for the new procedure id.
                Dim tempProcedure = tempProcedureList.ManagerProcedure(0)

                Dim databaseConnect As String
                Dim procedureForm = New ProcedureFinishForm(debtorList.Deptor(0).name, _
                                                    tempProcedure.manproc_id, _
                                                    tempProcedure.procedure_id)
                procedureForm.ShowDialog()

                ' Either dialog result switches to the new procedure; only OK goes on to the
                ' chosen follow-up.
                If procedureForm.DialogResult <> Windows.Forms.DialogResult.OK Then
                    ' нажали на "Отмена"
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(tempProcedure.manproc_id)
                Else
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(tempProcedure.manproc_id)
                    databaseConnect = procedureForm.PendingAction

                    ' PendingAction selects at most one follow-up; any other value does nothing.
                    Select Case databaseConnect
                        Case "ShowDebtorProperty"
                            Dim debtorPropertiesForm = New DebtorPropertiesForm(tempProcedure.manproc_id)
                            debtorPropertiesForm.ShowDialog()
                        Case "ShowPacketGenerate"
                            Dim mailOut() As String = Nothing
                            Dim parrentForm As System.Windows.Forms.Form = Nothing

                            ' The dialog gets the main view as owner only when that view is a
                            ' WinForms Form; otherwise it has no owner.
                            If Not GARTAROBaseController.Instance.View Is Nothing Then
                                parrentForm = TryCast(GARTAROBaseController.Instance.View, Windows.Forms.Form)
                            End If

                            Dim packetForm = New PacketRequestForm(tempProcedure.manproc_id, PartyRole.Debtor, Nothing)
                            If packetForm.ShowDialog(parrentForm) = Windows.Forms.DialogResult.OK Then
                                mailOut = packetForm.ExtraFileNames
                                ' Files are selected in the grid only when the packet dialog
                                ' confirmed and returned at least one name.
                                If (Not mailOut Is Nothing) AndAlso (mailOut.Length > 0) Then
                                    SelectMailOut(mailOut)
                                End If
                            End If
                        Case "ShowProcedureProperty"
                            Dim procedureProperty As New ManagerProcedureForm(tempProcedure.manproc_id)
                            procedureProperty.ShowDialog()

                        Case "PrepareFedresursMessage"
                            With DirectCast(GARTAROBaseController.Instance, MainMenuController)
                                .SendFedresursMessage("Завершение регистрации процедуры")
                                .SendDatamartStatistic(DMStatisticSections.ProcedureSectionId)
                            End With
                    End Select
                End If
            ElseIf container.IsUseOldForm Then
                ' Falls back to the procedure form for the current manager with empty debtor and
                ' procedure ids.
                Dim useOldForm As New ManagerProcedureForm(GartaroState.Manager_ID, Guid.Empty, Guid.Empty)
                useOldForm.ShowDialog()
            End If
            ' Runs on every path, including early cancellation of registration, so the list always
            ' reflects the result.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")

        End Sub

        ''' <summary>
        ''' Clears the grid selection, then selects each data row whose _mail_no cell text equals
        ''' one of the given names; names without a row are skipped.
        ''' </summary>
        Private Sub SelectMailOut(mailOut() As Object)
            Dim grid As GridControl = DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ContentView.ContentViewState.GridControl.Grid
            grid.SelectedRows.Clear()
            For Each item In mailOut
                Dim currentItem As String = CStr(item)
                ' The first matching row wins; cell values are compared as strings.
                Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(c) c.Cells("_mail_no").Value.ToString() = currentItem)
                If row IsNot Nothing Then grid.SelectedRows.Add(row)
            Next
        End Sub
    End Class

    <System.Windows.Data.ValueConversion(GetType(String), GetType(ProcedureItem))>
    Friend Class DebtorNameConverter
        Implements System.Windows.Data.IValueConverter

        ''' <summary>
        ''' Anything that is not a ProcedureItem yields an empty string; placeholder items show
        ''' their DebtorName unchanged.
        ''' </summary>
        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object
            If TypeOf value Is ProcedureItem Then
                Dim item As ProcedureItem = DirectCast(value, ProcedureItem)
                If IsServiceProcedureItem(value) Then
                    result = item.DebtorName
                ElseIf IsPhysical(item.ProcedureID) Then
                    Dim lastName As String = item.Lastname
                    If lastName Is Nothing Then
                        lastName = String.Empty
                    End If
                    ' Example: " ИП Иванов " is trimmed to "ИП Иванов", the prefix is cut to leave
                    ' "Иванов", that is shortened with the first and middle names, and "ИП " is
                    ' put back in front.
                    lastName = lastName.Trim()
                    Dim isEntrepreneur As Boolean = lastName.StartsWith("ИП ")
                    If isEntrepreneur Then
                        lastName = lastName.Substring(3)
                    End If
                    Dim shortName As String = StringUtils.ShortName(item.Firstname, item.Middlename, lastName)
                    If isEntrepreneur Then
                        result = String.Format("ИП {0}", shortName)
                    Else
                        result = shortName
                    End If
                ElseIf Not String.IsNullOrEmpty(item.ShortDebtorName) Then
                    result = StringUtils.GetOrganizationShortName(item.ShortDebtorName)
                Else
                    result = StringUtils.GetOrganizationShortName(item.DebtorName)
                End If
            Else
                result = String.Empty
            End If
            Return result
        End Function

        Private Function IsServiceProcedureItem(ByVal value As Object) As Boolean
            Return TypeOf value Is SelectProcedureItem OrElse TypeOf value Is AllProceduresIsClosedItem OrElse TypeOf value Is SearchEmptyProcedureItem
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            ' UnsetValue tells the binding that no value is produced in the reverse direction.
            Return DependencyProperty.UnsetValue
        End Function

        ''' <summary>
        ''' The two citizen procedure types are always physical; user-defined types use their stored
        ''' flag; every other built-in type is treated as an organization.
        ''' </summary>
        Private Function IsPhysical(ByVal procedureId As Guid) As Boolean
            Dim result As Boolean
            If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CitizenDebtRestructuring) OrElse procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CitizenPropertyRealization) Then
                result = True
            ElseIf IsUserProcedureType(procedureId) Then
                result = DBCommon.ProcedureForPhysical(procedureId)
            Else
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' A GUID is user-defined when it matches no member of ManagerProcedureType; each call
        ''' compares it against every member in turn.
        ''' </summary>
        Private Function IsUserProcedureType(ByVal procedureId As Guid) As Boolean
            For Each procedureType As DBCommon.ManagerProcedureType In [Enum].GetValues(GetType(DBCommon.ManagerProcedureType))
                If procedureId = DBCommon.GetGuid(procedureType) Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class
End Namespace
