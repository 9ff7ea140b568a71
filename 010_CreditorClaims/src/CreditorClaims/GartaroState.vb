Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The state of the program: who works (user, manager, access level), which edition runs, what
''' the licences on this computer allow (registration status, support and trial dates) and how
''' the database stands, each in the words of the screen that asks.
''' </summary>
Partial Public Class GartaroState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

#Region " User "
    Public Shared Manager_ID As Guid = Guid.Empty
    Public Shared UserName As String = String.Empty
    Public Shared AccessLevel As Integer = 0
#End Region

#Region " Licence "
    Private Shared _statusRegistred As WorkContext.StatusRegistred = WorkContext.StatusRegistred.NotRegistred
    Public Shared MaxSupportDate As Date = LicenseInfo.EmptyDate
    Public Shared MaxTrialDate As Date = LicenseInfo.EmptyDate

    Public Shared ReadOnly Property ProductEdition As String
        Get
            If Common.g_IsEnterprise Then Return "Enterprise"
            Return If(Common.g_IsPro, "Pro", "Lite")
        End Get
    End Property

    Public Shared ReadOnly Property GetStatusRegistred As WorkContext.StatusRegistred
        Get
            Return _statusRegistred
        End Get
    End Property

    ''' <summary>Updates are legal while the support of a registered licence lasts.</summary>
    Public Shared ReadOnly Property IsLegalUpdate As Boolean
        Get
            Return MaxSupportDate >= Date.Today
        End Get
    End Property

    ''' <summary>
    ''' Reads the licences on this computer: the latest support and trial dates and the
    ''' registration status (a full registered key first, then a trial one).
    ''' </summary>
    Public Shared Sub RefreshLicenseData()
        MaxSupportDate = LicenseInfo.EmptyDate
        MaxTrialDate = LicenseInfo.EmptyDate
        Dim hasFull, hasTrial As Boolean
        For Each info As LicenseInfo In LicenseService.GetLicenseList(True)
            If Not info.IsRegistered Then Continue For
            If info.IsTrial Then
                hasTrial = True
                If info.KeyDate > MaxTrialDate Then MaxTrialDate = info.KeyDate
            Else
                hasFull = True
                If info.SupportKeyDate > MaxSupportDate Then MaxSupportDate = info.SupportKeyDate
            End If
        Next
        If hasFull Then
            If MaxSupportDate = LicenseInfo.EmptyDate Then
                _statusRegistred = WorkContext.StatusRegistred.NotSupported
            Else
                _statusRegistred = If(MaxSupportDate >= Date.Today, WorkContext.StatusRegistred.IsSupported, WorkContext.StatusRegistred.IsSupportedExpired)
            End If
        ElseIf hasTrial Then
            _statusRegistred = If(MaxTrialDate >= Date.Now, WorkContext.StatusRegistred.PureTrial, WorkContext.StatusRegistred.PureTrialExpired)
        Else
            _statusRegistred = WorkContext.StatusRegistred.NotRegistred
        End If
    End Sub
#End Region

#Region " Database "
    Private Shared _statusDB As DB.StatusDB = DB.StatusDB.NotExist
    Private Shared _statusKnown As Boolean = False

    ''' <summary>The database's own status (DB.GetStatusDB), read again when refresh is set or not yet known.</summary>
    Public Shared Function CheckDatabase(ByVal refresh As Boolean) As DB.StatusDB
        If refresh OrElse Not _statusKnown Then
            _statusDB = DB.GetStatusDB()
            _statusKnown = True
        End If
        Return _statusDB
    End Function

    ''' <summary>
    ''' The status as the login reads it: LackAuthentifications (ready, a user must log in), Valid
    ''' (the database must be brought up to this version first), or the database's own status.
    ''' </summary>
    Public Shared Function StatusDB(ByVal refresh As Boolean) As DB.StatusDB
        Select Case CheckDatabase(refresh)
            Case DB.StatusDB.Online, DB.StatusDB.EmptyMaganer
                Return DB.StatusDB.LackAuthentifications
            Case DB.StatusDB.Old
                Return DB.StatusDB.Valid
            Case Else
                Return _statusDB
        End Select
    End Function

    ''' <summary>The status as the settings window reads it: Full for a database holding the schema.</summary>
    Public Shared Function GetStatusDB(ByVal refresh As Boolean) As DB.StatusDB
        Select Case CheckDatabase(refresh)
            Case DB.StatusDB.Online, DB.StatusDB.EmptyMaganer
                Return DB.StatusDB.Full
            Case Else
                Return _statusDB
        End Select
    End Function

    ''' <summary>The status as the licence manager reads it: WorkDB for a database it can add managers to.</summary>
    Public Shared Function GetDBStatus(ByVal refresh As Boolean) As DB.StatusDB
        Select Case CheckDatabase(refresh)
            Case DB.StatusDB.Online, DB.StatusDB.EmptyMaganer
                Return DB.StatusDB.WorkDB
            Case Else
                Return _statusDB
        End Select
    End Function

    ''' <summary>Forgets the known status, so the next question reads the (possibly changed) database again.</summary>
    Public Shared Sub CheckChangeDB()
        _statusKnown = False
    End Sub

    ''' <summary>The version of the database the program works on.</summary>
    Public Shared ReadOnly Property ConnectedDBVersion As GARTAROVersion
        Get
            Return GALRIRIX.GARTARO.DBUpdate.Controllers.DBUpdateController.GetDBVersion(DB.g_Connection)
        End Get
    End Property

    ''' <summary>The version of the database this program needs.</summary>
    Public Shared ReadOnly Property DBVersionApp As GARTAROVersion
        Get
            Return GALRIRIX.GARTARO.DBUpdate.Controllers.DBUpdateController.GetLastDBVersion()
        End Get
    End Property

    ''' <summary>The version of the main database (the one the settings name, also while a local copy
    ''' is worked on); its Version is Nothing when the main database can't be read.</summary>
    Public Shared ReadOnly Property DBMasterVersion As GARTAROVersion
        Get
            Try
                Using conn = DB.GetMSAccessConnection(Settings.Instance.ADBPath)
                    conn.Open()
                    Return GALRIRIX.GARTARO.DBUpdate.Controllers.DBUpdateController.GetDBVersion(conn)
                End Using
            Catch ex As Exception
                Return New GARTAROVersion(String.Empty)
            End Try
        End Get
    End Property

    ''' <summary>Every release of the program with the database version it brings.</summary>
    Public Shared Function GetAllReleases() As List(Of VersionRelease)
        Return GALRIRIX.GARTARO.DBUpdate.Controllers.DBUpdateController.GetReleaseVersions.ToList()
    End Function
#End Region

#Region " SQL trace "
    Private Shared ReadOnly _sqlLog As log4net.ILog = log4net.LogManager.GetLogger(GetType(DBCommon))
    Private Shared _sqlTraceLevel As log4net.Core.Level

    ''' <summary>Silences the data layer's log (its SQL trace) (while the licence manager works with its own records).</summary>
    Public Shared Sub SqlTracerOff()
        Dim logger = CType(_sqlLog.Logger, log4net.Repository.Hierarchy.Logger)
        If _sqlTraceLevel Is Nothing Then _sqlTraceLevel = If(logger.Level, log4net.Core.Level.All)
        logger.Level = log4net.Core.Level.Off
    End Sub

    Public Shared Sub SqlTracerOn()
        If _sqlTraceLevel Is Nothing Then Return
        CType(_sqlLog.Logger, log4net.Repository.Hierarchy.Logger).Level = _sqlTraceLevel
        _sqlTraceLevel = Nothing
    End Sub
#End Region

End Class
End Namespace
