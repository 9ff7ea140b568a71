' Code-behind for a preload screen that shares LoginState with the login form: LoadData fills that
' state's user list, and Close_Click raises Close for the host to handle.
Imports System.Windows
Imports System.Windows.Controls

Namespace GALRIRIX.GARTARO.UI
Partial Public Class FormPreloadUI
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
        ' The state is created here so the bound view has a DataContext before LoadData runs.
        DataContext = New LoginState()
    End Sub

    Public Sub LoadData()
        State.LoadData()
    End Sub

#Region "Event handlers of controls"

    Private Sub Close_Click(ByVal _sender As Object, ByVal e As RoutedEventArgs)
        OnClose()
    End Sub
#End Region


#Region "Event procedures"

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnShowSettings()
        RaiseEvent ShowSettings()
    End Sub

#End Region

End Class
End Namespace
