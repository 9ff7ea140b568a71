' Handles the main menu's commands. Most public methods check the edition and the user's
' permission, open a modal form or post a message, and then refresh the window or send a usage
' statistic. Nearly all of them read the current manager, procedure, debtor and user from the
' shared GARTAROState, so that state must be set before a command runs. The offline-database
' commands form a cycle. CreateOfflineDatabase stops background exchange and switches to a local
' file. StartSync or RunSync switch back, lower the replica counter and restart exchange.
' RefreshMasterDbState and IsVersionMatch decide whether the main database can be used.
Imports System.Data.OleDb
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Data.SearchObjectsDS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.Resource
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Economic.Subjects
Imports log4net
Imports DM = Interop.Datamart

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

    ''' <summary>
    ''' Shows the edit form for the current manager and returns True only when the user closes it
    ''' with OK. Any other result, such as Cancel or closing the window, gives False.
    ''' </summary>
    Public Function ConfirmProcedureSelection() As Boolean
        Dim repr As New ManagerEditForm(GartaroState.Manager_ID, False)

        If repr.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub OpenProcedureEditor(ByVal tabName As String, ByVal code As String)
        Dim jst As New ManagerProcedureForm(GARTAROState.ManProcId, tabName, code)
        jst.ShowDialog(GARTAROState.MainForm)
    End Sub

    Public Sub OpenMessageEditor(ByVal debtorFieldName As String)
        Dim jst As New DebtorPropertiesForm(GARTAROState.ManProcId, debtorFieldName)
        jst.ShowDialog(GARTAROState.MainForm)
    End Sub

    Public Sub OpenDebtorCard()
        ' Opens the debtor card for the current debtor and procedure; both IDs come from
        ' GARTAROState.
        Dim rep As New Global.C.ArbitrMainForm(GARTAROState.DebtorID, GARTAROState.ManProcId)
        rep.ShowDialog(GARTAROState.MainForm)
    End Sub

    Public Sub OpenSubsidiaryMain()
        ' The bridge object is handed to the subsidiary form. The Using block disposes the form
        ' once its modal dialog closes.
        Dim repr As New SubsidiaryBridge

        Using repr2 As New GARTARO.Data.CS.Subsidiary.Forms.FormSubsidiaryMain(DB.g_Connection,
                                                    GARTAROState.ManProcId,
                                                    repr,
                                                    GARTARO.Data.CS.Subsidiary.SubsidiaryTabs.Main)

            repr2.ShowDialog(GARTAROState.MainForm)
        End Using
    End Sub

    Public Sub OpenProcedureReport()
        ' Only the first ManagerProcedure row is used. Its stored report data and short name go to
        ' the form together with the row itself.
        Dim mprow = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId).ManagerProcedure(0)
        Dim repr As New RegistryReportForm(GARTAROState.ManProcId, mprow.registry_report_data, mprow.p_shortname, mprow)
        repr.ShowDialog(GARTAROState.MainForm)

    End Sub

    Public Sub ManageUsers()
        ' Only the enterprise edition checks the ShowAll user command. A refusal returns before
        ' the refresh at the end of the method.
        If Common.g_IsEnterprise AndAlso
            Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                                  GARTARO.Common.CS.AppCommands.User.ShowAll) Then
            Alert.Warning(GARTAROState.MainForm,
                                  GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
            Return
        End If

        If Common.g_IsEnterprise Or Common.g_IsPro Then
            ' The enterprise edition passes Guid.Empty as the project group, and the pro edition
            ' passes the current manager ID.
            Dim projectGroupId = System.Guid.Empty
            If Not Common.g_IsEnterprise Then
                projectGroupId = GartaroState.Manager_ID
            End If

            Using formUserListEnterprise As New GARTARO.Data.CS.UserPermission.Forms.FormUserListEnterprise(DB.g_Connection,
                                                                                GartaroState.CurrentUser,
                                                                                projectGroupId,
                                                                                Common.g_IsEnterprise)
                Try
                    ' The handler is attached only while the dialog is open. The Finally block
                    ' removes it even if ShowDialog throws, so the form holds no reference to this
                    ' controller after disposal.
                    AddHandler formUserListEnterprise.ChangedUserRoleProjectGroups, AddressOf OnUserRolesChanged
                    formUserListEnterprise.ShowDialog()
                Finally
                    RemoveHandler formUserListEnterprise.ChangedUserRoleProjectGroups, AddressOf OnUserRolesChanged
                End Try
            End Using
        Else

            Dim f As New UserListForm()
            f.ShowDialog(GARTAROState.MainForm)
        End If

        ' Reached on both edition branches once the dialog closes, whatever its result.
        DoCommand("Refresh")
    End Sub

    Private Sub OnUserRolesChanged()
        ' Sends one statistic entry for each role change raised by the enterprise user list.
        SendDatamartStatistic(DM.DMStatisticSections.CBGrUsers)
    End Sub

    Public Sub CreateOfflineDatabase()
        ' A failure while stopping the background exchange is logged and does not stop the offline
        ' database from being created.
        Try
            'Остановим обмен данными между основной и автономной базой
            AutoDataTransferManager.Instance.CancelDataTransfer()

            AutoDataTransferManager.Instance.DisableAutomaticExchange()
        Catch ex As Exception
            _log.Error("Произошла ошибка при завершении фонового обмена данных", ex)
        End Try

        Dim frm = New OfflineModeForm
        ' The folder name contains the current date and time. Colons are replaced by underscores
        ' because Windows does not allow them in folder names, so a time such as 14:05:09 becomes
        ' 14_05_09.
        Dim dirName As String = String.Format("Автономная база {0}", DateTime.Now.ToString.Replace(":", "_"))
        ' The folder goes in a fixed subfolder of the user's Documents folder.
        Dim fullDir As String = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "ПАУ"), dirName)

        ' The folder is created before the dialog opens, so it stays on disk even when the user
        ' cancels.
        If Not IO.Directory.Exists(fullDir) Then
            IO.Directory.CreateDirectory(fullDir)
        End If

        ' The path is read back from this same field after OK, so whatever the form leaves there
        ' becomes the local database path.
        frm._fileStoragePath = IO.Path.Combine(fullDir, "gartaro.mdb")

        ' OK switches to the new local database, refreshes database availability and records the
        ' deployment statistic. Any other result restarts the background exchange stopped above.
        If frm.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
            DB.SetLocalDBPath(frm._fileStoragePath)

            'перепрогоняем основные переменные АМА, чтоб выставились доступности баз
            RefreshAfterDbChange()
            'Ведем статистику о развертывании новой базы
            SendDatamartStatistic(DM.DMStatisticSections.DBRestoration)
        Else

            'Возобновим фоновый обмен данными
            Call AutoDataTransferManager.Instance.ReloadSettings()
        End If

    End Sub

    ''' <summary>
    ''' Re-checks whether the main database is reachable and always refreshes the toolbar's database
    ''' indicators. It warns only when the database is not reachable and returns that reachability.
    ''' </summary>
    Private Function EnsureMainDbConnected() As Boolean
        Dim result As Boolean = RefreshMasterDbState()

        GARTAROState.MainForm._mainToolbar.RefreshAccessDB()

        If Not result Then
            Alert.Warning(GARTAROState.MainForm, "Нет связи с основной базой")
        End If

        Return result
    End Function

    Public Sub ConfirmSync()
        ' AndAlso short-circuits, so the confirmation question is asked only when the main
        ' database is reachable.
        If EnsureMainDbConnected() AndAlso
        Alert.YesNo(GARTAROState.MainForm, "Начать процесс синхронизации сейчас?") Then
            StartSync()
        End If
    End Sub

    Public Sub StartSync()
        ' A main database with no version is treated as damaged, and synchronization stops before
        ' any form opens.
        If IsNothing(GartaroState.DBMasterVersion.Version) Then

            Alert.Warning(GARTAROState.MainForm, "Основная база повреждена")
            Return
        End If

        ' The connected and master versions must be equal; otherwise the sync is refused with a
        ' warning.
        If Not IsVersionMatch() Then

            Alert.Warning(GARTAROState.MainForm, "Версия основной и автономной баз отличаются")
            Return
        End If

        Dim frm As SyncReplicaForm = New SyncReplicaForm()

        ' After a confirmed sync the local path is reset first. RefreshAfterDbChange and
        ' UpdateReplicaCount then run with DB as the reset leaves it, and exchange with the main
        ' database restarts last.
        If frm.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
            DB.ResetLocalDBPath()

            'обновим состояние
            RefreshAfterDbChange()

            'Обновляем данные
            UpdateReplicaCount()

            'Перезапустим обмен с основной базой
            Call AutoDataTransferManager.Instance.ReloadSettings()
        End If
    End Sub

    ''' <summary>
    ''' Maintains the replica counter in ReplicaBase and uses only the first row read. With no row,
    ''' it inserts one with a new GUID and count 0. Otherwise the count drops by one and is clamped
    ''' at zero: 3 becomes 2, while 1 and 0 both become 0. Any failure is rethrown wrapped in a
    ''' BOException.
    ''' </summary>
    Private Sub UpdateReplicaCount()

        Try
            Using oleDbCommand As OleDbCommand = New OleDbCommand("Select replica_id, replicaBase_Count From ReplicaBase",
                                               DB.g_Connection)

            Using reader As OleDbDataReader = oleDbCommand.ExecuteReader()

            If Not reader.Read() Then
                Using insertCmd As OleDbCommand = New OleDbCommand("INSERT INTO ReplicaBase (replica_id, replicaBase_Count) VALUES(?, ?)",
                                                DB.g_Connection)

                ' OleDb parameters are positional, so the Add calls must follow the order of the
                ' question marks in the statement.
                insertCmd.Parameters.Add("", OleDbType.Guid).Value = Guid.NewGuid()

                insertCmd.Parameters.Add("", OleDbType.Integer).Value = 0

                insertCmd.ExecuteNonQuery()
                End Using
            Else
                Using updateCmd As OleDbCommand = New OleDbCommand("UPDATE ReplicaBase SET replicaBase_Count = ? WHERE replica_id = ?",
                                                DB.g_Connection)

                Dim num As Integer = (CInt(reader.Item("replicaBase_Count")) - 1)

                ' Clamping keeps a count that is already 0 from going negative.
                If num <= 0 Then
                    updateCmd.Parameters.Add("", OleDbType.Integer).Value = 0
                Else
                    updateCmd.Parameters.Add("", OleDbType.Integer).Value = num
                End If
                ' The ID is added after the count because the WHERE placeholder comes second in
                ' the UPDATE statement.
                updateCmd.Parameters.Add("", OleDbType.Guid).Value = CType(reader.Item("replica_id"), Guid)

                updateCmd.ExecuteNonQuery()
                End Using
            End If
            End Using
            End Using
        Catch ex As Exception
            Throw New BOException("Ошибка при обновлении числа автономных баз", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike StartSync, this path asks for confirmation through ConfirmAcceptDialog. On a version
    ''' mismatch it restarts the main form instead of refusing.
    ''' </summary>
    Public Sub RunSync()
        If EnsureMainDbConnected() Then
            If IsNothing(GartaroState.DBMasterVersion.Version) Then

                Alert.Warning(GARTAROState.MainForm, "Основная база повреждена")
                Return
            End If

            Dim frm As New ConfirmAcceptDialog(GARTAROState.MainForm)

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The version comparison is taken before ResetLocalDBPath, so it reflects the
                ' versions as they stood before the database path changed.
                Dim canVersionsUpdated As Boolean = IsVersionMatch()

                DB.ResetLocalDBPath()

                ' On a mismatch, all section windows close and the main form restarts. The counter
                ' update and exchange restart are skipped.
                If Not canVersionsUpdated Then

                    Alert.Warning(GARTAROState.MainForm, "Версия основной и автономной баз отличаются. Необходимо перезапустить программу.")

                    SectionNavigator.Instance.CloseWindows()

                    Me.RestartMainForm()

                    Exit Sub
                Else
                    RefreshAfterDbChange()

                    'Обновляем данные
                    UpdateReplicaCount()

                    'Перезапустим обмен с основной базой
                    Call AutoDataTransferManager.Instance.ReloadSettings()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' RefreshMasterDbState sets CanMasterBaseUpdate from the change in availability, but this
    ''' method clears it right afterwards. After a database switch the flag is therefore always
    ''' False.
    ''' </summary>
    Private Sub RefreshAfterDbChange()
        RefreshMasterDbState()
        GARTAROState.CanMasterBaseUpdate = False
        'Обновим состояние
        GARTAROState.MainForm.RefreshViewBackup()
    End Sub

    ''' <summary>
    ''' Re-reads main database availability through Settings.Instance.ExistsDB and stores it in
    ''' GARTAROState. CanMasterBaseUpdate becomes True only when availability changed since the last
    ''' check: False to True or True to False gives True, and an unchanged state gives False.
    ''' Locking on Me serializes this with IsVersionMatch.
    ''' </summary>
    Public Function RefreshMasterDbState() As Boolean
        SyncLock Me
            Dim state = GARTAROState.IsAccessMasterDB

            GARTAROState.IsAccessMasterDB = Settings.Instance.ExistsDB()

            GARTAROState.CanMasterBaseUpdate = Not state = GARTAROState.IsAccessMasterDB

            Return GARTAROState.IsAccessMasterDB
        End SyncLock
    End Function

    Public Function IsVersionMatch() As Boolean
        SyncLock Me
            ' Compares the connected and master version values from GARTAROState. StartSync and
            ' RunSync both rely on this equality.
            Return (GartaroState.ConnectedDBVersion.Version = GartaroState.DBMasterVersion.Version)
        End SyncLock
    End Function

    Public Sub AddBackupReminder()
        ' Any exception from the backup reminder is logged and not rethrown, so it never reaches
        ' the caller.
        Try
            BackupReminderTask.CheckBackupReminder()
        Catch ex As Exception
            _log.Error("Не удалось добавить или обновить напоминание о том, что требуется сделать бэкап базы данных", ex)
        End Try
    End Sub


    Public Sub AddSupportReminder()
        ' Follows the same pattern as the backup reminder: exceptions are logged and swallowed.
        Try
            SupportReminder.AddOrUpdateExpiredSupportRemind()
        Catch ex As Exception
            _log.Error("Не удалось добавить или обновить напоминание о том, что требуется продлить тех. поддержку", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both menu variants go through OpenMenu and differ only in the flag passed to the manager
    ''' list form.
    ''' </summary>
    Public Sub OpenMenuDefault()
        OpenMenu(False)
    End Sub

    Public Sub OpenMenuArbitr()
        OpenMenu(True)
    End Sub

    Public Sub OpenVerdictPage()
        ' Opens the court act page only when a procedure row exists; with no row, nothing happens.
        Dim ds = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)

        If (ds.ManagerProcedure.Count > 0) Then
            Arbitr.OpenPageOfActOnArbitr(ds.ManagerProcedure(0).verdict_def_id)
        End If
    End Sub

    Public Sub OpenProcedureForm()
        Dim f As New CourtDocumentsForm(GARTAROState.ManProcId, GartaroState.Manager_ID)
        f.ShowDialog()
        ' The refresh runs after the form closes, however it was closed.
        DoCommand("Refresh")
    End Sub

    Public Sub OpenCreditorsList()
        Dim frm As New AgreementSigning.AgreementSigningForm(GartaroState.Manager_ID)
        frm.ShowDialog()
    End Sub

    Public Sub OpenSettingsMenu()
        Dim frm As New ManagerListForm(False)
        frm.ShowDialog(GARTAROState.MainForm)

        ' This is the same form as OpenMenu with the flag False. The manager selection is reloaded
        ' after it closes, whatever the dialog result.
        ReloadManagerSelection()
    End Sub

    Public Sub OpenMenu(ByVal isArbitrMenu As Boolean)
        Dim frm As New ManagerListForm(isArbitrMenu)
        frm.ShowDialog(GARTAROState.MainForm)

        ReloadManagerSelection()
    End Sub

    Public Sub ShowUserProfile()
        ' The enterprise edition hands the profile to the permission controller. Other editions
        ' open the local profile form for the current user's ID.
        If Common.g_IsEnterprise Then
            Dim controller As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)

            controller.ShowUserProfile(GartaroState.CurrentUser)
        Else
            Dim userProfile As New UserProfileForm(GartaroState.CurrentUser.Id, True)

            userProfile.ShowDialog(GARTAROState.MainForm)
        End If
    End Sub

    Public Sub OpenReportSelection()
        Dim f As New OptionsForm()
        Dim result = f.ShowDialog(GARTAROState.MainForm)

        ' Only OK refreshes the window and rebuilds the business menu.
        If (result = Windows.Forms.DialogResult.OK) Then
            DoCommand("Refresh")
            GARTAROState.MainForm.InitBusinessMenu()
        End If
    End Sub

    Public Sub OpenReportsForm()
        Dim jst As New LookupsForm()
        jst.ShowDialog(GARTAROState.MainForm)
    End Sub

    Public Sub ExportContacts()
        Dim mes = New ContactExport.Home()

        ' Every contact is loaded with an empty filter. A contact whose type matches the person
        ' type GUID becomes a Person item, and every other type becomes an Organization. The list
        ' is built before the save dialog, so it is built even if the user cancels.
        For Each item In ContactBO.GetAll("").Contact
            If item.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                Dim newPerson = New ContactExport.Person(item)
                mes.EconomicItems.Add(newPerson)
            Else
                Dim newOrganization = New ContactExport.Organization(item)
                mes.EconomicItems.Add(newOrganization)
            End If
        Next

        Dim saveDialog As SaveFileDialog = WinFormsHelpers.CreateExportDialog("Экспорт данных по контрагентам")

        If saveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                ' The cursor is restored in Finally even if the export throws. The statistic is
                ' sent only after the export returns without error.
                GARTAROState.MainForm.Cursor = Cursors.WaitCursor
                Dim exp = New GALRIRIX.Economic.Subjects.ExporterToXMLFile(mes, saveDialog.FileName)
                exp.[Do]()

                SendDatamartStatistic(DM.DMStatisticSections.DownDataContact)
            Finally
                GARTAROState.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>The estate and the debts of the chosen procedure written to the auction file.</summary>
    Public Sub ExportToAuction()
        ' All three IDs come from GARTAROState, and the form is disposed when the Using block
        ' ends.
        Using form As New FormExportToAuction(GartaroState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ProcedureID)
            form.ShowDialog(GARTAROState.MainForm)
        End Using
    End Sub

    ''' <summary>The manager's report of the chosen procedure: his document packed with the procedure's data into the report file.</summary>
    Public Sub PrepareReport()
        ' Two dialogs run in turn: first the source Word or RTF document, then the target zpc
        ' file. Cancelling either returns without exporting.
        Using open As New OpenFileDialog With {.Title = "Отчёт арбитражного управляющего", .Filter = "Документ Word (*.doc;*.rtf)|*.doc;*.rtf|Все файлы (*.*)|*.*"}
            If open.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
            Using save As New SaveFileDialog With {.Title = "Сохранение отчёта", .Filter = "Zpc files (*.zpc)|*.zpc", .DefaultExt = "zpc", .RestoreDirectory = True}
                If save.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
                PrepareReport(GARTAROState.ManProcId, open.FileName, save.FileName)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' ExportReport takes the output file first and the source document second, the reverse of this
    ''' method's parameter order.
    ''' </summary>
    Public Shared Sub PrepareReport(ByVal manProcId As Guid, ByVal reportFile As String, ByVal fileName As String)
        Call New DeptorExporter(manProcId).ExportReport(fileName, reportFile)
    End Sub

    ''' <summary>The sales of the auction file read back into the estate and the debts.</summary>
    Public Sub ImportFromAuction()
        Using form As New FormImportFromAuction()
            form.ShowDialog(GARTAROState.MainForm)
        End Using
    End Sub

    Public Sub ExportProcedure()
        ' In the enterprise edition the user needs the employer Create command within the current
        ' project group. The same check opens each of the message methods that follow.
        If Common.g_IsEnterprise AndAlso
            Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                                  GARTAROState.ProjectGroup,
                                                                                  GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Only the warning state shows a message, and the export continues after it. Other states
        ' pass through silently.
        Select Case LicenseChecker.GetProcedureState(GARTAROState.ManProcId)
            Case ValidationState.WarningState
                Alert.Warning(GARTAROState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
        End Select


        ' The procedure is looked up by debtor and procedure IDs. With no matching row, nothing is
        ' exported and no message appears.
        Dim t_man As ManagerProcedureDS = ManagerProcedureBO.GetByDeptorProcId(GARTAROState.DebtorID, GARTAROState.ProcedureID)

        If t_man.ManagerProcedure.Count > 0 Then
            Dim form = New FormExportProcedure(
                DeptorBO.GetDeptorName(GARTAROState.DebtorID, Nothing, Nothing), t_man.ManagerProcedure(0).p_shortname,
                t_man.ManagerProcedure(0).manproc_id,
                GARTAROState.DebtorID, t_man.ManagerProcedure(0).manager_id, GARTAROState.ProcedureID, GartaroState.DBMasterVersion.Version.ToString())

            form.ShowDialog()
        End If
    End Sub

    Public Sub OpenEfirAccount()
        ' Both checks apply only to the enterprise edition: the permission, and a non-empty
        ' manager ID. Other editions go straight to authorization even with an empty manager ID.
        If Common.g_IsEnterprise Then
            If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                             GARTAROState.ProjectGroup,
                                                                             GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

            If GartaroState.Manager_ID = System.Guid.Empty Then
                Alert.Info(Nothing, "Для работы с личным кабинетом ЕФРСБ необходимо зарегистрировать процедуру")

                Return
            End If
        End If

        Efir.EfirAuth(GartaroState.Manager_ID)
    End Sub

    Public Sub SendAssemblyMessage()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' A builder debtor selects the restructuring meeting type, and any other debtor selects
        ' the bankruptcy type. IIf evaluates both branches, which here are plain enum constants.
        Dim assRow As AssemblyDS.AssemblyRow = AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, IIf(DeptorBO.IsBuilder(GARTAROState.DebtorID, Nothing), AssemblyType.Restruct, AssemblyType.Bankrupt))

        If assRow Is Nothing Then
            Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании кредиторов")
        Else
            Dim assAdapter = New AssemblyAdapter(GARTAROState.ManProcId, assRow.assembly_date, assRow.type)

            Efir.AssemblyMessage(assAdapter,
                                                 GartaroState.Manager_ID,
                                                 GARTAROState.ProcedureID,
                                                 GARTAROState.DebtorID,
                                                 GARTAROState.MainForm,
                                                 Nothing)

            ' The statistic is sent only on the branch where a current meeting exists, after the
            ' message call returns.
            SendDatamartStatistic(CType(26, DM.DMStatisticSections))
        End If
    End Sub

    Public Sub SendFedresursMessage(ByVal analyticsLabel As String)
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' The dataset loaded here is passed to the prepare form, and the same dataset later
        ' receives the JSON.
        Dim ds = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)

        Dim bridge = New PropsBridge()
        Dim messageController = New GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare(ds, bridge)
        Dim result = messageController.ShowDialog(GARTAROState.MainForm)

        If (result = System.Windows.Forms.DialogResult.OK) Then
            ' The single MessageData is wrapped in a one-element list before serialization, so the
            ' stored JSON is an array.
            Dim messagesJson = Newtonsoft.Json.JsonConvert.SerializeObject(New List(Of GARTARO.Data.CS.FedresursMessages.Model.MessageData) From
                    {
                        messageController.MessageData
                    })

            'Сохраняем json
            ds.ManagerProcedure(0).fedresurs_message_json = messagesJson
            ' The JSON is saved before posting, so it is already stored when PostFedresursMessage
            ' runs.
            ManagerProcedureBO.Update(ds, Nothing)

            Efir.PostFedresursMessage(GARTAROState.ManProcId, messageController.MessageData.Message.EditedText, Nothing)
            SendDatamartStatistic(CType(26, DM.DMStatisticSections))
            ' The introduction action is sent only after a confirmed post, using the caller's analyticsLabel
            ' value unchanged.
            SendProcedureIntroductionAction(analyticsLabel, GARTAROState.ProcedureID)
        End If
    End Sub

    Public Sub SendEfirMessage()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Posts directly with no local data checks, and the statistic follows the call.
        Efir.PostEfirMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)
        SendDatamartStatistic(CType(26, DM.DMStatisticSections))
    End Sub

    Public Sub SendTradeMessage()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Efir.PostTradeMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, "")

        SendDatamartStatistic(CType(26, DM.DMStatisticSections))
    End Sub

    Public Sub CreateNewDebtor()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Efir.CreateNewDeptor(GartaroState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ProcedureID)
    End Sub

    Public Sub ShowMessageHint()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Only shows a hint pointing to the creditor register section; no data is read or changed.
        Alert.Info(Nothing, "Сообщение можно подать из раздела реестр кредиторов")

    End Sub

    Public Sub SendAssemblyResult()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim assRow As AssemblyDS.AssemblyRow = AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, IIf(DeptorBO.IsBuilder(GARTAROState.DebtorID, Nothing), AssemblyType.Restruct, AssemblyType.Bankrupt))

        If assRow IsNot Nothing Then
            Dim adapter = New AssemblyAdapter(GARTAROState.ManProcId, assRow.assembly_date, assRow.type)

            ' And evaluates both properties. The message goes ahead only when the meeting is Done
            ' or Incomplete; a meeting in any other status stops here with a hint.
            If Not adapter.Done And Not adapter.Incomplete Then
                Alert.Info(GARTAROState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc ""Проведено"" или ""Не состоялось""")
                Return
            End If

            Efir.AssemlbyResultMessage(adapter,
                                                 GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)

            SendDatamartStatistic(CType(26, DM.DMStatisticSections))
        Else
            Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании кредиторов")
        End If
    End Sub

    Public Sub SendCommitteeResult()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Committee meetings are looked up by their own type, whatever kind of debtor this is.
        Dim assRow = AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, AssemblyType.Comittee)

        If assRow IsNot Nothing Then
            Dim adapter = New AssemblyAdapter(GARTAROState.ManProcId, assRow.assembly_date, assRow.type)

            If Not adapter.Done And Not adapter.Incomplete Then
                Alert.Info(GARTAROState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее заседание комитета кредиторов имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                Efir.CommAssemblyResultMessage(adapter,
                                                 GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
            End If
        Else
            Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем заседании комитета кредиторов")
        End If

        ' Unlike the other senders, this statistic is sent on every path after the permission
        ' check. That includes the cases where no committee meeting is recorded or its status
        ' blocks the message.
        SendDatamartStatistic(CType(26, DM.DMStatisticSections))
    End Sub

    Public Sub SendCommitteeMessage()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                                                      GARTAROState.ProjectGroup,
                                                                      GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim assRow = AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, AssemblyType.Comittee)

        If assRow Is Nothing Then
            Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем заседании комитета кредиторов")
        Else
            Dim assAdapter = New AssemblyAdapter(GARTAROState.ManProcId, assRow.assembly_date, assRow.type)

            Efir.CommAssemblyMessage(assAdapter,
                                                     GartaroState.Manager_ID,
                                                     GARTAROState.ProcedureID,
                                                     GARTAROState.DebtorID,
                                                     GARTAROState.MainForm,
                                                     Nothing)

            SendDatamartStatistic(CType(26, DM.DMStatisticSections))
        End If
    End Sub

    Public Sub SendWorkerAssemblyMessage()
        If Common.g_IsEnterprise AndAlso
        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser,
                                           GARTAROState.ProjectGroup,
                                           GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Worker meetings are looked up by their own type, regardless of whether the debtor is a
        ' builder.
        Dim assRow = AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, AssemblyType.Worker)

        If assRow Is Nothing Then
            Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании работников")
        Else
            Dim assAdapter = New AssemblyAdapter(GARTAROState.ManProcId, assRow.assembly_date, assRow.type)
            Efir.WorkerAssemblyMessage(assAdapter,
                                       GartaroState.Manager_ID,
                                       GARTAROState.ProcedureID,
                                       GARTAROState.DebtorID,
                                       GARTAROState.MainForm)
            SendDatamartStatistic(CType(26, DM.DMStatisticSections))
        End If
    End Sub

End Class
End Namespace
