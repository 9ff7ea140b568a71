Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DBUpdate.Controllers
Imports GARTARO.Data.CS.Maintenance.BO

Namespace GALRIRIX.GARTARO.ServiceAdmin
''' <summary>
''' The controller of the settings window (AdminForm): runs its commands (AdminCommands) and says
''' which of them the database's state allows. A command it has no work for goes to the base
''' controller, which tells the user that it isn't done yet.
''' </summary>
Public Class AdminController
    Inherits GALRIRIX.Common.UI.Base.BaseController

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AdminController))

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property Owner As Form
        Get
            Return TryCast(View, Form)
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case AdminCommands.RunGARTARO : RunGartaro()
            Case AdminCommands.UpdatedDB : DoUpdateDB()
            Case AdminCommands.DialogFMFolder : DialogFMFolder()
            Case AdminCommands.RunManagerKeys : RunManagerKeys()
            Case AdminCommands.ServiceCenter, AdminCommands.MailToSupport : DoMailToSupport()
            Case Else : MyBase.DoCommand(command)
        End Select
    End Sub

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case AdminCommands.UpdatedDB
                Return CreditorClaims.GartaroState.StatusDB(True) = DB.StatusDB.Valid
            Case AdminCommands.RunGARTARO
                Return CreditorClaims.GartaroState.GetStatusDB(True) = DB.StatusDB.Full
            Case AdminCommands.RunManagerKeys
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>Hands over to the login window.</summary>
    Private Sub RunGartaro()
        AdminState.ExitAppOnClose = False
        Dim login As New CreditorClaims.LoginForm2()
        GAppContext.Instance.MainForm = login
        login.Show()
        Owner?.Close()
    End Sub

    Public Sub DoUpdateDB()
        If DoUpdateDB(Owner) Then CType(View, CreditorClaims.AdminForm).RefreshAllInfo()
    End Sub

    ''' <summary>Brings the database up to this version, once the user agrees; False when refused or failed.</summary>
    Public Shared Function DoUpdateDB(ByVal owner As IWin32Window) As Boolean
        If Not Alert.YesNo(owner, "База данных создана в предыдущей версии программы. Обновить базу данных?") Then Return False
        Try
            DBUpdateController.DoUpdateDB()
            CreditorClaims.GartaroState.CheckChangeDB()
            Return True
        Catch ex As Exception
            log.Error(ex)
            Alert.ShowErrorBox(ex)
            Return False
        End Try
    End Function

    ''' <summary>Chooses the folder of the procedures' files.</summary>
    Public Sub DialogFMFolder()
        Using dialog As New FolderBrowserDialog With {.SelectedPath = Settings.Instance.AFMRoot}
            If dialog.ShowDialog(Owner) <> DialogResult.OK Then Return
            Settings.Instance.SetFMRoot(dialog.SelectedPath)
            Settings.Instance.Save()
        End Using
    End Sub

    Public Sub RunManagerKeys()
        Using form As New CreditorClaims.LicenceManagerForm()
            form.ShowDialog(Owner)
        End Using
    End Sub

    Public Sub DoMailToSupport()
        Process.Start("mailto:" & Settings.Instance.SupportEmail)
    End Sub

    Public Sub DoServiceCenter()
        DoMailToSupport()
    End Sub

    Public Sub RecalculateMaintenanceDate()
        Call New MaintenanceBO(DB.g_Connection).RecalculateNextMaintenanceDate()
    End Sub

    Public Sub ShowMaintenanceFormByMaintenanceDate()
        If Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date Then DoOpenMaintenanceForm()
    End Sub

    Public Sub DoOpenMaintenanceForm()
        MyBase.DoCommand("OpenMaintenanceForm")
    End Sub

    Public Sub DoOpenFormDbSettings()
        MyBase.DoCommand(AdminCommands.OpenFormDBSettings)
    End Sub

    Public Sub DialogChooseDBAfterActivation(ByVal owner As IWin32Window)
        MyBase.DoCommand(AdminCommands.DialogDBFile)
    End Sub

    Public Sub DoResetDefault()
        MyBase.DoCommand(AdminCommands.ResetDefault)
    End Sub

    Public Sub RunWizardDB()
        MyBase.DoCommand(AdminCommands.RunWizardDB)
    End Sub

    Public Sub DoResetMasterDB()
        MyBase.DoCommand(AdminCommands.ResetMasterDB)
    End Sub

    Public Sub DoMoveData()
        MyBase.DoCommand(AdminCommands.MoveData)
    End Sub

    Public Sub DoServiceUpdate()
        MyBase.DoCommand(AdminCommands.ServiceUpdate)
    End Sub

    Public Sub DoRestoreBackupDB()
        MyBase.DoCommand(AdminCommands.RestoreBackupDB)
    End Sub

    Public Sub DoBackupDB()
        MyBase.DoCommand(AdminCommands.BackupDB)
    End Sub

    Public Sub DoCompactDB()
        MyBase.DoCommand(AdminCommands.CompactDB)
    End Sub

    Public Sub RunFillDataRsitRu()
        MyBase.DoCommand(AdminCommands.RunFillDataRsitRu)
    End Sub

End Class
End Namespace
