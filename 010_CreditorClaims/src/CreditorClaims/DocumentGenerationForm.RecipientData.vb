Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm

    ''' <summary>
    ''' The mail type and recipient of an archived document (item.SourceId is its template), as
    ''' ResolveDocumentParams finds them from the template and the parameters at hand. isArchive
    ''' tells that the document comes from the archive, as it does for every caller.
    ''' </summary>
    Private Function GetRecipientData(item As ProcedureRecord, ByRef mailType As Integer, ByRef recipientName As String, ByRef recipientAddress As String, isArchive As Boolean) As Boolean
        Dim templateName As String = String.Empty
        Dim creditorName As String = String.Empty
        Return ResolveDocumentParams(item.SourceId, ContextId, CType(_generationContext.paramCache.Props, InternalDS.PropsDataTable), mailType, recipientName, recipientAddress, templateName, creditorName)
    End Function
End Class
End Namespace
