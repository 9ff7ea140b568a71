' Reads and saves the parameter values stored for a document of a procedure's action. The readers
' fill rows keyed by procedure, action and document, and GetByParam narrows them to one parameter.
' Create and Update both hand the set's pending changes to DataAccess.Update, which writes added,
' changed and deleted rows alike, and wrap failures in a BOException.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The values the parameters of a generated document last had (DocumentParamValues).</summary>
    Public NotInheritable Class DocumentParamValuesBO

        Private Sub New()
        End Sub

        Public Shared Function GetByDocument(ByVal manprocId As Guid, ByVal actionId As Guid, ByVal documentId As Guid) As DocumentParamValuesDS
            Dim ds As New DocumentParamValuesDS()
            DataAccess.Fill(ds.DocumentParamValues, "SELECT * FROM DocumentParamValues WHERE manproc_id = @p0 AND action_id = @p1 AND document_id = @p2",
                            Nothing, manprocId, actionId, documentId)
            Return ds
        End Function

        ''' <summary>Adds to ds the stored value of one parameter of a document.</summary>
        Public Shared Sub GetByParam(ByVal manprocId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal paramId As Guid, ByVal ds As DocumentParamValuesDS)
            ' Fills the caller's set rather than a new one, so calls for several parameters gather
            ' their rows in one set.
            DataAccess.Fill(ds.DocumentParamValues, "SELECT * FROM DocumentParamValues WHERE manproc_id = @p0 AND action_id = @p1 AND document_id = @p2 AND param_id = @p3",
                            Nothing, manprocId, actionId, documentId, paramId)
        End Sub

        Public Shared Sub Create(ByVal ds As DocumentParamValuesDS)
            ' Added rows are written like any other change, so creating and saving are the same
            ' call.
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As DocumentParamValuesDS)
            Try
                DataAccess.Update(ds.DocumentParamValues)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении значений параметров документа", ex)
            End Try
        End Sub

    End Class

End Namespace
