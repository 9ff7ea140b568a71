' Holds the view-model layer behind the admin panel. StatusRegistredConverter and StatusDBSelector
' turn the registration and database status enums into display text and templates. DbInfo,
' Statuses and ControlsViewModel hold bindable values that raise change events through the shared
' BaseNotifyPropertyChanged base. AdminPanelViewModel owns instances of these, builds
' AdminPanelCommands over itself, and routes each command method to AdminController or AdminState.
' For the trial-only cases it first stops the call and shows an alert. AdminCommands gives the
' string keys used with the controller's DoCommand.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GALRIRIX.GARTARO.Common
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.ServiceAdmin

#Region " StatusRegistredConverter "

''' <summary>
''' Works one way only: binding a StatusRegistred value yields the text from GetTextByStatus.
''' </summary>
Public Class StatusRegistredConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Rejects values that are not defined members of the enum with an ArgumentException naming
        ' the value parameter.
        If Not GetType(WorkContext.StatusRegistred).IsEnumDefined(CType(value, WorkContext.StatusRegistred)) Then
            Throw New System.ArgumentException("Значение должно быть типа ""GALRIRIX.GARTARO.WorkContext.StatusRegistred""", NameOf(value))
        End If

        Return GetTextByStatus(CType(value, WorkContext.StatusRegistred))
    End Function

    ''' <summary>
    ''' Maps each registration status to a fixed message. The two supported statuses also append the
    ''' maximum support date when one is set. For example, IsSupported with a set date gives the
    ''' registered text followed by that date in the current culture's short date form, and with the
    ''' empty date it gives the bare registered text.
    ''' </summary>
    Public Shared Function GetTextByStatus(status As WorkContext.StatusRegistred) As String
        Dim text As String
        ' A support date equal to LicenseInfo.EmptyDate counts as not set, and then the date is
        ' left out of the message.
        Dim isDateSupportValid = (GartaroState.MaxSupportDate <> LicenseInfo.EmptyDate)
        Dim dateSupportString As String = GartaroState.MaxSupportDate.ToShortDateString
        Select Case status
            Case WorkContext.StatusRegistred.NotRegistred
                text = "Требуется регистрация"
            Case WorkContext.StatusRegistred.IsSupported
                ' IIf evaluates both arguments before choosing, so String.Format runs even when
                ' the plain text is returned. Its Object result is assigned back into a String.
                text = IIf(isDateSupportValid, String.Format("Зарегистрирован, обновления до {0}", dateSupportString),
                        "Зарегистрирован")
            Case WorkContext.StatusRegistred.IsSupportedExpired
                text = IIf(isDateSupportValid,
                        String.Format("Зарегистрирован, поддержка ЗАКОНЧЕНА, обновления до {0}", dateSupportString),
                        "Зарегистрирован, поддержка ЗАКОНЧЕНА")
            Case WorkContext.StatusRegistred.NotSupported
                text = "Зарегистрирован, поддержка не активирована"
            Case WorkContext.StatusRegistred.PureTrial
                text = "Триальный ключ"
            Case WorkContext.StatusRegistred.PureTrialExpired
                text = "Триальный ключ истек"
            ' Any status added to the enum without a case here throws, so the converter and this
            ' method must be kept in step with the enum.
            Case Else
                Throw New System.ArgumentException("Обработчик для данного статуса не реализован", NameOf(status))
        End Select
        Return text
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
#End Region

#Region " View Models "
#Region " DbInfo "

''' <summary>
''' Bindable description of the current database, with its path, type, connected-user count and
''' text, size, backup path and file path. Each setter raises PropertyChanged with a name matching
''' its own property.
''' </summary>
Public Class DbInfo
    Inherits BaseNotifyPropertyChanged

    Private _dbPath As String

    Public Property DbPath() As String
        Get
            Return _dbPath
        End Get
        Set(ByVal value As String)
            _dbPath = value
            OnPropertyChanged("DbPath")
        End Set
    End Property
    Private _dbType As String

    Public Property DbType() As String
        Get
            Return _dbType
        End Get
        Set(ByVal value As String)
            _dbType = value
            OnPropertyChanged("DbType")
        End Set
    End Property
    ''' <summary>
    ''' Starts in agreement with the default UsersCount of zero, so the text is correct before the
    ''' first count is set.
    ''' </summary>
    Private _usersCountString As String = "0 пользователей"

    Public Property UsersCountString() As String
        Get
            Return _usersCountString
        End Get
        Private Set(ByVal value As String)
            _usersCountString = value
            OnPropertyChanged("UsersCountString")
        End Set
    End Property

    Private _usersCount As Integer

    Public Property UsersCount() As Integer
        Get
            Return _usersCount
        End Get
        Set(ByVal value As Integer)
            _usersCount = value
            ' Rebuilds the display text from the new count and three noun forms on every set.
            ' UsersCountString therefore raises its change notification before UsersCount does.
            ' UsersCountString has a private setter, so this is the only way to change it.
            UsersCountString = $"{value} {StringUtils.GetNumEnding(value, "пользователь", "пользователя", "пользователей")}"
            OnPropertyChanged("UsersCount")
        End Set
    End Property

    Private _usersInfo As String
    Public Property UsersInfo() As String
        Get
            Return _usersInfo
        End Get
        Set(ByVal value As String)
            _usersInfo = value
            OnPropertyChanged("UsersInfo")
        End Set
    End Property

    Private _dbSize As Integer

    Public Property DbSize() As Integer
        Get
            Return _dbSize
        End Get
        Set(ByVal value As Integer)
            _dbSize = value
            OnPropertyChanged("DbSize")
        End Set
    End Property

    Private _backUpPath As String

    Public Property BackUpPath() As String
        Get
            Return _backUpPath
        End Get
        Set(ByVal value As String)
            _backUpPath = value
            OnPropertyChanged("BackUpPath")
        End Set
    End Property

    Private _dbFilePath As String
    Public Property DbFilePath() As String
        Get
            Return _dbFilePath
        End Get
        Set(ByVal value As String)
            _dbFilePath = value
            OnPropertyChanged("DbFilePath")
        End Set
    End Property

    Private _isLocal As Boolean

    Public Property IsLocal As Boolean
        Get
            Return _isLocal
        End Get
        Set(ByVal value As Boolean)
            _isLocal = value
            OnPropertyChanged("IsLocal")
        End Set
    End Property

End Class
#End Region

#Region " Statuses "

''' <summary>
''' Starts as NotRegistred and Ok until someone assigns real values. The StatusRegistred and
''' StatusDB properties are what the converter and template selector above consume.
''' </summary>
Public Class Statuses
    Inherits BaseNotifyPropertyChanged

    Private _statusRegistred As WorkContext.StatusRegistred = WorkContext.StatusRegistred.NotRegistred
    Public Property StatusRegistred() As WorkContext.StatusRegistred
        Get
            Return _statusRegistred
        End Get
        Set(ByVal value As WorkContext.StatusRegistred)
            _statusRegistred = value
            OnPropertyChanged("StatusRegistred")
        End Set
    End Property
    Private _statusDB As Data.DB.StatusDB = Data.DB.StatusDB.Ok

    Public Property StatusDB() As Data.DB.StatusDB
        Get
            Return _statusDB
        End Get
        Set(ByVal value As Data.DB.StatusDB)
            _statusDB = value
            OnPropertyChanged("StatusDB")
        End Set
    End Property

End Class
#End Region

#Region " StatusDBSelector "

''' <summary>
''' Picks one of the seven templates set on it from markup, according to the StatusDB value being
''' displayed. A template that was never assigned comes back as Nothing.
''' </summary>
Public Class StatusDBSelector
    Inherits DataTemplateSelector

    Public Property ErrorOpenTemplate As DataTemplate

    Public Property NewTemplate As DataTemplate

    Public Property OkTemplate As DataTemplate

    Public Property PGWrongPasswordTemplate As DataTemplate

    Public Property PGCannotAccessTemplate As DataTemplate

    Public Property OldTemplate As DataTemplate

    Public Property NotExistTemplate As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        ' A null item yields no template instead of failing the enum conversion below.
        If item Is Nothing Then
            Return Nothing
        End If

        ' Unboxes the item as StatusDB. Any value without a case, such as a newly added status,
        ' throws ArgumentException instead of falling back to a template.
        Select Case CType(item, Data.DB.StatusDB)
            Case Data.DB.StatusDB.ErrorOpen
                Return ErrorOpenTemplate
            Case Data.DB.StatusDB.New
                Return NewTemplate
            Case Data.DB.StatusDB.Ok
                Return OkTemplate
            Case Data.DB.StatusDB.PGWrongPassword
                Return PGWrongPasswordTemplate
            Case Data.DB.StatusDB.PGCannotAccess
                Return PGCannotAccessTemplate
            Case Data.DB.StatusDB.Old
                Return OldTemplate
            Case Data.DB.StatusDB.NotExist
                Return NotExistTemplate
            Case Else
                Throw New ArgumentException("Обработчик для данного статуса не реализован", NameOf(item))
        End Select

    End Function
End Class
#End Region

#Region " Главное окно "

''' <summary>
''' Main view model of the panel. Its action methods are the targets of AdminPanelCommands. Most of
''' them delegate to AdminController, and the user-list actions work through AdminState. Both
''' collaborators are required and never change after construction.
''' </summary>
Public Class AdminPanelViewModel
    Inherits BaseNotifyPropertyChanged

    Sub New(controller As AdminController, state As AdminState)
        If controller Is Nothing Then Throw New ArgumentNullException(NameOf(controller))
        If state Is Nothing Then Throw New ArgumentNullException(NameOf(state))
        _controller = controller
        _state = state
        ' Created last, after both collaborators are stored, and passes this instance so every
        ' command calls back into it. The field initializers for Statuses, DbInfo and
        ' EnabledStates have already run by this point.
        _commands = New AdminPanelCommands(Me)
    End Sub

    Private _Statuses As New Statuses
    Private _commands As AdminPanelCommands
    Private _dbInfo As New DbInfo
    Private _rsitFilled As Boolean
    Private _controller As AdminController
    Private _state As AdminState
    Private _enabledStates As New ControlsViewModel


    ''' <summary>
    ''' Read from Settings once, when the view model is created. Later changes to the setting are
    ''' not picked up.
    ''' </summary>
    Private _emailSupport As String = Settings.Instance.SupportEmail

    Public Property EmailSupport() As String
        Get
            Return _emailSupport
        End Get
        Private Set(ByVal value As String)
            _emailSupport = value
        End Set
    End Property


    Private _phonesSupport As String = "+7 (000) 000 00 00, +7 (000) 000 00 01"

    Public Property PhonesSupport() As String
        Get
            Return _phonesSupport
        End Get
        Private Set(ByVal value As String)
            _phonesSupport = value
        End Set
    End Property

    Public Property Statuses() As Statuses
        Get
            Return _Statuses
        End Get
        Set(value As Statuses)
            _Statuses = value
            OnPropertyChanged(NameOf(Statuses))
        End Set
    End Property

    Public Property Commands As AdminPanelCommands
        Get
            Return _commands
        End Get

        Set(ByVal value As AdminPanelCommands)
            _commands = value
            OnPropertyChanged("Commands")
        End Set
    End Property

    Public Property DbInfo As DbInfo
        Get
            Return _dbInfo
        End Get

        Set(ByVal value As DbInfo)
            _dbInfo = value
            OnPropertyChanged("DbInfo")
        End Set
    End Property

    Public Property EnabledStates As ControlsViewModel
        Get
            Return _enabledStates
        End Get
        Set(ByVal value As ControlsViewModel)
            _enabledStates = value
        End Set
    End Property

    Public Property RsitFilled As Boolean
        Get
            Return _rsitFilled
        End Get
        Set(ByVal value As Boolean)
            _rsitFilled = value
            OnPropertyChanged("RsitFilled")
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field. Reading and writing go straight to the shared Settings instance, so
    ''' the value is shared with anything else that uses that setting.
    ''' </summary>
    Public Property IsDownloadEnabled As Boolean
        Get
            Return Settings.Instance.ABackgroundDownloadUpdate
        End Get
        Set(value As Boolean)
            Settings.Instance.ABackgroundDownloadUpdate = value
            OnPropertyChanged("IsDownloadEnabled")
        End Set
    End Property

    Private _isMoveData As Boolean
    Public Property IsMoveData As Boolean
        Get
            Return _isMoveData
        End Get
        Set(value As Boolean)
            _isMoveData = value
            OnPropertyChanged("IsMoveData")
        End Set
    End Property

    Private _mainFolderPath As String
    Public Property MainFolderPath As String
        Get
            Return _mainFolderPath
        End Get
        Set(value As String)
            _mainFolderPath = value
            OnPropertyChanged("MainFolderPath")
        End Set
    End Property

    Public Sub RunGARTARO()
        ' Saves settings before handing RunGARTARO to the controller, so settings changed in this
        ' panel, such as IsDownloadEnabled, are saved before the controller acts.
        Settings.Instance.Save()
        _controller.DoCommand(AdminCommands.RunGARTARO)
    End Sub

    Public Sub OpenFormDbSettings()
        ' Only PureTrial is blocked, with an info alert on the state's view. Every other status,
        ' PureTrialExpired included, reaches the controller. RunWizardDB applies the same check.
        If GartaroState.GetStatusRegistred = WorkContext.StatusRegistred.PureTrial Then
            Common.Alert.Info(_state.View,
                                    "Изменение пути до базы данных недоступно в триальной версии")
            Return
        End If
        _controller.DoOpenFormDbSettings()
    End Sub

    Public Sub OpenFMFolder()
        _controller.DialogFMFolder()
    End Sub

    Public Sub ResetDefault()
        _controller.DoResetDefault()
    End Sub

    Public Sub RunWizardDB()
        If GartaroState.GetStatusRegistred = WorkContext.StatusRegistred.PureTrial Then
            Common.Alert.Info(_state.View,
                                    "Мастер настройки базы данных недоступен в триальной версии")
            Return
        End If
        _controller.RunWizardDB()
    End Sub

    Public Sub ResetMasterDB()
        _controller.DoResetMasterDB()
    End Sub

    Public Sub MoreUserDB()
        ' Only flips the flag on the shared state. Any reaction to the change is left to
        ' AdminState.
        _state.IsMoreUserDB = Not _state.IsMoreUserDB
    End Sub

    Public Sub UpdateDb()
        _controller.DoUpdateDB()
    End Sub

    Public Sub MoveData()
        _controller.DoMoveData()
    End Sub

    Public Sub ServiceUpdate()
        _controller.DoServiceUpdate()
    End Sub

    ''' <summary>
    ''' The order matters: the state's user list is refreshed first, and both the count and the name
    ''' text are then read from that refreshed UserDB. Setting UsersCount also updates
    ''' UsersCountString.
    ''' </summary>
    Public Sub RefreshUserDB()
        _state.RefreshUserDB()
        Me.DbInfo.UsersCount = _state.UserDB.Keys.Count
        Me.DbInfo.UsersInfo = getNamesUserDBList()
    End Sub

    Public Sub OpenServceCenter()
        _controller.DoServiceCenter()
    End Sub

    Public Sub RestoreBackupDB()
        _controller.DoRestoreBackupDB()
    End Sub

    Public Sub BackupDB()
        _controller.DoBackupDB()
    End Sub

    Public Sub CompactDB()
        _controller.DoCompactDB()
    End Sub

    Public Sub RunManagerKeys()
        _controller.RunManagerKeys()
    End Sub

    Public Sub MailToSupport()
        _controller.DoMailToSupport()
    End Sub

    Public Sub FillDataRsitRu()
        _controller.RunFillDataRsitRu()
    End Sub

    ''' <summary>
    ''' Builds a heading line followed by one key per line, each ending in a newline. With keys A
    ''' and B the result is the heading, A and B on three lines. With no keys, only the heading and
    ''' its newline are returned.
    ''' </summary>
    Private Function getNamesUserDBList() As String

        Dim UserList As String = String.Empty
        UserList = "Ниже приведен список подключенных к БД компьютеров: " & Environment.NewLine

        For i As Integer = 0 To _state.UserDB.Keys.Count - 1
            UserList += _state.UserDB.GetKeyList()(i) + Environment.NewLine
        Next

        Return UserList

    End Function

    Public Sub OpenMaintenanceForm()
        _controller.DoOpenMaintenanceForm()
    End Sub

End Class
#End Region

#Region " BaseNotifyPropertyChanged "

''' <summary>
''' Common base for the bindable classes here. Subclasses pass property names as literal strings or
''' NameOf, and a name that does not match a real property leaves bindings to it stale.
''' </summary>
Public MustInherit Class BaseNotifyPropertyChanged
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(propertyName As String)
        ' A Nothing name raises no event at all.
        If propertyName IsNot Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

#End Region

#Region " ControlsViewModel "

''' <summary>
''' Bindable enable flags for the panel's controls. All start as False until someone sets them, and
''' each setter raises PropertyChanged under its own property name.
''' </summary>
Public Class ControlsViewModel
    Inherits BaseNotifyPropertyChanged


    Private _updateDbEnabled As Boolean

    Public Property UpdateDbEnabled As Boolean
        Get
            Return _updateDbEnabled
        End Get

        Set(ByVal value As Boolean)
            _updateDbEnabled = value
            OnPropertyChanged("UpdateDbEnabled")
        End Set
    End Property

    Private _runGartaroEnabled As Boolean

    Public Property RunGartaroEnabled As Boolean
        Get
            Return _runGartaroEnabled
        End Get

        Set(ByVal value As Boolean)
            _runGartaroEnabled = value
            OnPropertyChanged("RunGartaroEnabled")
        End Set
    End Property

    Private _compactDbEnabled As Boolean

    Public Property CompactDbEnabled() As Boolean
        Get
            Return _compactDbEnabled
        End Get
        Set(ByVal value As Boolean)
            _compactDbEnabled = value
            OnPropertyChanged("CompactDbEnabled")
        End Set
    End Property

    Private _backupDBEnabled As Boolean

    Public Property BackupDBEnabled() As Boolean
        Get
            Return _backupDBEnabled
        End Get
        Set(ByVal value As Boolean)
            _backupDBEnabled = value
            OnPropertyChanged("BackupDBEnabled")
        End Set
    End Property

    Private _restoreBackupDBEnabled As Boolean

    Public Property RestoreBackupDBEnabled() As Boolean
        Get
            Return _restoreBackupDBEnabled
        End Get
        Set(ByVal value As Boolean)
            _restoreBackupDBEnabled = value
            OnPropertyChanged("RestoreBackupDBEnabled")
        End Set
    End Property

    Private _runManagerKeysEnabled As Boolean

    Public Property RunManagerKeysEnabled() As Boolean
        Get
            Return _runManagerKeysEnabled
        End Get
        Set(ByVal value As Boolean)
            _runManagerKeysEnabled = value
            OnPropertyChanged("RunManagerKeysEnabled")
        End Set
    End Property
End Class
#End Region

#End Region

#Region " Команды контроллера "

''' <summary>
''' String keys for the controller; RunGARTARO is passed this way to AdminController.DoCommand. Each
''' value equals its constant name, so changing a value changes what the controller receives.
''' </summary>
Public NotInheritable Class AdminCommands

    Public Const RunWizardDB As String = "RunWizardDB"

    Public Const UpdatedDB As String = "UpdatedDB"

    Public Const BackupDB As String = "BackupDB"

    Public Const RestoreBackupDB As String = "RestoreBackupDB"

    Public Const CompactDB As String = "CompactDB"

    Public Const RunManagerKeys As String = "RunManagerKeys"

    ''' <summary>
    ''' The one key in this class that AdminPanelViewModel itself passes, in RunGARTARO. The other
    ''' actions call dedicated controller methods.
    ''' </summary>
    Public Const RunGARTARO As String = "RunGARTARO"

    Public Const UserListDB As String = "UserListDB"


    Public Const DialogDBFile As String = "DialogDBFile"


    Public Const DialogFMFolder As String = "DialogFMFolder"


    Public Const ResetDefault As String = "ResetDefault"


    Public Const Refresh As String = "Refresh"


    Public Const MoreUserDB As String = "MoreUserDB"

    Public Const ServiceCenter As String = "ServiceCenter"

    Public Const ServiceUpdate As String = "ServiceUpdate"
    Public Const MoveData As String = "MoveData"

    Public Const ResetMasterDB As String = "ResetMasterDB"

    Public Const RunFillDataRsitRu As String = "RunFillDataRsitRu"

    Public Const MailToSupport As String = "MailToSupport"

    Public Const OpenFormDBSettings As String = "OpenFormDBSettings"
End Class
#End Region

End Namespace
