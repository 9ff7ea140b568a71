Namespace GALRIRIX.GARTARO.UI
Public Class LoginState
    Inherits NotifyPropertyChanged

#Region "Properties"
    Public Property IsAutoLogin() As Boolean
        Get
            Return Common.Settings.Instance.AIsAutoLogin
        End Get
        Set(ByVal VALUE As Boolean)
            Common.Settings.Instance.AIsAutoLogin = VALUE
            OnPropertyChanged("IsAutoLogin")
        End Set
    End Property

    Private _isVisibleLogin As Boolean
    Public Property IsVisibleLogin() As Boolean
        Get
            Return _isVisibleLogin
        End Get
        Set(ByVal VALUE As Boolean)
            _isVisibleLogin = VALUE
            OnPropertyChanged("IsVisibleLogin")
        End Set
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Return Common.Settings.Instance.Copyright
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return CreditorClaims.ProductInfo.ProductVersion
        End Get
    End Property

    Private _users As String()
    ''' <summary>
    ''' There is no setter, so LoadData raises the Users change notification itself after it
    ''' replaces the array.
    ''' </summary>
    Public ReadOnly Property Users() As String()
        Get
            Return _users
        End Get
    End Property

    Private _selected_user As String
    Public Property SelectedUser() As String
        Get
            Return _selected_user
        End Get
        Set(ByVal VALUE As String)
            _selected_user = VALUE
            OnPropertyChanged("SelectedUser")
        End Set
    End Property
#End Region

    Public Sub LoadData()
        ' In enterprise mode every enterprise user is offered. Otherwise a pro user is listed only
        ' when its manager record exists and that manager's last, middle and first names pass the
        ' license registration check.
        If Common.Common.g_IsEnterprise Then
            Dim enterpriseDs = Data.BO.UserBO.GetEnterpriseUsers()
            _users = enterpriseDs.User.Select(Function(row As Data.UserDS.UserRow) row.login).ToArray()
        Else
            Dim proDs = Data.BO.UserBO.GetProUsers()
            Dim userList As New List(Of String)
            For Each userRow As Data.UserDS.UserRow In proDs.User
                Dim mgr = Data.BO.ManagerBO.GetById(userRow.manager_id)
                ' The Count guard avoids indexing Manager(0) for a user whose manager_id matches
                ' no row.
                If mgr.Manager.Count > 0 AndAlso CreditorClaims.LicenseService.IsManagerRegistered(mgr.Manager(0).lastname, mgr.Manager(0).middlename, mgr.Manager(0).firstname) Then
                    userList.Add(userRow.login)
                End If
            Next
            _users = userList.ToArray()
        End If
        If Common.Common.g_IsEnterprise Then
            Dim enterpriseDs = Data.BO.UserBO.GetEnterpriseUsers()
            _users = enterpriseDs.User.Select(Function(row As Data.UserDS.UserRow) row.login).ToArray()
        Else
            Dim proDs = Data.BO.UserBO.GetProUsers()
            Dim userList As New List(Of String)
            For Each userRow As Data.UserDS.UserRow In proDs.User
                Dim mgr = Data.BO.ManagerBO.GetById(userRow.manager_id)
                If mgr.Manager.Count > 0 AndAlso CreditorClaims.LicenseService.IsManagerRegistered(mgr.Manager(0).lastname, mgr.Manager(0).middlename, mgr.Manager(0).firstname) Then
                    userList.Add(userRow.login)
                End If
            Next
            _users = userList.ToArray()
        End If

        ' If the remembered login is not among the loaded users, SelectedUser keeps whatever value
        ' it already had.
        If Users.Contains(Common.Settings.Instance.ALastLogin) Then
            SelectedUser = Common.Settings.Instance.ALastLogin
        End If
        OnPropertyChanged("Users")
    End Sub

End Class
End Namespace
