' Hosts a Windows Forms ManagerTaskPropsPanel inside this WPF panel. The constructor resolves the
' deptor of the given procedure id and builds the control. AddWindows places the control in the
' grid, and SetTaskParameters passes two strings on to it.
Imports System.Windows.Forms.Integration
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims

    ''' <summary>
    ''' Панель устанавливаем свойство задачи
    ''' </summary>
    Public Class TaskPropsPanel
        Private UserAddNotesForm As Guid
        Private ManTask_Id As Guid
        Private TaskObj As ManagerTaskPropsPanel

        Sub New(OBjectID As Guid)

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Dim TaskObject = ManagerProcedureBO.GetByManProcId(OBjectID).ManagerProcedure(0)
            ' Only the first record returned for OBjectID is used, and its deptor_id becomes the
            ' first constructor argument of the hosted control.
            UserAddNotesForm = TaskObject.deptor_id
            ManTask_Id = OBjectID

            TaskObj = New ManagerTaskPropsPanel(Me.UserAddNotesForm, ManTask_Id)

        End Sub

        Private Sub AddWindows(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

            Dim myHost As New WindowsFormsHost()
            myHost.Child = TaskObj

            Me.WebBrowserGrid.Children.Add(myHost)

        End Sub

        Public Sub SetTaskParameters(ByVal StrFunction As String, ByVal AddFNC As String)
            Me.TaskObj.TaskProps = StrFunction
            Me.TaskObj.EfirMessageText = AddFNC
        End Sub

    End Class

End Namespace
