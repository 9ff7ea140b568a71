Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The state of the main window (one instance, made by MainForm2 with itself as the view): the
''' procedure chosen (debtor and procedure type), the section and content view shown, the last
''' sub-section of each group and the flags the menu reads. The user and the manager of the session
''' are shared (GartaroState.CurrentUser, GartaroState.Manager_ID).
''' </summary>
Partial Public Class GartaroState

    ''' <summary>The user logged in (LoginForm2).</summary>
    Public Shared CurrentUser As GARTARO.Domain.User

    Public Shared ClubAuLogin As String = String.Empty
    Public Shared ClubAuPassword As String = String.Empty
    Public Shared ClubAuAutoLogin As Boolean

    ''' <summary>The administrators: access levels 0 and 1 (as AccessInspector counts them).</summary>
    Public Shared ReadOnly Property IsAdmin As Boolean
        Get
            Return CurrentUser IsNot Nothing AndAlso AccessLevel <= 1
        End Get
    End Property

    Public Shared ReadOnly Property IsSuperuser As Boolean
        Get
            Return CurrentUser IsNot Nothing AndAlso AccessLevel = 0
        End Get
    End Property

    ''' <summary>No user has logged in.</summary>
    Public Shared ReadOnly Property IsGuest As Boolean
        Get
            Return CurrentUser Is Nothing
        End Get
    End Property

    ''' <summary>Reads the licences again and tells the user when the support ends within two weeks.</summary>
    Public Shared Sub CheckMaxSupportDateAndNotifyUser()
        RefreshLicenseData()
        If MaxSupportDate >= Date.Today AndAlso MaxSupportDate < Date.Today.AddDays(14) Then
            GALRIRIX.Common.Alert.Info(Nothing, "Срок поддержки истекает " & MaxSupportDate.ToShortDateString())
        End If
    End Sub

    ''' <summary>Checks that the program finds its database: when it doesn't, offers (once) to start a
    ''' new one or to choose another (WorkModeForm).</summary>
    Public Shared Sub CheckWorkMode()
        CheckChangeDB()
        Select Case CheckDatabase(True)
            Case DB.StatusDB.NotExist, DB.StatusDB.NoConnectedFile, DB.StatusDB.ManagerNotFound
                If Not WorkModeForm.IsLoaded Then
                    Using form As New WorkModeForm()
                        form.ShowDialog()
                    End Using
                End If
        End Select
    End Sub

    Public Shared Sub ActivateMainWindow()
        If GAppContext.Instance.MainForm IsNot Nothing Then GAppContext.Instance.MainForm.Activate()
    End Sub

#Region " Screen "
    Public ReadOnly Property MainForm As MainForm2
        Get
            Return CType(View, MainForm2)
        End Get
    End Property

    ''' <summary>A deadline before this day is overdue.</summary>
    Public ReadOnly Property ExpiredAccount As Date
        Get
            Return Date.Today
        End Get
    End Property

    ''' <summary>A deadline before this day falls within the coming week.</summary>
    Public ReadOnly Property DeadlineWeek As Date
        Get
            Return Date.Today.AddDays(7)
        End Get
    End Property

    Public Property CurrentSection As String = String.Empty
    ''' <summary>The section the main window shows (CurrentSection of the program's state).</summary>
    Public Shared ReadOnly Property ActiveSection As String
        Get
            Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.View.State, GartaroState).CurrentSection
        End Get
    End Property
    Public Property ProcedureID As Guid
    Public Property DebtorID As Guid
    Public Property ProjectGroup As GARTARO.Domain.ProjectGroup
    Public Property ContentView As ArbitratorMenu
    Public Property IsFirstLoading As Boolean
    Public Property IsAccessMasterDB As Boolean
    Public Property CanMasterBaseUpdate As Boolean
    Public Property IsTimerActive As Boolean
    Public Property IsExit As Boolean
    Public Property IsFormReadOnly As Boolean
    Public Property IsManagerSetupRequired As Boolean
    Public Property IsNeedCheckExit As Boolean
    Public Property MainFormIsInitialized As Boolean
    Public ReadOnly Property DebtorListItems As New List(Of DeviceIdentity)

    ' The sub-section last opened in each group of the menu (before any, the group's first, which the
    ' group's entry opens), and whether the group is being entered.
    Public Property RegistrySectionMode As String = String.Empty
    Public Property AssemblySectionMode As String = String.Empty
    Public Property ActionSectionMode As String = "ActionNameSection"
    Public Property CurrentMailMode As String = "MailInSection"
    Public Property CurrentAccountingMode As String = "AccountingAllSection"
    Public Property CurrentCashOperationsMode As String = "AccountingAllSection"
    Public Property CurrentAnalyticsMode As String = "AnalyticsCardIndex"
    Public Property CurrentRegistryContact As String = "ContactSectionByType"
    Public Property CurrentREstrClaimContact As String = "RegistryClaimSection"
    Public Property CurrentREstrClaimCur As String = "RegistryClaimCurSection"
    Public Property CurrentREstrClaimBuild As String = "RegistryObjectBuildingsSection"
    Public Property IsRegistrySectionEnter As Boolean
    Public Property IsRegistryCurSectionEnter As Boolean
    Public Property IsRegistryBuildingsSectionEnter As Boolean
    Public Property IsMassaSectionEnter As Boolean
    Public Property IsMailSectionEnter As Boolean
    Public Property IsAssemblySectionEnter As Boolean
    Public Property IsAccountingSectionEnter As Boolean
    Public Property IsCashOperationsSectionEnter As Boolean
    Public Property IsAnalyticsSectionEnter As Boolean
    Public Property IsActionSectionEnter As Boolean
    Public Property IsContactSectionEnter As Boolean

    Public ReadOnly Property IsProcedureSelected As Boolean
        Get
            Return ProcedureID <> Guid.Empty AndAlso DebtorID <> Guid.Empty
        End Get
    End Property

    ''' <summary>The manager's procedure of the debtor and procedure chosen (Guid.Empty: none).</summary>
    Public ReadOnly Property ManProcId As Guid
        Get
            If Not IsProcedureSelected Then Return Guid.Empty
            Return ManagerProcedureBO.GetManProcID(Manager_ID, ProcedureID, DebtorID, Nothing)
        End Get
    End Property

    Public ReadOnly Property ManagerName As String
        Get
            Return ManagerBO.GetManagerName(Manager_ID, False, Nothing, False)
        End Get
    End Property

    Public ReadOnly Property ManagerDeptors As DeptorDS
        Get
            Return DeptorBO.GetByManagerId(Manager_ID, Settings.Instance.AManagerProcedureShowClosed)
        End Get
    End Property

    Private ReadOnly Property DebtorRow As DeptorDS.DeptorRow
        Get
            If DebtorID = Guid.Empty Then Return Nothing
            Dim ds = DeptorBO.GetById(DebtorID)
            Return If(ds.Deptor.Count > 0, ds.Deptor(0), Nothing)
        End Get
    End Property

    Public ReadOnly Property IsBuilderDeptor As Boolean
        Get
            Return DebtorID <> Guid.Empty AndAlso DeptorBO.IsBuilder(DebtorID)
        End Get
    End Property

    Public ReadOnly Property IsPhysicalDeptor As Boolean
        Get
            Dim row = DebtorRow
            Return row IsNot Nothing AndAlso DeptorBO.IsPhysical(row)
        End Get
    End Property

    Public ReadOnly Property DebtorName As String
        Get
            Return If(DebtorID = Guid.Empty, String.Empty, DeptorBO.GetDeptorName(DebtorID))
        End Get
    End Property

    Public ReadOnly Property DebtorShortName As String
        Get
            Dim row = DebtorRow
            Return If(row Is Nothing, String.Empty, DeptorBO.GetShortDebtorName(row))
        End Get
    End Property

    ''' <summary>A procedure of appointment (of a manager in a bankruptcy or in a subsidiary case).</summary>
    Public ReadOnly Property IsAppointfoundation As Boolean
        Get
            Return ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AppointProcedureBankrupt) OrElse
                   ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AppointProcedureSubsidiary)
        End Get
    End Property

    ''' <summary>The item of the procedure list that stands for the debtor and procedure chosen.</summary>
    Public ReadOnly Property CurrentActivityItem As DeviceIdentity
        Get
            Return DebtorListItems.FirstOrDefault(Function(i) i.Identity IsNot Nothing AndAlso i.Identity.ThirdGuid = ProcedureID AndAlso i.Identity.SecondGuid = DebtorID)
        End Get
    End Property

    ' The names each group's menu compares with the section asked for: the sub-section it shows.
    Public ReadOnly Property RegistrySectionName As String
        Get
            Return CurrentREstrClaimContact
        End Get
    End Property
    Public ReadOnly Property RegistryProcedureSectionName As String
        Get
            Return CurrentREstrClaimContact
        End Get
    End Property
    Public ReadOnly Property RegistryCurSectionName As String
        Get
            Return CurrentREstrClaimCur
        End Get
    End Property
    Public ReadOnly Property BuildingsSectionName As String
        Get
            Return CurrentREstrClaimBuild
        End Get
    End Property
    Public ReadOnly Property MassaSectionName As String
        Get
            Return RegistrySectionMode
        End Get
    End Property
    Public ReadOnly Property MailSectionName As String
        Get
            Return CurrentMailMode
        End Get
    End Property
    Public ReadOnly Property AssemblySectionName As String
        Get
            Return AssemblySectionMode
        End Get
    End Property
    Public ReadOnly Property AccountingSectionName As String
        Get
            Return CurrentAccountingMode
        End Get
    End Property

    ''' <summary>The content view when it is a grid.</summary>
    Public ReadOnly Property GridContentView As GridSectionControl
        Get
            Return TryCast(ContentView, GridSectionControl)
        End Get
    End Property

    ''' <summary>The section shown needs a procedure chosen (the content view says so).</summary>
    Public ReadOnly Property IsProcedureDependent As Boolean
        Get
            Return ContentView IsNot Nothing AndAlso ContentView.IsProcedureDependent
        End Get
    End Property

    Public ReadOnly Property CurrentRow As DataRow
        Get
            If GridContentView Is Nothing Then Return Nothing
            Return GridContentView.ContentViewState.CurrentRow
        End Get
    End Property

    Public ReadOnly Property SelectedRows As IList
        Get
            If GridContentView Is Nothing Then Return Nothing
            Return GridContentView.ContentViewState.SelectedRows
        End Get
    End Property

    Public ReadOnly Property IsHasSelection As Boolean
        Get
            Return SelectedRows IsNot Nothing AndAlso SelectedRows.Count > 0
        End Get
    End Property

    Public ReadOnly Property IsSingle As Boolean
        Get
            Return SelectedRows IsNot Nothing AndAlso SelectedRows.Count = 1
        End Get
    End Property
#End Region

End Class
End Namespace
