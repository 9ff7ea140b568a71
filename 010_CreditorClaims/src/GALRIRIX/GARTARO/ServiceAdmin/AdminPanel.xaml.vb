' Defines the admin panel user control and the command set its bindings use. When loaded, the
' control shrinks its height to fit the screen work area. AdminPanelViewModel builds
' AdminPanelCommands in its own constructor and passes itself in. AdminPanelCommands then wraps
' each public action method of that view model in a RelayCommand and exposes it as a read-only
' ICommand property. Running a command calls the matching view-model method, and most of those
' hand straight off to AdminController.
Imports System.Windows
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.ServiceAdmin

Public Class AdminPanel
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Has the Loaded event signature but no Handles clause, so it only runs where markup
    ''' subscribes it. The height is compared after layout through ActualHeight. For example, with a
    ''' work area of 1000 and an ActualHeight of 1100, Height becomes 963. With an ActualHeight of
    ''' 1000 or less, nothing changes and the control keeps its own size.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        If (SystemParameters.WorkArea.Height < ActualHeight) Then
            Me.Height = SystemParameters.WorkArea.Height - 37
        End If
    End Sub


End Class

#Region " Команды интерфейса "

''' <summary>
''' Holds one command object per panel action, bound to a single view model for the whole lifetime
''' of this instance. Because the fields are filled in the constructor, no property returns Nothing
''' once construction finishes.
''' </summary>
Public Class AdminPanelCommands 

    Private ReadOnly _viewModel As AdminPanelViewModel

    Public Sub New(viewModel As AdminPanelViewModel)
        _viewModel = viewModel
        Init()
    End Sub

    ''' <summary>
    ''' Captures the view model's instance methods as delegates, so every command calls back into
    ''' the same AdminPanelViewModel that created this object. To add a panel action, add a
    ''' view-model method, a field wired here and a property exposing it.
    ''' </summary>
    Private Sub Init()
        ' The property name and the target differ: OpenAmAssistant runs RunGARTARO. Bindings must
        ' use the property name, not the method name.
        _openAmAssistant = New RelayCommand(AddressOf _viewModel.RunGARTARO)
        _openFormDbSettings = New RelayCommand(AddressOf _viewModel.OpenFormDbSettings)
        _openFMFolder = New RelayCommand(AddressOf _viewModel.OpenFMFolder)
        _resetDefault = New RelayCommand(AddressOf _viewModel.ResetDefault)
        _runWizardDB = New RelayCommand(AddressOf _viewModel.RunWizardDB)
        _resetMasterDB = New RelayCommand(AddressOf _viewModel.ResetMasterDB)
        _moreUserDB = New RelayCommand(AddressOf _viewModel.MoreUserDB)
        _updateDb = New RelayCommand(AddressOf _viewModel.UpdateDb)
        _moveData = New RelayCommand(AddressOf _viewModel.MoveData)
        _serviceUpdate = New RelayCommand(AddressOf _viewModel.ServiceUpdate)
        _refreshUserDB = New RelayCommand(AddressOf _viewModel.RefreshUserDB)
        _openServceCenter = New RelayCommand(AddressOf _viewModel.OpenServceCenter)
        _restoreBackupDB = New RelayCommand(AddressOf _viewModel.RestoreBackupDB)
        _backupDB = New RelayCommand(AddressOf _viewModel.BackupDB)
        _compactDB = New RelayCommand(AddressOf _viewModel.CompactDB)
        _runManagerKeys = New RelayCommand(AddressOf _viewModel.RunManagerKeys)
        _mailToSupport = New RelayCommand(AddressOf _viewModel.MailToSupport)
        _fillDataRsitRu = New RelayCommand(AddressOf _viewModel.FillDataRsitRu)
        _openMaintenanceForm = New RelayCommand(AddressOf _viewModel.OpenMaintenanceForm)
    End Sub


    Private _openAmAssistant As RelayCommand

    ''' <summary>
    ''' Each getter returns the one RelayCommand built in Init, typed as ICommand so bindings see
    ''' only the interface, and that instance never changes afterwards.
    ''' </summary>
    Public ReadOnly Property OpenAmAssistant As System.Windows.Input.ICommand
        Get
            Return _openAmAssistant
        End Get
    End Property


    Private _openFormDbSettings As RelayCommand

    Public ReadOnly Property OpenFormDbSettings As System.Windows.Input.ICommand
        Get
            Return _openFormDbSettings
        End Get
    End Property

    Private _openFMFolder As RelayCommand

    Public ReadOnly Property OpenFMFolder As System.Windows.Input.ICommand
        Get
            Return _openFMFolder
        End Get
    End Property

    Private _resetDefault As RelayCommand

    Public ReadOnly Property ResetDefault As System.Windows.Input.ICommand
        Get
            Return _resetDefault
        End Get
    End Property

    Private _runWizardDB As RelayCommand

    Public ReadOnly Property RunWizardDB As System.Windows.Input.ICommand
        Get
            Return _runWizardDB
        End Get
    End Property

    Private _resetMasterDB As RelayCommand

    Public ReadOnly Property ResetMasterDB As System.Windows.Input.ICommand
        Get
            Return _resetMasterDB
        End Get
    End Property

    Private _moreUserDB As RelayCommand

    Public ReadOnly Property MoreUserDB As System.Windows.Input.ICommand
        Get
            Return _moreUserDB
        End Get
    End Property

    Private _updateDb As RelayCommand

    Public ReadOnly Property UpdateDb As System.Windows.Input.ICommand
        Get
            Return _updateDb
        End Get
    End Property

    Private _moveData As RelayCommand

    Public ReadOnly Property MoveData As System.Windows.Input.ICommand
        Get
            Return _moveData
        End Get
    End Property

    Private _serviceUpdate As RelayCommand

    Public ReadOnly Property ServiceUpdate As System.Windows.Input.ICommand
        Get
            Return _serviceUpdate
        End Get
    End Property

    Private _refreshUserDB As RelayCommand

    Public ReadOnly Property RefreshUserDB As System.Windows.Input.ICommand
        Get
            Return _refreshUserDB
        End Get
    End Property

    Private _openServceCenter As RelayCommand

    Public ReadOnly Property OpenServceCenter As System.Windows.Input.ICommand
        Get
            Return _openServceCenter
        End Get
    End Property

    Private _restoreBackupDB As RelayCommand

    Public ReadOnly Property RestoreBackupDB As System.Windows.Input.ICommand
        Get
            Return _restoreBackupDB
        End Get
    End Property

    Private _backupDB As RelayCommand

    Public ReadOnly Property BackupDB As System.Windows.Input.ICommand
        Get
            Return _backupDB
        End Get
    End Property

    Private _compactDB As RelayCommand

    Public ReadOnly Property CompactDB As System.Windows.Input.ICommand
        Get
            Return _compactDB
        End Get
    End Property

    Private _runManagerKeys As RelayCommand

    Public ReadOnly Property RunManagerKeys As System.Windows.Input.ICommand
        Get
            Return _runManagerKeys
        End Get
    End Property

    Private _mailToSupport As RelayCommand

    Public ReadOnly Property MailToSupport As System.Windows.Input.ICommand
        Get
            Return _mailToSupport
        End Get
    End Property

    Private _fillDataRsitRu As RelayCommand

    Public ReadOnly Property FillDataRsitRu As System.Windows.Input.ICommand
        Get
            Return _fillDataRsitRu
        End Get
    End Property

    Private _openMaintenanceForm As RelayCommand

    Public ReadOnly Property OpenMaintenanceForm As System.Windows.Input.ICommand
        Get
            Return _openMaintenanceForm
        End Get
    End Property

End Class
#End Region

End Namespace
