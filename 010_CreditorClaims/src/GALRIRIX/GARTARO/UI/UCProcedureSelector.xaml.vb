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

        Public State As UCProcedureSelectorState
        Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCProcedureSelector))
        ''' <summary>
        ''' The first Refresh never auto-opens the registration form; only later ones can.
        ''' </summary>
        Private RefreshCount As Integer = 0
        ''' <summary>
        ''' Cleared once the form has been auto-opened, so that happens at most once for this
        ''' control.
        ''' </summary>
        Private AutoOpenRegisterForm As Boolean = True

        Public Sub New()
            InitializeComponent()
        End Sub

        Public Sub Init()
            State = New UCProcedureSelectorState
            Me.DataContext = State
        End Sub

        ''' <summary>
        ''' Before Init, State is Nothing and a call only increments the counter.
        ''' </summary>
        Public Sub Refresh()
            RefreshCount += 1
            If State IsNot Nothing Then
                State.Refresh()

                If RefreshCount > 1 And AutoOpenRegisterForm Then InitRegisterFormIfEmptyProcedureList()
            End If
        End Sub

        Private Sub InitRegisterFormIfEmptyProcedureList()
            ' Auto-opens only while the current item is the CreateProcedureItem and at least one
            ' manager exists.
            If TypeOf State.CurrentProcedure Is CreateProcedureItem And ManagerBO.GetAll(Nothing).Manager.Count > 0 Then
                AutoOpenRegisterForm = False
                Dim selectedManagerId As Guid = GartaroState.Manager_ID
                RegisterNewProcedure(selectedManagerId)
            End If
        End Sub

        Private Sub NewProc_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            Dim managerId As Guid

#Region "Проверка прав на создание процедуры `Manager_Procedure`"
            ' In enterprise mode the manager is left empty here and RegisterNewProcedure takes it
            ' from the current procedure; the permission check must pass first.
            If Common.Common.g_IsEnterprise Then
                managerId = Guid.Empty
                If PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser2, Global.GARTARO.Common.CS.AppCommands.ManagerProcedure.Create) = False Then
                    Common.Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel)
                    on_type.Handled = True
                    Return
                End If
            Else
#End Region 'Проверка прав на создание процедуры `Manager_Procedure`
                managerId = GartaroState.Manager_ID
            End If

            RegisterNewProcedure(managerId)
            on_type.Handled = True
        End Sub

        ''' <summary>
        ''' Checks run in order: the local database mode blocks registration, then at least one
        ''' manager must exist. The early returns skip the list refresh at the end.
        ''' </summary>
        Private Sub RegisterNewProcedure(managerId As Guid)
            'Не дать создать процедуру в автономном режиме - PHOENIX-175
            If Common.Settings.Instance.IsLocalDB Then
                Common.Alert.Warning(Nothing, "Регистрация процедуры недоступна в автономном режиме. Для регистрации процедуры перейдите в основной режим.")
                Return
            End If

            If ManagerBO.GetAll(Nothing).Manager.Count = 0 Then
                Common.Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
                Return
            Else
                ' An empty manager id is replaced by the current procedure's manager when that one
                ' is set.
                If managerId = Guid.Empty AndAlso GartaroState.CurrentUser2.ManagerId <> Guid.Empty Then managerId = GartaroState.CurrentUser2.ManagerId

                Dim pm As New ProcedureRegistrar(managerId, GartaroState.CurrentUser2.Id)
                Dim tatx As TempRecordsContainer = pm.RunRegistration()
                ' Three outcomes: finished, fall back to the old form, or neither, in which case
                ' only the list is refreshed.
                If tatx.IsRegisterFinished Then
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).OpenActionSection()
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")

                    Dim dp As DeptorDS = DeptorBO.GetById(tatx.DebtorId)
                    Dim wfa As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(tatx.ManProcId)

                    Dim jsq As New ProcedureFinishForm(dp.Deptor(0).name, wfa.ManagerProcedure(0).manproc_id, wfa.ManagerProcedure(0).procedure_id)
                    jsq.ShowDialog()
                    ' Both branches switch to the new procedure; only OK runs the pending action
                    ' chosen in the finish form.
                    If jsq.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(wfa.ManagerProcedure(0).manproc_id)
                    Else
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchToProcedure(wfa.ManagerProcedure(0).manproc_id)

                        Select Case jsq.PendingAction
                            Case "ShowDebtorProperty"
                                Dim ft As New DebtorPropertiesForm(wfa.ManagerProcedure(0).manproc_id)
                                ft.ShowDialog()
                            Case "ShowPacketGenerate"
                                Dim k As String() = Nothing
                                Dim ePresent As New PacketRequestForm(wfa.ManagerProcedure(0).manproc_id, PartyRole.Debtor, Nothing)
                                Dim pkvf = TryCast(GARTAROBaseController.Instance.View, System.Windows.Forms.Form)
                                If ePresent.ShowDialog(pkvf) = Windows.Forms.DialogResult.OK Then
                                    k = ePresent.ExtraFileNames
                                    ' The returned names are matched against the grid's "_mail_no"
                                    ' cells in SelectMailOut.
                                    If k IsNot Nothing AndAlso k.Length > 0 Then
                                        SelectMailOut(k)
                                    End If
                                End If
                            Case "ShowProcedureProperty"
                                Dim ows As New ManagerProcedureForm(wfa.ManagerProcedure(0).manproc_id)
                                ows.ShowDialog()
                            Case "PrepareFedresursMessage"
                                Dim mc = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                                mc.SendFedresursMessage("Завершение регистрации процедуры")
                                mc.SendDatamartStatistic(DMStatisticSections.dsPetitionEnoughForReg)
                        End Select
                    End If
                ElseIf tatx.IsUseOldForm Then
                    Dim drd As New ManagerProcedureForm(GartaroState.Manager_ID, Guid.Empty, Guid.Empty)
                    drd.ShowDialog()
                End If
            End If
            DirectCast(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")
        End Sub

        ''' <summary>
        ''' Replaces the grid selection with the first row whose "_mail_no" text equals each given
        ''' value; values with no row are skipped.
        ''' </summary>
        Private Sub SelectMailOut(m_actions As Object())
            Dim caj = DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ContentView.ContentViewState.GridControl.Grid
            caj.SelectedRows.Clear()

            For Each _ative In m_actions
                Dim hwp As String = CStr(_ative)
                Dim lgf = caj.DataRows.Cast(Of Xceed.Grid.DataRow).FirstOrDefault(Function(et_ArbitrMenu) DirectCast(et_ArbitrMenu, Xceed.Grid.CellRow).Cells("_mail_no").Value.ToString = hwp)
                If lgf IsNot Nothing Then
                    caj.SelectedRows.Add(lgf)
                End If
            Next
        End Sub

        Private Sub ShowClosed_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            ' The setting is flipped first because InitProcedures reloads the list according to
            ' it.
            Common.Settings.Instance.AManagerProcedureShowClosed = Not Common.Settings.Instance.AManagerProcedureShowClosed
            State.InitProcedures()
            on_type.Handled = True
        End Sub

        Private Sub svContent_ScrollChanged(ableProjectGroup As Object, on_type As System.Windows.Controls.ScrollChangedEventArgs)
            Dim ovw = CType(ableProjectGroup, ScrollViewer)
            ' The search box is shown only while the list's vertical scrollbar is visible.
            State.UpdateSearchVisible(ovw.ComputedVerticalScrollBarVisibility = Windows.Visibility.Visible)
        End Sub

        Private Sub Print_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            Dim controller = DirectCast(GARTAROBaseController.Instance, MainMenuController)
            ' The report takes the procedures' own rows (with the procedure's name and dates), not the list's view rows.
            Reports.BO.ReportBO.PrintManagerProcedureList(controller.GARTAROState.MainForm._mainToolbar.ProceduresList.Where(Function(row) row IsNot Nothing).
                Select(Function(row) ManagerProcedureBO.GetByManProcId(row.manproc_id).ManagerProcedure(0)).ToList())
            Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
            controller.SendDatamartStatistic(DMStatisticSections.dsProcListPrintedToExcel)
        End Sub

        Private Sub PrintDebtor_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            ' The debtor list follows the same show-closed setting as the procedure list.
            If Common.Settings.Instance.AManagerProcedureShowClosed Then
                Reports.BO.ReportBO.PrintDeptorList(DeptorBO.GetAll(True, Nothing))
            Else
                Reports.BO.ReportBO.PrintDeptorList(DeptorBO.GetOpened())
            End If
        End Sub

        Public Sub ToggleProceduresMenu()
            _menuProcs.Focus()
            _menuMainItem.Focus()
            _menuMainItem.IsSubmenuOpen = Not _menuMainItem.IsSubmenuOpen
        End Sub

        ''' <summary>
        ''' Поиск поля поиска в процедурах
        ''' </summary>
        Private Function GetSearchControl() As TextBox
            ' The search box lives in the menu item's template, so it is found only after the
            ' template has been applied; otherwise Nothing is returned.
            Dim vjd As Object = _menuMainItem.Template.FindName("txtSearch", _menuMainItem)

            If vjd IsNot Nothing Then
                Return TryCast(vjd, UCProcMenuSearch).txtSearch
            End If
            Return Nothing

        End Function

        Private Function GetProcedureListControl() As System.Windows.Controls.VirtualizingStackPanel
            Return TryCast(_menuMainItem.Template.FindName("ProcedureList", _menuMainItem), System.Windows.Controls.VirtualizingStackPanel)
        End Function

        Private Sub ProceduresPopup_Opened(ableProjectGroup As Object, on_type As EventArgs)
            SetProcedureListHeightByScale()
            FocusAndSelectTextSearch()
        End Sub

        ''' <summary>
        ''' Caps the list at 60% of the height of the screen under the cursor. Screen bounds are
        ''' device pixels and MaxHeight is in WPF units, so the cap is divided by the scale M11.
        ''' Example: a 1080 px screen at 150% gives 648 px, a MaxHeight of 432. The height is only
        ''' ever lowered.
        ''' </summary>
        Private Sub SetProcedureListHeightByScale()
            Dim kew As Integer = System.Windows.Forms.Screen.FromPoint(System.Windows.Forms.Cursor.Position).Bounds.Height
            Dim fna As System.Windows.PresentationSource = System.Windows.PresentationSource.FromVisual(Me)
            Dim vmm As Double, ihg As ScrollViewer

            If fna IsNot Nothing Then
                vmm = fna.CompositionTarget.TransformToDevice.M11
                ihg = TryCast(_menuMainItem.Template.FindName("svContent", _menuMainItem), ScrollViewer)
                If ihg IsNot Nothing AndAlso ihg.MaxHeight * vmm > kew * 0.6 Then
                    ihg.MaxHeight = kew * 0.6 / vmm
                End If
            End If
        End Sub

        Private Sub FocusAndSelectTextSearch()
            Dim rhj = GetSearchControl()
            If rhj IsNot Nothing AndAlso rhj.Visibility = Windows.Visibility.Visible Then
                ' Selecting everything makes new typing replace the previous query.
                rhj.SelectAll()
                rhj.Focus()
            End If
        End Sub

        Private Sub ClearTextSearchFocus()
            Dim dto = GetSearchControl()
            If dto IsNot Nothing AndAlso dto.Visibility = Windows.Visibility.Visible Then
                ' Briefly disabling the box drops its keyboard focus; both original settings are
                ' restored afterwards, so after a click in the list the keys go to the menu items.
                Dim nhp = dto.IsEnabled
                Dim ae = dto.IsTabStop
                dto.IsEnabled = False
                dto.IsTabStop = False
                dto.IsEnabled = nhp
                dto.IsTabStop = ae
            End If
        End Sub

        Private Sub VirtualizingStackPanel_PreviewMouseUp(ableProjectGroup As Object, on_type As System.Windows.Input.MouseButtonEventArgs)
            ClearTextSearchFocus()
        End Sub

        Private Sub _menuMainItem_PreviewKeyDown(ableProjectGroup As Object, on_type As System.Windows.Input.KeyEventArgs)
            ' Alt combinations are swallowed while the search box has focus.
            If on_type.KeyboardDevice.Modifiers = ModifierKeys.Alt Then
                Dim nsw = GetSearchControl()
                If nsw IsNot Nothing AndAlso nsw.IsFocused Then
                    on_type.Handled = True
                    Return
                End If
            End If
            Select Case on_type.Key
                Case Key.Back
                    Dim xhe = GetSearchControl()
                    If xhe IsNot Nothing AndAlso xhe.IsFocused = False Then
                        xhe.Focus()
                    End If
                Case Key.Enter
                    Dim mvb = GetSearchControl()
                    ' Enter in the search box is left to it; elsewhere Enter selects the
                    ' highlighted procedure.
                    If mvb Is Nothing OrElse mvb.IsFocused = False Then
                        SelectProcedureByKeyboard()
                        on_type.Handled = True
                    End If
                Case Key.Down
                    Dim xes = GetSearchControl()
                    ' Down from the search box moves focus into the list.
                    If xes IsNot Nothing AndAlso xes.IsFocused Then
                        FocusFirstProcedureItem()
                        on_type.Handled = True
                    End If
                Case Else
                    ' Letters and digits, on the main row or the numpad, move focus to the search
                    ' box, so typing anywhere in the menu starts a search.
                    If (on_type.Key >= Key.A AndAlso on_type.Key <= Key.Z) OrElse ((on_type.Key >= Key.D0 AndAlso on_type.Key <= Key.D9) OrElse (on_type.Key >= Key.NumPad0 AndAlso on_type.Key <= Key.NumPad9)) Then
                        Dim awn = GetSearchControl()
                        If awn IsNot Nothing AndAlso awn.IsFocused = False Then
                            awn.Focus()
                        End If
                    End If
            End Select
        End Sub

        Private Sub FocusFirstProcedureItem()
            Dim cycu = GetProcedureListControl()
            If cycu IsNot Nothing AndAlso cycu.Children IsNot Nothing AndAlso cycu.Children.Count > 0 Then
                cycu.Children(0).Focus()
            End If
        End Sub

        ''' <summary>
        ''' Типы, которые не допустимы для выбора мышью в меню процедур
        ''' </summary>
        Private ReadOnly ProhibitedToSelectTypes As Type() = {GetType(AllProceduresIsClosedItem), GetType(SearchEmptyProcedureItem)}

        ''' <summary>
        ''' Only the highlighted MenuItem counts, and the current procedure is ignored. The first
        ''' match ends the loop.
        ''' </summary>
        Private Sub SelectProcedureByKeyboard()

            'Не запускаем выделение процедуры, если в первой позиции нашли тип из списка ProhibitedToSelectTypes
            If State.Procedures.Count > 0 AndAlso ProhibitedToSelectTypes.Contains(State.Procedures(0).GetType()) Then
                Return
            End If

            Dim mrx = GetProcedureListControl()
            If mrx Is Nothing OrElse mrx.Children Is Nothing Then
                Return
            End If

            For Each row In mrx.Children
                If TypeOf row Is MenuItem Then
                    Dim cbf = DirectCast(row, MenuItem)
                    If cbf.IsHighlighted Then
                        Dim nzr = TryCast(cbf.DataContext, ProcedureItem)
                        If nzr IsNot Nothing AndAlso Not nzr.IsCurrent Then
                            Dim yke = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                            Dim tnu = ManagerProcedureBO.GetByManProcId(nzr.Id)
                            If tnu.ManagerProcedure.Count > 0 Then
                                Dim iin = tnu.ManagerProcedure(0)
                                yke.SwitchManagerProcedure(iin.manager_id, iin.deptor_id, iin.procedure_id)
                                _menuMainItem.IsSubmenuOpen = False
                            Else
                                ' With no record for the item, the switch goes to empty ids.
                                yke.SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                                _menuMainItem.IsSubmenuOpen = False
                            End If
                            Exit For
                        End If
                    End If
                End If
            Next
        End Sub

        Private Sub btnRegPetition_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            GARTAROBaseController.Instance.DoCommand("OpenDatamartRegPetition")
            SendStatisticToGoogleAnalytics("Зарегистрировать согласие на назначение АУ")
        End Sub


        Private Sub btnOpenConsents_Click(ableProjectGroup As Object, on_type As System.Windows.RoutedEventArgs)
            GARTAROBaseController.Instance.DoCommand("OpenDatamartConsents")
            SendStatisticToGoogleAnalytics("Согласия на Витрине данных")
        End Sub

        Private Sub SendStatisticToGoogleAnalytics(vel As String)
            ' The same text is sent as both action and label under a fixed category.
            Analytics.GoogleAnalytics.Instance.SendAction("Модуль назначения", vel, vel)
        End Sub

        Private Sub VirtualizingStackPanel_RequestBringIntoView(ableProjectGroup As Object, on_type As Windows.RequestBringIntoViewEventArgs)
            ' Handling this stops the scroll viewer from jumping to items as they get focus.
            on_type.Handled = True
        End Sub
    End Class

End Namespace
