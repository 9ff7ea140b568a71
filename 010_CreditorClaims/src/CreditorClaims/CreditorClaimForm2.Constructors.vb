Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm2

        ''' <summary>
        ''' Opens the stored claim claimId of the procedure manprocId. forceCreate saves the edits as
        ''' a new claim cloned from it; creditorLocked
        ''' keeps the creditor; readOnlyView shows the claim locked; openedOutcomeId is the expense
        ''' whose window is already open (its repayment can't be deleted here).
        ''' </summary>
        Public Sub New(ByVal claimId As Guid, ByVal manprocId As Guid, ByVal forceCreate As Boolean, ByVal creditorLocked As Boolean, ByVal readOnlyView As Boolean, ByVal openedOutcomeId As Guid)
            Me.New(manprocId)
            Me.ClaimId = claimId
            _forceCreate = forceCreate
            _isCreditorLocked = creditorLocked
            _isHistoryLoaded = readOnlyView
            _collateralId = openedOutcomeId
            If Settings.Instance.ASaveLog Then _commentText = If(forceCreate, "Создана запись ", "Изменена запись ")
        End Sub

        ''' <summary>
        ''' A new claim in queue and part, as the queue choice opens it: isPercentPart for the part
        ''' of a claim's percents (its claim baseClaimId is chosen in the list), the creditor, and the
        ''' texts the new claim starts with.
        ''' </summary>
        Public Sub New(ByVal manprocId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal isPercentPart As Boolean, ByVal contactId As Guid, ByVal baseClaimId As Guid, ByVal include As Boolean,
                       ByVal dateIn As String, ByVal reasonText As String, ByVal claimDate As String, ByVal documentText As String, ByVal receiptDate As String, ByVal commentText As String, ByVal commitmentText As String)
            Me.New(manprocId, queue, part, contactId, documentText, include, reasonText, dateIn, claimDate, receiptDate)
            _isCreditorSelected = isPercentPart
            _contactId = baseClaimId
            _emailText = commentText
            _addressText = commitmentText
        End Sub

        ''' <summary>A new claim of the creditor contactId in queue and part, with the texts it starts with.</summary>
        Public Sub New(ByVal manprocId As Guid, ByVal queue As Integer, ByVal part As Integer, ByVal contactId As Guid, ByVal documentText As String, ByVal include As Boolean,
                       ByVal reasonText As String, ByVal dateIn As String, ByVal claimDate As String, ByVal receiptDate As String)
            Me.New(manprocId)
            Me.Queue = queue
            Me.Part = part
            Me.ContactId = contactId
            _isEditing = contactId <> Guid.Empty
            _isCreditorLocked2 = _isEditing
            _creditorNameText = documentText
            _isCoOwned = include
            _creditorInnText = reasonText
            _creditorOgrnText = dateIn
            _claimNumberText = claimDate
            _creditorNumberText = receiptDate
            If Settings.Instance.ASaveLog Then _commentText = "Создана запись "
        End Sub

        Private Sub New(ByVal manprocId As Guid)
            Me.New()
            Me.ManprocId = manprocId
            _managerProcedureRow = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
            _creditorIdentifier = _managerProcedureRow.procedure_id
            ' The debtor is a builder: the claim's title, repayment category and queue choice read it.
            _isAmountValid = DeptorBO.IsBuilder(_managerProcedureRow.deptor_id)
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manprocId)
            End If
        End Sub

        ''' <summary>A claim not stored yet; a forced creation (_forceCreate) is tested beside it.</summary>
        Private ReadOnly Property IsNew As Boolean
            Get
                Return ClaimId = Guid.Empty
            End Get
        End Property

        ''' <summary>The claim as the form holds it (saved on OK).</summary>
        Public ReadOnly Property ClaimRow As CreditorRegistryDS.CreditorClaimRow
            Get
                Return _registryData.CreditorClaim.FirstOrDefault()
            End Get
        End Property

    End Class
End Namespace
