' Gathers the data for the buildings registry report from a manager procedure id. The constructor
' loads the procedure id, close date and manager name, and sets the optional creditor. Only then
' does it build the RegistryBuildingsFacade from the manager procedure id, registry date and
' creditor id.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Public Class RegistryBuildingsContext

    Public Property ProcedureId As Guid
    Public Property RegistryDate As DateTime
    Public Property CloseDate As DateTime
    Public Property ManagerName As String
    Public Property IsOldHolder As Boolean = False
    Public Property OldHolderName As String
    Public Property Registry As RegistryBuildingsFacade
    Private _creditorid As Guid
    Public Property CreditorName As String = String.Empty
    ''' <summary>
    ''' A non-empty creditor id marks an extract for that one creditor; Guid.Empty means no creditor
    ''' was given.
    ''' </summary>
    Public ReadOnly Property IsExtract As Boolean
        Get
            Return _creditorid <> Guid.Empty
        End Get
    End Property

    Public Sub New(ByVal manProcId As Guid, ByVal regdate As DateTime, ByVal _isoldholder As Boolean, _
                   ByVal oldholder As String, Optional ByVal credId As Guid = Nothing)

        Dim manprocds = ManagerProcedureBO.GetByManProcId(manProcId, Nothing)
        Dim manproc = manprocds.ManagerProcedure(0)
        Me.ProcedureId = manproc.procedure_id
        Me.RegistryDate = regdate
        Me.CloseDate = ManagerProcedureBO.GetRegistryDateClosed(manproc)
        Me.OldHolderName = oldholder
        Me.IsOldHolder = _isoldholder
        Me.ManagerName = Common.StringUtils.FullName(manproc.m_firstname, manproc.m_middlename, manproc.m_lastname)
        ' Must run before the facade is built, since it sets the _creditorid passed to it; an
        ' omitted credId is Guid.Empty and leaves CreditorName empty.
        SetCreditorId(credId)
        Me.Registry = New RegistryBuildingsFacade(manProcId, Me.RegistryDate, _creditorid)

    End Sub

    Private Sub SetCreditorId(ByVal id As Guid)
        Me._creditorid = id
        If Me.IsExtract Then
            Me.CreditorName = Data.BO.ContactBO.GetContactName(Me._creditorid, False, True)
        End If

    End Sub

End Class
