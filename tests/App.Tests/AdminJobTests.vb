Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.ServiceAdmin
Imports Npgsql

' The settings window's commands as AdminForm hands them to AdminController (the form itself
' holds WPF), the licence manager in the start's modes and the main window's workplace transfer.
Public Class AdminJobTests
    Implements IClassFixture(Of DatabaseFixture)

    ' The settings window: a plain form standing for AdminForm as the controller's view.
    Private Class AdminView
        Inherits Form
        Implements GALRIRIX.Common.UI.Base.IView
        Public Property Controller As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
        Public Property State As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
    End Class

    Private ReadOnly _controller As AdminController

    Public Sub New(ByVal fixture As DatabaseFixture)
        _controller = New AdminController(New AdminView())
    End Sub

    ' Each tick, every open form that the answer lets go is closed
    ' (also when idle: a window opened inside another timer's tick may hold the timers back).
    Private Shared Sub Answering(ByVal work As System.Action, ByVal answer As Func(Of Form, Boolean))
        Dim last = Date.MinValue
        Dim handle As EventHandler = Sub()
                                         If Date.Now < last.AddMilliseconds(250) Then Return
                                         last = Date.Now
                                         Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) If answer(f) Then f.Close())
                                     End Sub
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, handle
            AddHandler Application.Idle, handle
            closer.Start()
            Try
                work()
            Finally
                RemoveHandler Application.Idle, handle
            End Try
        End Using
    End Sub

    ' The texts a window shows (a message box keeps its text in a field).
    Friend Shared Function Shown(ByVal f As Form) As String
        Return String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                           Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(f)))
    End Function

    ' Application.Exit leaves its quit for a later message loop, and more than one may be left:
    ' windows that close themselves take the quits left on this thread, until one closes by its own
    ' hand, none being left.
    Private Shared Sub AbsorbExit()
        Dim closedItself As Boolean
        Do
            closedItself = False
            Using absorb As New Form With {.ShowInTaskbar = False}
                AddHandler absorb.Shown, Sub() absorb.BeginInvoke(New System.Action(Sub()
                                                                                       If absorb.IsDisposed Then Return
                                                                                       closedItself = True
                                                                                       absorb.Close()
                                                                                   End Sub))
                absorb.ShowDialog()
            End Using
        Loop Until closedItself
    End Sub

    Private Shared Function Connection(ByVal database As String) As String
        Return "Host=localhost;Port=5432;Username=gartaro;Password=gartaro;Pooling=false;Database=" & database
    End Function

    ' The database settings dialog (OpenFormDBSettings): the connection entered is checked on the
    ' database, kept in the settings file and the program reconnected to it.
    <Fact>
    Public Sub ConnectionSettingsAreSavedAndChecked()
        Dim s = Settings.Instance
        Try
            Answering(Sub() _controller.DoCommand(AdminCommands.OpenFormDBSettings),
                      Function(f)
                          Dim dialog = TryCast(f, SettingsFieldsForm)
                          If dialog Is Nothing OrElse dialog.Fields(0).Text = "127.0.0.1" Then Return True
                          dialog.Fields(0).Text = "127.0.0.1"
                          dialog.BeginInvoke(New System.Action(AddressOf dialog.OkButton.PerformClick))
                          Return False
                      End Function)
            Assert.Equal("127.0.0.1", s.PGDBServer)
            Assert.Contains("<PGDBServer>127.0.0.1</PGDBServer>", IO.File.ReadAllText(Settings.SettingsFileName))
            Assert.Equal(DB.StatusDB.Full, GartaroState.GetStatusDB(False))
            Assert.Equal(ConnectionState.Open, DB.g_Connection.State)
        Finally
            _controller.ApplyDBSettings(New GALRIRIX.GARTARO.DBUpdate.Models.PostgreSQLSetting("localhost", 5432, "gartaro", "gartaro", "gartaro"))
        End Try
        Assert.Equal("localhost", s.PGDBServer)
    End Sub

    ' The database's creation (RunWizardDB): a database named that isn't on the server is made
    ' there, filled with the schema shipped beside the program (sql/), and the program connects to
    ' it, and 009's settlements editor finds its settlements there; the manager the licence manager
    ' enters logs in. The same database of an older VERSION is offered its update.
    <Fact>
    Public Sub DatabaseWizardCreatesTheDatabase()
        Dim scratch = "gartaro_wizard_" & Guid.NewGuid().ToString("N")
        Try
            Answering(Sub() _controller.DoCommand(AdminCommands.RunWizardDB),
                      Function(f)
                          Dim dialog = TryCast(f, SettingsFieldsForm)
                          If dialog Is Nothing OrElse dialog.Fields(2).Text = scratch Then Return True
                          dialog.Fields(2).Text = scratch
                          dialog.BeginInvoke(New System.Action(AddressOf dialog.OkButton.PerformClick))
                          Return False
                      End Function)
            Assert.Equal(scratch, Settings.Instance.PGDBName)
            Assert.Equal(scratch, DB.g_Connection.Database)
            Assert.Equal(DB.StatusDB.Full, GartaroState.GetStatusDB(True))
            Assert.Equal(DB.SchemaVersion.ToString(), SystemBO.GetSystemTableValue("VERSION", Nothing))
            App.Errors.AppSettings.Instance.LoadWindowState()
            Assert.True(App.Errors.Program.OpenDatabaseConnection())
            Try
                Assert.True(App.Errors.RegionCatalog.LoadRegions().Regions.Rows.Count > 1)
                Assert.Single(App.Errors.SettlementRepository.SearchSettlements(FilterName:="Ижевск").Settlements.Rows)
            Finally
                App.Errors.Program.CloseDatabaseConnection()
            End Try
            Dim managers As New ManagerDS()
            managers.Manager.AddManagerRow(ManagerBO.NewManagerRow(managers))
            managers.Manager(0).lastname = "Мастеров"
            ManagerBO.Create(managers, Nothing)
            Assert.Equal(DB.StatusDB.LackAuthentifications, GartaroState.StatusDB(True))
            Assert.True(UserBO.IsValidLoginPassword("Мастеров", Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)))
            DataAccess.Execute("UPDATE SystemTable SET value = '6.300.3' WHERE name = 'VERSION'", Nothing)
            Assert.True(_controller.EnabledCommand(AdminCommands.UpdatedDB))
        Finally
            _controller.ApplyDBSettings(New GALRIRIX.GARTARO.DBUpdate.Models.PostgreSQLSetting("localhost", 5432, "gartaro", "gartaro", "gartaro"))
            DataAccess.Execute("DROP DATABASE IF EXISTS " & scratch & " WITH (FORCE)", Nothing)
        End Try
    End Sub

    ' A connection that can't be opened is refused with its reason; the settings stay.
    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim warning As String = Nothing
        Answering(Sub() Assert.False(_controller.ApplyDBSettings(New GALRIRIX.GARTARO.DBUpdate.Models.PostgreSQLSetting("localhost", 5432, "gartaro", "gartaro", "wrong"))),
                  Function(f)
                      warning = Shown(f)
                      Return True
                  End Function)
        Assert.Contains("Не удалось подключиться", warning)
        Assert.Equal("gartaro", Settings.Instance.PGDBPassword)
    End Sub

    ' A backup written with pg_dump (its date kept) and restored with pg_restore into the
    ' database the settings name: the restored database holds the rows of the backed-up one.
    <Fact>
    Public Sub BackupIsWrittenAndRestored()
        Dim mark = "backup-" & Guid.NewGuid().ToString("N")
        DataAccess.Execute("INSERT INTO SystemTable (name, value) VALUES (@p0, 'x')", Nothing, mark)
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), mark & ".backup")
        Dim scratch = "gartaro_" & mark.Replace("-", "_")
        Try
            Assert.True(_controller.BackupDB(file))
            Assert.True(New IO.FileInfo(file).Length > 0)
            Assert.Equal(Date.Today, Date.Parse(SystemBO.GetSystemTableValue("DATEBACKUP", Nothing), Globalization.CultureInfo.GetCultureInfo("ru-RU")).Date)

            DataAccess.Execute("CREATE DATABASE " & scratch, Nothing)
            Settings.Instance.PGDBName = scratch
            Assert.True(_controller.RestoreBackupDB(file))
            Using conn As New NpgsqlConnection(Connection(scratch))
                conn.Open()
                Assert.Equal(1L, CLng(DataAccess.Fill(conn, New DataTable(), "SELECT count(*) FROM SystemTable WHERE name = @p0", mark).Rows(0)(0)))
            End Using
            Assert.Equal(scratch, DB.g_Connection.Database)
        Finally
            _controller.ApplyDBSettings(New GALRIRIX.GARTARO.DBUpdate.Models.PostgreSQLSetting("localhost", 5432, "gartaro", "gartaro", "gartaro"))
            DataAccess.Execute("DROP DATABASE IF EXISTS " & scratch & " WITH (FORCE)", Nothing)
            DataAccess.Execute("DELETE FROM SystemTable WHERE name = @p0", Nothing, mark)
            IO.File.Delete(file)
        End Try
    End Sub

    ' A file that is no backup is refused with pg_restore's reason, and the program stays connected.
    <Fact>
    Public Sub BrokenBackupIsRefused()
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "no backup")
        Answering(Sub() Assert.False(_controller.RestoreBackupDB(file)), Function(f) True)
        IO.File.Delete(file)
        Assert.Equal(ConnectionState.Open, DB.g_Connection.State)
        Assert.Equal("gartaro", DB.g_Connection.Database)
    End Sub

    ' The maintenance (OpenMaintenanceForm): its form backs the database up into the backup folder,
    ' compacts it, lets go of the maintenance file and sets the next maintenance a month on.
    <Fact>
    Public Sub MaintenanceFormBacksUpAndCompacts()
        Dim before = If(IO.Directory.Exists(AdminController.BackupFolder), IO.Directory.GetFiles(AdminController.BackupFolder).Length, 0)
        Dim status As String = Nothing
        Answering(Sub() _controller.DoCommand("OpenMaintenanceForm"),
                  Function(f)
                      Dim form = TryCast(f, MaintenanceForm)
                      If form IsNot Nothing Then
                          form.RunButton.PerformClick()
                          status = form.StatusLabel.Text
                      End If
                      Return True
                  End Function)
        Assert.StartsWith("Обслуживание базы данных завершено", status)
        Assert.Equal(before + 1, IO.Directory.GetFiles(AdminController.BackupFolder).Length)
        Assert.False(IO.File.Exists(Settings.Instance.MaintenancePath))
        Assert.Equal(Date.Today.AddMonths(1), Settings.Instance.NextMaintenanceRunDate)
    End Sub

    ' The licence manager in the start's modes (ANone from the login, Checked alone, Login from the
    ' settings window) lists the computer's keys, none of them valid, and asks for an activation.
    <Fact>
    Public Sub LicenceManagerListsKeysInEachStartMode()
        Dim mode = Settings.Instance.AStartUpMode
        ' As the start (StartupModule.Main) joins them.
        LicenseService.ListFilter = New LicenseService.FilterListDelegate(Function(list) LicenseChecker.FilterList(list, True))
        ContractStorage.initialCheck()
        Dim manager = LicenseService.AddManager("Ключев", "Петрович", "Пётр", "")
        Try
            For Each startMode In {StartUpMode.ANone, StartUpMode.Checked, StartUpMode.Login}
                Settings.Instance.AStartUpMode = startMode
                AbsorbExit()
                Dim keys As List(Of String) = Nothing
                Dim form As New LicenceManagerForm()
                ' Under load, Mono's WebBrowser.Navigate (the wizard's Load) now and then meets its
                ' engine not ready (NullReferenceException). A user dismisses the error box Mono shows
                ' and goes on; a test host isn't interactive, so Mono would end the program instead:
                ' here the error is answered as the user does, and only that one may come.
                Dim errors As New List(Of Exception)
                Dim answerError As Threading.ThreadExceptionEventHandler = Sub(o, e) errors.Add(e.Exception)
                AddHandler Application.ThreadException, answerError
                Answering(Sub()
                              Try
                                  form.Show()
                                  LookupImportJobTests.WaitUntil(Function() form.IsDisposed, 10000)
                              Catch ex As ObjectDisposedException
                              Finally
                                  RemoveHandler Application.ThreadException, answerError
                              End Try
                          End Sub,
                          Function(f)
                              If TypeOf f Is ManagerSearchForm2 Then
                                  keys = form.lbLicence.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & ": " & i.ImageIndex).ToList()
                              End If
                              Return f IsNot form
                          End Function)
                ' The activation refused (its question answered "Отмена"), the program ends.
                Assert.True(form.IsDisposed)
                AbsorbExit()
                Assert.All(errors, Sub(ex) Assert.Contains("WebBrowser.Navigate", ex.StackTrace))
                Assert.True(keys IsNot Nothing, startMode.ToString())
                Assert.Contains("Ключев Пётр Петрович: 1", keys)
                Assert.All(keys, Sub(k) Assert.EndsWith(": 1", k))
            Next
        Finally
            Settings.Instance.AStartUpMode = mode
            LicenseService.DeleteManager(manager.RegistrarName)
        End Try
    End Sub

    ' Opened alone (Checked), closing the licence manager ends the program: its other windows close.
    <Fact>
    Public Sub LicenceManagerAloneEndsTheProgram()
        Dim mode = Settings.Instance.AStartUpMode
        Settings.Instance.AStartUpMode = StartUpMode.Checked
        Dim other As New Form()
        Try
            other.Show()
            Dim form As New LicenceManagerForm()
            form.Show()
            form.btnClose.PerformClick()
            Assert.True(other.IsDisposed)
            AbsorbExit()
        Finally
            Settings.Instance.AStartUpMode = mode
            other.Dispose()
        End Try
    End Sub

    ' The main window's "Перенести это рабочее место" (BlockingWorkplace, MainMenuController's
    ' RunKvgAction): the licence server's refusal is shown, and no transfer page opens.
    <Fact>
    Public Sub WorkplaceTransferShowsTheRefusal()
        Dim seen As New List(Of String)
        Answering(Sub() LicenseChecker.TransferWorkplace(Nothing),
                  Function(f)
                      seen.Add(f.GetType().Name & ": " & Shown(f))
                      Return True
                  End Function)
        Assert.Single(seen)
        Assert.Contains("Сервер лицензий отклонил запрос", seen(0))
    End Sub

    ' The data move ("Перенос данных", MoveData) into a folder inside the old one: every file is at
    ' the new place, the copied ones are gone from the old place, and a file it didn't copy (one
    ' already in the new folder) stays.
    <Fact>
    Public Sub DataMoveIntoInnerFolderKeepsEveryFile()
        Dim root = Settings.Instance.AFMRoot
        Dim old = IO.Path.Combine(IO.Path.GetTempPath(), "gartaro-move-" & Guid.NewGuid().ToString("N"))
        Dim moved = IO.Path.Combine(old, "Новая папка")
        IO.Directory.CreateDirectory(IO.Path.Combine(old, "Документы"))
        IO.Directory.CreateDirectory(moved)
        IO.File.WriteAllText(IO.Path.Combine(old, "a.txt"), "a")
        IO.File.WriteAllText(IO.Path.Combine(old, "Документы", "b.txt"), "b")
        IO.File.WriteAllText(IO.Path.Combine(moved, "c.txt"), "c")
        Try
            Settings.Instance.SetFMRoot(old)
            _controller.MoveData(moved)
            Assert.Equal(moved, Settings.Instance.AFMRoot)
            Assert.Equal("a", IO.File.ReadAllText(IO.Path.Combine(moved, "a.txt")))
            Assert.Equal("b", IO.File.ReadAllText(IO.Path.Combine(moved, "Документы", "b.txt")))
            Assert.Equal("c", IO.File.ReadAllText(IO.Path.Combine(moved, "c.txt")))
            Assert.False(IO.File.Exists(IO.Path.Combine(old, "a.txt")))
            Assert.False(IO.File.Exists(IO.Path.Combine(old, "Документы", "b.txt")))
        Finally
            Settings.Instance.SetFMRoot(root)
            Settings.Instance.Save()
            AdminState.IsMoveData = False
            IO.Directory.Delete(old, True)
        End Try
    End Sub

End Class
