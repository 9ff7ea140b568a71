' Wraps a WinForms task-list control for WPF. Grid_Loaded puts the control into the whTaskList
' host, and DoUpdateManagerTaskList calls a script function in the control's browser page. The
' other methods size the ManagerTaskListControls row or send commands to the shared
' GARTAROBaseController. Collapse hides the row and notifies the controller, while
' HideManagerTaskListControls only hides the row.
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.UIBase
Imports System.Windows.Threading

Namespace GALRIRIX.GARTARO.UI
Partial Public Class PanelManagerTaskList

#Region "Поля классов"
    ''' <summary>
    ''' Created together with the panel rather than in Grid_Loaded, so the same instance is later
    ''' handed to the host.
    ''' </summary>
    Dim _ucManagerTodoList As New CreditorClaims.ManagerTaskListPanel

#End Region

    Public Sub New()
        ' Этот вызов является обязательным.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

#Region "Методы"

    Private Sub CollapsePanel_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.Collapse()
    End Sub

    Private Sub View_MouseUpdate(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        GARTAROBaseController.Instance.DoCommand("ServiceUpdateManagerTaskPanel")
    End Sub

    Public Sub LoadTaskListView()
        Me._ucManagerTodoList.NavigateToTaskList()

    End Sub

    ''' <summary>
    ''' Обновляет список задач
    ''' </summary>
    Public Sub DoUpdateManagerTaskList(y As String, val As Integer)

        ' Вначале проверяем что ucManagerTasksList заполнен
        If IsNothing(Me._ucManagerTodoList.wbTasksList.Document) Then
            ' Если не заполнен, то заполняем его
            Me._ucManagerTodoList.NavigateToTaskList()
        End If
        ' Passes y and val, in that order, as the two arguments of the page script function
        ' doUpdateManagerTaskList.
        Me._ucManagerTodoList.wbTasksList.Document.InvokeScript("doUpdateManagerTaskList", New Object() {y, val})
    End Sub

    Public Sub Expand()
        ' 74 is the expanded height of the controls row; Collapse and HideManagerTaskListControls
        ' set it back to 0.
        Me.ManagerTaskListControls.Height = New GridLength(74)
    End Sub

    Public Sub Collapse()
        Me.ManagerTaskListControls.Height = New GridLength(0)

        GARTAROBaseController.Instance.DoCommand("CollapseManagerTaskListPanel")

    End Sub

    Public Sub HideManagerTaskListControls()
        Me.ManagerTaskListControls.Height = New GridLength(0)
    End Sub

#End Region

#Region "Обработчики событий"

    Private Sub Grid_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.whTaskList.Child = Me._ucManagerTodoList
    End Sub

    Private Sub ManagerTaskList_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs)
    End Sub


#End Region

End Class
End Namespace
