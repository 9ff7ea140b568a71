' Stores creditors' representatives in the CreditorRepresentative table through DataAccess, on the
' connection passed in. Each row keeps the debtor, procedure and creditor contact ids as columns
' for lookup, plus the whole representative serialized as JSON, which is what reads return. Create
' assigns a new id before writing, so the id lives both in the representative_id column and inside
' the JSON.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Member
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace GARTARO.CreditorMeetings.Core
''' <summary>
''' Keeps the representatives of the debtor's creditors in CreditorRepresentative: the debtor, the
''' procedure and the creditor's contact as columns, the representative as the page's JSON.
''' </summary>
Public Class CreditorRepresentativeController
    Implements ICreditorRepresentativeController

    Private ReadOnly _connection As IDbConnection

    Public Sub New(ByVal connection As IDbConnection)
        _connection = connection
    End Sub

    Public Function GetByDebtorIdByCreditorContactId(ByVal debtorId As Guid, ByVal creditorContactId As Guid) As List(Of CreditorRepresentative) Implements ICreditorRepresentativeController.GetByDebtorIdByCreditorContactId
        ' Only the json column is read. Each row's text must be non-null, since CStr on DBNull
        ' throws. When no rows match, the result is an empty list.
        Dim table = DataAccess.Fill(_connection, New DataTable(), "SELECT json FROM CreditorRepresentative WHERE debtor_id = @p0 AND creditor_contact_id = @p1", debtorId, creditorContactId)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) JsonConvert.DeserializeObject(Of CreditorRepresentative)(CStr(r("json")))).ToList()
    End Function

    Public Function CreateRepresentative(ByVal representative As CreditorRepresentativeRegister, ByVal debtorId As Guid, ByVal manProcId As Guid) As CreditorRepresentative Implements ICreditorRepresentativeController.CreateRepresentative
        ' The register model becomes a CreditorRepresentative by a round trip through JSON.
        ' Properties are matched by name, and any without a counterpart stay at their defaults.
        Dim created = JObject.FromObject(representative).ToObject(Of CreditorRepresentative)()
        created.Id = Guid.NewGuid()
        DataAccess.Execute(_connection, "INSERT INTO CreditorRepresentative (representative_id, debtor_id, manproc_id, creditor_contact_id, json) VALUES (@p0, @p1, @p2, @p3, @p4)",
                           created.Id, debtorId, manProcId, created.CreditorContactId, JsonConvert.SerializeObject(created))
        Return created
    End Function

    Public Function UpdateRepresentative(ByVal representative As CreditorRepresentative) As Boolean Implements ICreditorRepresentativeController.UpdateRepresentative
        ' debtor_id and manproc_id are left as they were. Returns False when no row has this id.
        Return DataAccess.Execute(_connection, "UPDATE CreditorRepresentative SET creditor_contact_id = @p1, json = @p2 WHERE representative_id = @p0",
                                  representative.Id, representative.CreditorContactId, JsonConvert.SerializeObject(representative)) > 0
    End Function

    Public Function DeleteRepresentativeById(ByVal representativeId As Guid) As Boolean Implements ICreditorRepresentativeController.DeleteRepresentativeById
        Return DataAccess.Execute(_connection, "DELETE FROM CreditorRepresentative WHERE representative_id = @p0", representativeId) > 0
    End Function
End Class
End Namespace
