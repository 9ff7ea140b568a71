' Base for menu actions bound into the UI: a title that notifies on change, a command string that
' does not, and an overridable Execute that does nothing here. Instances come either from an
' Action's Title and Command or from explicit strings. UCMenuState.Refresh calls Execute on each
' item after rebuilding its list.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.WorkContext

Namespace GALRIRIX.GARTARO.UI
    Public Class UIActionBase
        Inherits NotifyPropertyChanged

        Protected _title As String
        Private _command As String

        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        Public Property Command() As String
            Get
                Return _command
            End Get
            Set(value As String)
                _command = value
            End Set
        End Property

        Public Sub New(ByVal sourceAction As Action)
            Me.Title = sourceAction.Title
            Me.Command = sourceAction.Command
        End Sub

        Public Sub New(ByVal actionTitle As String, ByVal actionCommand As String)
            Me.Title = actionTitle
            Me.Command = actionCommand
        End Sub

        Public Overridable Sub Execute()

        End Sub
    End Class

End Namespace
