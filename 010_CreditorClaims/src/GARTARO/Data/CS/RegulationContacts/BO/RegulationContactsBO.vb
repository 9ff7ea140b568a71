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
End Class
End Namespace
