' Gives a window's view a default command controller, reached through a lazily created shared
' instance. The constructor links view and controller both ways, and commands go to DoCommand,
' which in this base class only warns that the command is missing.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common

Public Class GARTAROBaseController
    Implements GALRIRIX.Common.UI.Base.IController

    Protected Shared m_Inst As GARTAROBaseController = Nothing
    Public Shared ReadOnly Property Instance() As GARTAROBaseController
        Get
            ' The first access creates a controller over a new BaseView, and later accesses return
            ' that same object.
            If m_Inst Is Nothing Then m_Inst = _
                  New GARTAROBaseController(New GALRIRIX.Common.UI.Base.BaseView())
            Return m_Inst
        End Get
    End Property

    Private m_View As GALRIRIX.Common.UI.Base.IView = Nothing
    Public ReadOnly Property View() As GALRIRIX.Common.UI.Base.IView _
                        Implements GALRIRIX.Common.UI.Base.IController.View
        Get
            Return m_View
        End Get
    End Property

    ''' <summary>The program's state, kept by the view (the main window's GartaroState, above this part).</summary>
    Public ReadOnly Property GARTAROState() As Object
        Get
            Return m_View.State
        End Get
    End Property

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        m_View = view
        ' This sets a back-reference, so the view holds the controller that owns it.
        m_View.Controller = Me
    End Sub

    Public Overridable Function EnabledCommand( _
                                ByVal command As String) As Boolean Implements GALRIRIX.Common.UI.Base.IController.EnabledCommand
        ' Every command counts as enabled, and below as checked, until a subclass overrides this.
        Return True
    End Function
    Public Overridable Function CheckedCommand( _
                                ByVal command As String) As Boolean Implements GALRIRIX.Common.UI.Base.IController.CheckedCommand
        Return True
    End Function
    Public Overridable Sub DoCommand(ByVal command As String) Implements GALRIRIX.Common.UI.Base.IController.DoCommand
        ' The Finally block puts the cursor back even if the alert throws.
        GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            ' The Select Case is empty, so every command reaches the "not yet implemented"
            ' warning.
            Select Case command
            End Select
            GALRIRIX.Common.Alert.Warning(Nothing, "Команда " & command & " пока не реализована!")
        Catch ex As Exception
            GALRIRIX.Common.Alert.ShowErrorBox(ex)
        Finally
            GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    Public Overridable Sub DoCommand(ByVal command As String, ByVal [params] As Object) Implements GALRIRIX.Common.UI.Base.IController.DoCommand
        ' When params is not Nothing, nothing runs here.
        If [params] Is Nothing Then Me.DoCommand(command)
    End Sub
End Class
