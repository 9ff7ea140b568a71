' Code-behind for a login form that takes a user name and password and reports the outcome through
' its Close, Accept and ShowSettings events instead of acting itself. The constructor creates a
' LoginState as the DataContext, which holds the user list and the selected login. Callers run
' LoadData after construction. Escape, Enter and the buttons all lead into the private On*
' procedures that raise the events.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace GALRIRIX.GARTARO.UI
Partial Public Class FormLoginUI
    Public Event Close()
    Public Event Accept(ByVal login As String, ByVal passwordHash As String)
    Public Event ShowSettings()
    
    Private ReadOnly Property State() As LoginState
        Get
            Return CType(DataContext, LoginState)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        DataContext = New LoginState()
    End Sub

    Public Sub LoadData()
        State.LoadData()
        ShowLogin()
        SelectPassword()
    End Sub

    Public Sub ShowLogin()
        State.IsVisibleLogin = True
    End Sub

    Public Sub HideLogin()
        State.IsVisibleLogin = False
    End Sub

    Public Sub SelectPassword()
        PART_Password.Focus()
        PART_Password.SelectAll()
    End Sub

#Region "Event handlers of controls"

    ''' <summary>
    ''' KeyDown bubbles up from child controls, so pressing Enter inside the password box also
    ''' submits the form.
    ''' </summary>
    Private Sub MeKeyDown(ByVal _sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        If e.Key = Key.Enter Then
            OnAccept()
        End If
    End Sub

    Private Sub Close_Click(ByVal _sender As Object, ByVal e As RoutedEventArgs)
        OnClose()
    End Sub

    Private Sub Accept_Click(ByVal _sender As Object, ByVal e As RoutedEventArgs)
        OnAccept()
    End Sub

    Private Sub Settings_Click(ByVal _sender As Object, ByVal e As RoutedEventArgs)
        OnShowSettings()
    End Sub

#End Region

#Region "Event procedures"

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnAccept()
        ' Only a hash of the password leaves the form, and the login is Nothing if no user has
        ' been selected.
        RaiseEvent Accept(State.SelectedUser, Common.Util.ComputeHashValue(PART_Password.Password))
    End Sub

    Private Sub OnShowSettings()
        RaiseEvent ShowSettings()
    End Sub

#End Region

End Class
End Namespace
