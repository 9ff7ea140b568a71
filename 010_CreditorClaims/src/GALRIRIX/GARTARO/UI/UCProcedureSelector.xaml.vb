' Code-behind for the procedure selector menu. It binds a UCProcedureSelectorState as DataContext
' and handles new-procedure registration with its follow-up actions, list printing, and the
' show-closed toggle. It also drives keyboard navigation between the dropdown's search box and
' procedure list. Init must run before Refresh and the click handlers, since they read State.
' Template parts such as the search box, list panel and scroll viewer are looked up by name from
' the main menu item's template each time they are needed.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data.SqlClient
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.ProcedureRegister.Model
Imports Interop.Datamart
Imports CreditorClaims


Namespace GALRIRIX.GARTARO.UI


    Partial Public Class UCProcedureSelector

        ''' <summary>
        ''' Nothing until Init runs; Refresh checks for it, the other handlers assume it is set.
        ''' </summary>
        Public State As UCProcedureSelectorState
        Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCProcedureSelector))
        ''' <summary>
        ''' Counts Refresh calls; the first call never triggers automatic registration.
        ''' </summary>
        Private RefreshCount As Integer = 0
        ''' <summary>
        ''' Cleared just before automatic registration starts, so it is attempted at most once per
        ''' control instance.
        ''' </summary>
        Private AutoOpenRegisterForm As Boolean = True

        Public Sub New()
            InitializeComponent()
        End Sub

        Public Sub Init()
            State = New UCProcedureSelectorState
            Me.DataContext = State
        End Sub

        Public Sub Refresh()
            RefreshCount += 1
            If State IsNot Nothing Then
                State.Refresh()

                ' Example: the first Refresh makes RefreshCount 1 and skips this; the second makes
                ' it 2 and may open registration if the flag is still set.
                If RefreshCount > 1 And AutoOpenRegisterForm Then InitRegisterFormIfEmptyProcedureList()
            End If
        End Sub

        Private Sub InitRegisterFormIfEmptyProcedureList()
            ' A CreateProcedureItem as current procedure means there is no real procedure to
            ' select; registration is offered only when at least one manager exists.
            If TypeOf State.CurrentProcedure Is CreateProcedureItem And ManagerBO.GetAll(Nothing).Manager.Count > 0 Then
                AutoOpenRegisterForm = False
                Dim selectedManagerId As Guid = GartaroState.Manager_ID
                RegisterNewProcedure(selectedManagerId)
            End If
        End Sub

        Private Sub NewProc_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            Dim managerId As Guid

#Region "Проверка прав на создание процедуры `Manager_Procedure`"
            ' In enterprise mode the manager id stays empty and the create permission is checked
            ' first; otherwise the currently selected manager is used without a permission check.
            If Common.Common.g_IsEnterprise Then
                managerId = Guid.Empty
                If PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Global.GARTARO.Common.CS.AppCommands.ManagerProcedure.Create) = False Then
                    Common.Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                    e.Handled = True
                    Return
                End If
            Else
#End Region 'Проверка прав на создание процедуры `Manager_Procedure`
                managerId = GartaroState.Manager_ID
            End If

            RegisterNewProcedure(managerId)
            e.Handled = True
        End Sub

        Private Sub RegisterNewProcedure(managerId As Guid)
            'Не дать создать процедуру в автономном режиме
            If Common.Settings.Instance.IsLocalDB Then
                Common.Alert.Warning(Nothing, "Регистрация процедуры недоступна в автономном режиме. Для регистрации процедуры перейдите в основной режим.")
                Return
            End If

            ' Both this check and the offline check return before the final list refresh at the
            ' end of the method.
            If ManagerBO.GetAll(Nothing).Manager.Count = 0 Then
                Common.Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
                Return
            Else
                ' An empty manager id, as passed in enterprise mode, falls back to the current
                ' user's manager when that is set.
                If managerId = Guid.Empty AndAlso GartaroState.CurrentUser.ManagerId <> Guid.Empty Then managerId = GartaroState.CurrentUser.ManagerId

                Dim registrar As New ProcedureRegistrar(managerId, GartaroState.CurrentUser.Id)
                ' The registrar's result says whether registration finished or the older form was
                ' chosen; when neither holds, only the final list refresh runs.
                Dim tempRecords As TempRecordsContainer = registrar.RunRegistration()
                If tempRecords.IsRegisterFinished Then
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).OpenActionSection()
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")

                    ' Debtor and procedure rows are looked up by the ids the registration
                    ' produced, to fill the finish dialog.
                    Dim debtor As DeptorDS = DeptorBO.GetById(tempRecords.DebtorId)
                    Dim managerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(tempRecords.ManProcId)

                    Dim finishForm As New ProcedureFinishForm(debtor.Deptor(0).name, managerProcedure.ManagerProcedure(0).manproc_id, managerProcedure.ManagerProcedure(0).procedure_id)
                    finishForm.ShowDialog()
                    ' The new procedure becomes current on both branches; only an OK result goes
                    ' on to run the finish dialog's pending action.
                    If finishForm.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(managerProcedure.ManagerProcedure(0).manproc_id)
                    Else
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(managerProcedure.ManagerProcedure(0).manproc_id)

                        Select Case finishForm.PendingAction
                            Case "ShowDebtorProperty"
                                Dim debtorPropertiesForm As New DebtorPropertiesForm(managerProcedure.ManagerProcedure(0).manproc_id)
                                debtorPropertiesForm.ShowDialog()
                            Case "ShowPacketGenerate"
                                ' When the packet dialog closes with OK, the outgoing mail rows
                                ' whose numbers it returns are selected in the main grid.
                                Dim extraFileNames As String() = Nothing
                                Dim packetForm As New PacketRequestForm(managerProcedure.ManagerProcedure(0).manproc_id, PartyRole.Debtor, Nothing)
                                ' TryCast yields Nothing when the controller's view is not a
                                ' WinForms Form.
                                Dim owner = TryCast(GARTAROBaseController.Instance.View, System.Windows.Forms.Form)
                                If packetForm.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                                    extraFileNames = packetForm.ExtraFileNames
                                    If extraFileNames IsNot Nothing AndAlso extraFileNames.Length > 0 Then
                                        SelectMailOut(extraFileNames)
                                    End If
                                End If
                            Case "ShowProcedureProperty"
                                Dim procedureForm As New ManagerProcedureForm(managerProcedure.ManagerProcedure(0).manproc_id)
                                procedureForm.ShowDialog()
                            Case "PrepareFedresursMessage"
                                Dim controller = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                                controller.SendFedresursMessage("Завершение регистрации процедуры")
                                controller.SendDatamartStatistic(DMStatisticSections.dsPetitionEnoughForReg)
                        End Select
                    End If
                ElseIf tempRecords.IsUseOldForm Then
                    ' The older form opens for the selected manager with empty procedure and
                    ' debtor ids.
                    Dim procedureForm As New ManagerProcedureForm(GartaroState.Manager_ID, Guid.Empty, Guid.Empty)
                    procedureForm.ShowDialog()
                End If
            End If
            ' Reached on every path past the offline and manager checks, so the list reflects
            ' whatever the registration did.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")
        End Sub

        Private Sub SelectMailOut(mailNumbers As Object())
            ' The selection is cleared first, so afterwards exactly the rows matching the given
            ' numbers are selected.
            Dim grid = DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ContentView.ContentViewState.GridControl.Grid
            grid.SelectedRows.Clear()

            For Each mailNumber In mailNumbers
                Dim mailNumberText As String = CStr(mailNumber)
                ' Matching compares the _mail_no cell's ToString with CStr of each number; a
                ' number without a matching row is skipped.
                Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow).FirstOrDefault(Function(dataRow) dataRow.Cells("_mail_no").Value.ToString = mailNumberText)
                If row IsNot Nothing Then
                    grid.SelectedRows.Add(row)
                End If
            Next
        End Sub

        Private Sub ShowClosed_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            ' Flipping the setting and rebuilding the procedure list shows or hides closed
            ' procedures in the menu.
            Common.Settings.Instance.AManagerProcedureShowClosed = Not Common.Settings.Instance.AManagerProcedureShowClosed
            State.InitProcedures()
            e.Handled = True
        End Sub

        Private Sub svContent_ScrollChanged(sender As Object, e As System.Windows.Controls.ScrollChangedEventArgs)
            Dim scrollViewer = CType(sender, ScrollViewer)
            ' Tells the state whether the list currently overflows vertically, which decides
            ' search visibility.
            State.UpdateSearchVisible(scrollViewer.ComputedVerticalScrollBarVisibility = Windows.Visibility.Visible)
        End Sub

        Private Sub Print_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            Dim controller = DirectCast(GARTAROBaseController.Instance, MainMenuController)
            ' The report takes the procedures' own rows (with the procedure's name and dates), not the list's view rows.
            Reports.BO.ReportBO.PrintManagerProcedureList(controller.GARTAROState.MainForm._mainToolbar.ProceduresList.Where(Function(row) row IsNot Nothing).
                Select(Function(row) ManagerProcedureBO.GetByManProcId(row.manproc_id).ManagerProcedure(0)).ToList())
            Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
            controller.SendDatamartStatistic(DMStatisticSections.dsProcListPrintedToExcel)
        End Sub

        Private Sub PrintDebtor_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            ' The debtor report follows the same show-closed setting as the menu: all debtors
            ' including closed ones, or only opened ones.
            If Common.Settings.Instance.AManagerProcedureShowClosed Then
                Reports.BO.ReportBO.PrintDeptorList(DeptorBO.GetAll(True, Nothing))
            Else
                Reports.BO.ReportBO.PrintDeptorList(DeptorBO.GetOpened())
            End If
        End Sub

        Public Sub ToggleProceduresMenu()
            ' Focus moves into the menu and onto its main item before the submenu is toggled, so
            ' keyboard input reaches the menu item.
            _menuProcs.Focus()
            _menuMainItem.Focus()
            _menuMainItem.IsSubmenuOpen = Not _menuMainItem.IsSubmenuOpen
        End Sub

        ''' <summary>
        ''' Поиск поля поиска в процедурах
        ''' </summary>
        Private Function GetSearchControl() As TextBox
            ' The txtSearch template part is a UCProcMenuSearch, whose inner TextBox is returned;
            ' Nothing comes back when the part is absent, for example before the template is
            ' applied.
            Dim searchMenu As Object = _menuMainItem.Template.FindName("txtSearch", _menuMainItem)

            If searchMenu IsNot Nothing Then
                Return TryCast(searchMenu, UCProcMenuSearch).txtSearch
            End If
            Return Nothing

        End Function

        Private Function GetProcedureListControl() As System.Windows.Controls.VirtualizingStackPanel
            ' Nothing when the template has no ProcedureList part or it is another panel type.
            Return TryCast(_menuMainItem.Template.FindName("ProcedureList", _menuMainItem), System.Windows.Controls.VirtualizingStackPanel)
        End Function

        Private Sub ProceduresPopup_Opened(sender As Object, e As EventArgs)
            ' The height is capped before focusing, so the list fits the screen under the cursor
            ' each time the popup opens.
            SetProcedureListHeightByScale()
            FocusAndSelectTextSearch()
        End Sub

        Private Sub SetProcedureListHeightByScale()
            ' Example: screen height 1080 and scale 1.25: a MaxHeight of 900 units is 1125 pixels,
            ' above 648 (60%), so MaxHeight becomes 648 / 1.25 = 518.4 units.
            Dim screenHeight As Integer = System.Windows.Forms.Screen.FromPoint(System.Windows.Forms.Cursor.Position).Bounds.Height
            Dim source As System.Windows.PresentationSource = System.Windows.PresentationSource.FromVisual(Me)
            Dim scale As Double, scrollViewer As ScrollViewer

            If source IsNot Nothing Then
                ' M11 of the device transform is the horizontal DPI scale, used here for the
                ' vertical size too.
                scale = source.CompositionTarget.TransformToDevice.M11
                scrollViewer = TryCast(_menuMainItem.Template.FindName("svContent", _menuMainItem), ScrollViewer)
                If scrollViewer IsNot Nothing AndAlso scrollViewer.MaxHeight * scale > screenHeight * 0.6 Then
                    scrollViewer.MaxHeight = screenHeight * 0.6 / scale
                End If
            End If
        End Sub

        Private Sub FocusAndSelectTextSearch()
            Dim searchBox = GetSearchControl()
            If searchBox IsNot Nothing AndAlso searchBox.Visibility = Windows.Visibility.Visible Then
                ' Selecting the existing text lets new typing replace the previous search.
                searchBox.SelectAll()
                searchBox.Focus()
            End If
        End Sub

        Private Sub ClearTextSearchFocus()
            Dim searchBox = GetSearchControl()
            If searchBox IsNot Nothing AndAlso searchBox.Visibility = Windows.Visibility.Visible Then
                ' Disabling the text box for a moment makes it drop keyboard focus; its original
                ' IsEnabled and IsTabStop values are then restored.
                Dim wasEnabled = searchBox.IsEnabled
                Dim wasTabStop = searchBox.IsTabStop
                searchBox.IsEnabled = False
                searchBox.IsTabStop = False
                searchBox.IsEnabled = wasEnabled
                searchBox.IsTabStop = wasTabStop
            End If
        End Sub

        Private Sub VirtualizingStackPanel_PreviewMouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
            ' A click in the list takes focus off the search box, so a later Enter selects the
            ' highlighted procedure instead of staying in the search box.
            ClearTextSearchFocus()
        End Sub

        Private Sub _menuMainItem_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
            ' Alt combinations are swallowed while the search box has focus, so they do not reach
            ' the menu during typing.
            If e.KeyboardDevice.Modifiers = ModifierKeys.Alt Then
                Dim searchBox = GetSearchControl()
                If searchBox IsNot Nothing AndAlso searchBox.IsFocused Then
                    e.Handled = True
                    Return
                End If
            End If
            ' Backspace, letters and digits move focus to the search box, so typing anywhere in
            ' the dropdown edits the search. Enter selects the highlighted procedure unless the
            ' search box has focus, and Down moves from the search box to the first list entry.
            Select Case e.Key
                Case Key.Back
                    Dim searchBox = GetSearchControl()
                    If searchBox IsNot Nothing AndAlso searchBox.IsFocused = False Then
                        searchBox.Focus()
                    End If
                Case Key.Enter
                    Dim searchBox = GetSearchControl()
                    If searchBox Is Nothing OrElse searchBox.IsFocused = False Then
                        SelectProcedureByKeyboard()
                        e.Handled = True
                    End If
                Case Key.Down
                    Dim searchBox = GetSearchControl()
                    If searchBox IsNot Nothing AndAlso searchBox.IsFocused Then
                        FocusFirstProcedureItem()
                        e.Handled = True
                    End If
                Case Else
                    If (e.Key >= Key.A AndAlso e.Key <= Key.Z) OrElse ((e.Key >= Key.D0 AndAlso e.Key <= Key.D9) OrElse (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9)) Then
                        Dim searchBox = GetSearchControl()
                        If searchBox IsNot Nothing AndAlso searchBox.IsFocused = False Then
                            searchBox.Focus()
                        End If
                    End If
            End Select
        End Sub

        Private Sub FocusFirstProcedureItem()
            Dim procedureList = GetProcedureListControl()
            ' The panel is virtualizing, so Children holds only realized items; the first of them
            ' gets focus.
            If procedureList IsNot Nothing AndAlso procedureList.Children IsNot Nothing AndAlso procedureList.Children.Count > 0 Then
                procedureList.Children(0).Focus()
            End If
        End Sub

        ''' <summary>
        ''' Типы, которые не допустимы для выбора мышью в меню процедур
        ''' </summary>
        Private ReadOnly ProhibitedToSelectTypes As Type() = {GetType(AllProceduresIsClosedItem), GetType(SearchEmptyProcedureItem)}

        Private Sub SelectProcedureByKeyboard()

            'Не запускаем выделение процедуры, если в первой позиции нашли тип из списка ProhibitedToSelectTypes
            If State.Procedures.Count > 0 AndAlso ProhibitedToSelectTypes.Contains(State.Procedures(0).GetType()) Then
                Return
            End If

            Dim procedureList = GetProcedureListControl()
            If procedureList Is Nothing OrElse procedureList.Children Is Nothing Then
                Return
            End If

            ' The loop stops at the first highlighted MenuItem bound to a ProcedureItem that is
            ' not current; a highlighted current procedure is passed over.
            For Each row In procedureList.Children
                If TypeOf row Is MenuItem Then
                    Dim menuItem = DirectCast(row, MenuItem)
                    If menuItem.IsHighlighted Then
                        Dim item = TryCast(menuItem.DataContext, ProcedureItem)
                        If item IsNot Nothing AndAlso Not item.IsCurrent Then
                            Dim controller = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                            Dim managerProcedure = ManagerProcedureBO.GetByManProcId(item.Id)
                            ' When no procedure row is found for the id, the switch is made with
                            ' empty ids; either way the dropdown closes.
                            If managerProcedure.ManagerProcedure.Count > 0 Then
                                Dim procedureRow = managerProcedure.ManagerProcedure(0)
                                controller.SwitchManagerProcedure(procedureRow.manager_id, procedureRow.deptor_id, procedureRow.procedure_id)
                                _menuMainItem.IsSubmenuOpen = False
                            Else
                                controller.SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                                _menuMainItem.IsSubmenuOpen = False
                            End If
                            Exit For
                        End If
                    End If
                End If
            Next
        End Sub

        Private Sub btnRegPetition_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            GARTAROBaseController.Instance.DoCommand("OpenDatamartRegPetition")
            SendStatisticToGoogleAnalytics("Зарегистрировать согласие на назначение АУ")
        End Sub


        Private Sub btnOpenConsents_Click(sender As Object, e As System.Windows.RoutedEventArgs)
            GARTAROBaseController.Instance.DoCommand("OpenDatamartConsents")
            SendStatisticToGoogleAnalytics("Согласия на Витрине данных")
        End Sub

        Private Sub SendStatisticToGoogleAnalytics(action As String)
            ' The same text is sent as both the action and the label.
            Analytics.GoogleAnalytics.Instance.SendAction("Модуль назначения", action, action)
        End Sub

        Private Sub VirtualizingStackPanel_RequestBringIntoView(sender As Object, e As Windows.RequestBringIntoViewEventArgs)
            ' Marking the request handled stops the scroll viewer from scrolling a focused or
            ' highlighted list item into view.
            e.Handled = True
        End Sub
    End Class

End Namespace
