' Contract for storing creditors' representatives per debtor: read by debtor and creditor contact,
' create from a registration model under a debtor and procedure, and update or delete by id, with
' the last two reporting whether a row was affected.
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

Namespace GARTARO.CreditorMeetings.Core.Interfaces
''' <summary>The representatives of the debtor's creditors (CreditorRepresentativeController).</summary>
Public Interface ICreditorRepresentativeController
    Function GetByDebtorIdByCreditorContactId(ByVal debtorId As Guid, ByVal creditorContactId As Guid) As List(Of CreditorRepresentative)
    Function CreateRepresentative(ByVal representative As CreditorRepresentativeRegister, ByVal debtorId As Guid, ByVal manProcId As Guid) As CreditorRepresentative
    Function UpdateRepresentative(ByVal representative As CreditorRepresentative) As Boolean
    Function DeleteRepresentativeById(ByVal representativeId As Guid) As Boolean
End Interface
End Namespace
