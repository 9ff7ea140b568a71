' Init must run before Refresh: it wires the SearchCommandHandler's command binding and creates
' the state that Refresh fills. Refresh reloads the current user's messages as MessageObjects and
' sets the counter to the unread ones. A click on a menu item passes its MessageObject to the
' handler.
Imports System.Windows
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' The toolbar's notifications: the count and the list of the user's messages (made by the
    ''' main window's message checks); a picked message opens through the main window's
    ''' SearchCommandHandler.
    ''' </summary>
    Partial Public Class UCMessages
        Private _handler As SearchCommandHandler
        Private _state As UCMessagesState

        Public Sub Init(ByVal mainForm As MainForm2)
            _handler = New SearchCommandHandler(mainForm)
            CommandBindings.Add(_handler.Binding)
            _state = New UCMessagesState()
            DataContext = _state
            Refresh()
        End Sub

        Public Sub Refresh()
            Dim rows = MessageBO.GetByUser(GartaroState.CurrentUser.Id).Messages
            _state.Messages = rows.Select(Function(row) New MessageObject(row)).ToList()
            ' Example: five messages, two of them read, give a count of three.
            _state.Top.Count = _state.Messages.Where(Function(m) Not m.IsReaded).Count()
        End Sub

        Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
            ' Clicks whose source has no MessageObject as its data context do nothing.
            Dim message = TryCast(CType(e.OriginalSource, FrameworkElement).DataContext, MessageObject)
            If message IsNot Nothing Then _handler.Execute(message, Me)
        End Sub
    End Class

    Public Class UCMessagesState
        Inherits NotifyPropertyChanged

        Private _messages As New List(Of MessageObject)

        ''' <summary>
        ''' Top stays the same object, so bindings to its Count keep working when Refresh replaces
        ''' the message list.
        ''' </summary>
        Public ReadOnly Property Top As New TopMessage()

        Public Property Messages As List(Of MessageObject)
            Get
                Return _messages
            End Get
            Set(value As List(Of MessageObject))
                _messages = value
                OnPropertyChanged("Messages")
            End Set
        End Property
    End Class
End Namespace
