' Pairs a command-name constant with a section controller that handles it. The controller keeps
' one shared reference in SchedullerControllerInstanceValue, and every constructor call overwrites
' it, so CreateInstance and SchedullerControllerInstance both give the latest controller built.
' DoCommand checks each command through EnabledCommand, which defers to the base. It shows a wait
' cursor and passes every command except ShowScheduller ones on to the base controller. The
' toolbar's RefreshAction carries that same command name, so triggering it ends inside DoCommand
' without further work.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Imports log4net
Namespace Correspondence

    Public NotInheritable Class SchedullerCommands

        Public Const ShowSchedullerCommand As String = "ShowScheduller"

    End Class

End Namespace

Namespace Cases

    Public Class SchedullerController : Inherits CreditorClaims.SectionController


        Private ReadOnly Log As ILog

        ''' <summary>
        ''' Shared by all instances; the constructor overwrites it each time, and the property
        ''' setter can replace or clear it.
        ''' </summary>
        Private Shared SchedullerControllerInstanceValue As SchedullerController = Nothing

        Public Shared Sub CreateInstance(ByVal view As IView)
            SchedullerControllerInstanceValue = New SchedullerController(view)
        End Sub

        ''' <summary>Initializes a new instance of the SchedullerController class.</summary>
        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            Log = LogManager.GetLogger(GetType(SchedullerController))
            ' Registers itself as the shared instance, so a controller created outside
            ' CreateInstance still replaces the previous one.
            SchedullerControllerInstanceValue = Me
        End Sub

        Public Shared Property SchedullerControllerInstance() As SchedullerController
            Get
                Return SchedullerControllerInstanceValue
            End Get
            Set(ByVal value As SchedullerController)
                SchedullerControllerInstanceValue = value
            End Set
        End Property

        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
            Dim Command As String
            Command = commandName
            Return MyBase.EnabledCommand(commandName)
        End Function

        Public Overrides Sub DoCommand(ByVal commandName As String)
            If EnabledCommand(commandName) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    ' Prefix match: any command name beginning with ShowScheduller, including the
                    ' refresh action's, stops here, and the Finally block still restores the
                    ' cursor.
                    If commandName.StartsWith(Correspondence.SchedullerCommands.ShowSchedullerCommand) Then
                        Return
                    End If
                    Dim oldCommand As String
                    oldCommand = commandName
                    MyBase.DoCommand(commandName)
                Catch ex As Exception
                    ' Exceptions from the base handler are shown to the user in an error box
                    ' rather than propagated, and the cursor is reset either way.
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Private ReadOnly Property CurrentState() As App.Mail.SchedullerState
            Get
                ' DirectCast throws InvalidCastException when the content view's state is anything
                ' other than a SchedullerState.
                Return DirectCast(GARTAROState.ContentView.ContentViewState, App.Mail.SchedullerState)
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {}
            End Get
        End Property

        Public Sub Reset()
        End Sub

        Public Class ToolbarActions

            Public Shared ReadOnly RefreshAction As _
                New GALRIRIX.Common.UI.Base.Action(Correspondence.SchedullerCommands.ShowSchedullerCommand, "Обновить", "analytics.png")

        End Class

    End Class

End Namespace
