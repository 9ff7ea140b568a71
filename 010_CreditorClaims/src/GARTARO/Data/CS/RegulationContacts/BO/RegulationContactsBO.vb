Imports GALRIRIX.GARTARO.Data

Namespace GARTARO.Data.CS.RegulationContacts.BO
''' <summary>
''' The regulatory bodies (КО) a procedure's requests go to. Finding the body that serves a place
''' is a request to the address service at the link given, which can't be reached here (see
''' stubs/Interop.Probili.ProbiliClient): it answers nothing found.
''' </summary>
Partial Public Class RegulationContactsBO

    Private ReadOnly _connection As IDbConnection
    Private ReadOnly _serviceLink As String
    Private ReadOnly _licenseId As String

    Public Sub New(ByVal connection As IDbConnection, ByVal serviceLink As String, ByVal licenseId As String)
        _connection = connection
        _serviceLink = serviceLink
        _licenseId = licenseId
    End Sub

    ''' <summary>The regulatory body the address service gives for the value (JSON); empty when it gives none.</summary>
    Public Function GetRegulationContactFromProbili(ByVal value As String) As String
        Return String.Empty
    End Function

    ''' <summary>The regulatory body of the kind (contactType) the address service gives for the value (JSON); empty when it gives none.</summary>
    Public Function GetRegulationContactByTypeFromProbili(ByVal value As String, ByVal contactType As String) As String
        Return String.Empty
    End Function

    ''' <summary>The debtor's stored regulatory bodies (JSON list).</summary>
    Public Function GetContactListByDebtor(ByVal debtorId As Guid) As String
        Return ToJson(DataAccess.Fill(_connection, New DataTable(), "SELECT * FROM RegulationContact WHERE deptor_id = @p0 ORDER BY contact_type, post_index", debtorId))
    End Function

    ''' <summary>The debtor's stored regulatory bodies of the kind (JSON list).</summary>
    Public Function GetContactListByDebtorByType(ByVal debtorId As Guid, ByVal contactType As String) As String
        Return ToJson(DataAccess.Fill(_connection, New DataTable(), "SELECT * FROM RegulationContact WHERE deptor_id = @p0 AND contact_type = @p1 ORDER BY post_index", debtorId, contactType))
    End Function

    ''' <summary>
    ''' Stores for the debtor the body of the kind that serves the post index, as the address service
    ''' gives it, and answers the debtor's bodies of that kind (JSON list).
    ''' </summary>
    Public Function CreateRegulationContact(ByVal contactType As String, ByVal postIndex As String, ByVal debtorId As Guid, ByVal managerId As Guid) As String
        DataAccess.Execute(_connection, "INSERT INTO RegulationContact (contact_id, deptor_id, manager_id, contact_type, post_index, contact) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                           Guid.NewGuid(), debtorId, managerId, contactType, postIndex, GetRegulationContactByTypeFromProbili(postIndex, contactType))
        Return GetContactListByDebtorByType(debtorId, contactType)
    End Function

    Private Shared Function ToJson(ByVal contacts As DataTable) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(contacts.Rows.Cast(Of DataRow)().Select(Function(row) New With {
            .id = row("contact_id"), .contactType = row("contact_type"), .postIndex = row("post_index"), .contact = row("contact")}))
    End Function
End Class
End Namespace
