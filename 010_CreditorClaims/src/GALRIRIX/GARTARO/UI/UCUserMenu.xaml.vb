' Each Init method builds a fresh UCUserMenuState with a title and UIAction items and makes it the
' data context, so the last Init called decides what the control shows. Refresh needs an Init
' first, since State is Nothing until then. Items built by Item ask the main controller whether
' their command is enabled, and a click runs the picked item's command through the same
' controller.
Imports System.Windows
Imports GALRIRIX.GARTARO.UIBase

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' A drop-down of the main toolbar: the user's (the manager's profile), the EFRSB
    ''' messages', the arbitration court's or the managers' community's, as the Init method called
    ''' chooses. A picked item runs its command on the main controller.
    ''' </summary>
    Partial Public Class UCUserMenu
        Private _state As UCUserMenuState

        Public ReadOnly Property State As UCUserMenuState
            Get
                Return _state
            End Get
        End Property

        Public Sub Init()
            ' EmptyUIAction entries sit between groups of items in these lists.
            SetState("Профиль", Item("Данные арбитражного управляющего", "ManagerSettings"), Item("Сменить пароль", "ServiceUserPasswd"),
                     New EmptyUIAction, Item("Сменить пользователя", "FileLogout"))
        End Sub

        Public Sub InitEfir()
            SetState("ЕФРСБ", Item("Новое сообщение", "ServiceEfirNewMessage"), Item("Выбрать тип сообщения…", "ServiceEfirNewMessageBySearch"),
                     Item("Список сообщений", "ServiceEfirList"), New EmptyUIAction, Item("Новый должник", "ServiceEfirNewDeptor"),
                     Item("Личный кабинет", "ServiceEfirLogin"))
        End Sub

        Public Sub InitArbitr()
            SetState("Арбитраж", Item("Судебные документы", "ServiceCourtDocuments"), Item("Судебные акты на сайте", "ServiceArbitrActOfWebsite"))
        End Sub

        Public Sub InitAUCommunity()
            SetState("Клуб АУ", Item("Клуб АУ", "CommunityOpenClubAU"), Item("Мессенджер Клуба АУ", "CommunityOpenMessengerClubAU"),
                     Item("Вступить в Клуб АУ", "CommunityJoinToClubAU"), Item("Форум", "CommunityOpenGARTAROForum"))
        End Sub

        Public Sub Refresh()
            _state.Refresh()
        End Sub

        Private Sub SetState(ByVal title As String, ByVal ParamArray items() As UIActionBase)
            _state = New UCUserMenuState(title, items.ToList())
            DataContext = _state
        End Sub

        Private Shared Function Item(ByVal title As String, ByVal command As String) As UIAction
            ' The lambda captures this call's command, so each item checks its own command
            ' whenever the check is invoked, not once when the item is built.
            Return New UIAction(title, command, Function() GARTAROBaseController.Instance.EnabledCommand(command))
        End Function

        Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
            Dim action = TryCast(CType(e.OriginalSource, FrameworkElement).DataContext, UIActionBase)
            ' Items without a command are skipped rather than sent to DoCommand.
            If action IsNot Nothing AndAlso Not String.IsNullOrEmpty(action.Command) Then
                GARTAROBaseController.Instance.DoCommand(action.Command)
            End If
        End Sub
    End Class

    ''' <summary>The title and items of a UCUserMenu or UCOfflineMenu.</summary>
    Public Class UCUserMenuState
        Inherits NotifyPropertyChanged

        ''' <summary>
        ''' Title and items are fixed for the state's life; a different menu means a new state, as
        ''' SetState builds.
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal items As List(Of UIActionBase))
            Me.Title = title
            Me.MenuItems = items
        End Sub

        Public ReadOnly Property Title As String

        Public ReadOnly Property MenuItems As List(Of UIActionBase)

        ''' <summary>
        ''' Calls Execute on every item, then raises a change on MenuItems so bindings read the list
        ''' again; the list object itself is not replaced.
        ''' </summary>
        Public Sub Refresh()
            For Each action In MenuItems
                action.Execute()
            Next
            OnPropertyChanged("MenuItems")
        End Sub
    End Class
End Namespace
