' Reads and edits the links between procedure types, actions and document templates in
' ActionDocument. Every read goes through Load, which joins the procedure, action and document
' names onto each link and sorts by action priority, then document name. Each write is one
' statement. Read failures are thrown as BOException, AddDocumentToAction reports failure through
' errorMessage instead of throwing, and Delete lets errors through unwrapped.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>Which templates serve which action of a procedure type (ActionDocument). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ActionDocumentBO

        ''' <summary>
        ''' The LEFT JOINs keep a link whose procedure, action or document row is missing; the
        ''' joined columns of that link are then null.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT AD.*, P.name AS p_name, P.shortname AS p_shortname, A.name AS a_name, A.priority AS a_priority, D.name AS d_name, " &
            "D.custom AS is_custom, D.type AS doctype FROM ActionDocument AD LEFT JOIN ProcedureList P ON P.procedure_id = AD.procedure_id " &
            "LEFT JOIN ActionList A ON A.action_id = AD.action_id LEFT JOIN Document D ON D.document_id = AD.document_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ActionDocumentDS
            Try
                Dim ds As New ActionDocumentDS()
                ' The where text is pasted in before ORDER BY, so it must be empty or begin with
                ' WHERE, and its @p0, @p1 placeholders match args in order.
                DataAccess.Fill(ds.ActionDocument, SelectSql & where & " ORDER BY A.priority, D.name", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении документов мероприятий", ex)
            End Try
        End Function

        Public Shared Function GetAll() As ActionDocumentDS
            ' An empty filter with no arguments returns the links of every procedure type.
            Return Load("", Nothing)
        End Function

        Public Shared Function GetByAction(ByVal procedureId As Guid, ByVal actionId As Guid) As ActionDocumentDS
            Return Load("WHERE AD.procedure_id = @p0 AND AD.action_id = @p1", Nothing, procedureId, actionId)
        End Function

        Public Shared Function GetByDocumentAndProcedure(ByVal procedureId As Guid, ByVal documentId As Guid) As ActionDocumentDS
            Return Load("WHERE AD.procedure_id = @p0 AND AD.document_id = @p1", Nothing, procedureId, documentId)
        End Function

        Public Shared Function GetByDocumentId(ByVal documentId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ActionDocumentDS
            Return Load("WHERE AD.document_id = @p0", trans, documentId)
        End Function

        ''' <summary>Ties the template to the action; False with the reason when it already is.</summary>
        Public Shared Function AddDocumentToAction(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByRef errorMessage As String) As Boolean
            Try
                ' ON CONFLICT DO NOTHING turns a unique-constraint clash into zero affected rows
                ' instead of an error, and zero is read as the link already existing; custom is
                ' always stored as true here.
                If DataAccess.Execute("INSERT INTO ActionDocument (procedure_id, action_id, document_id, custom) VALUES (@p0, @p1, @p2, true) ON CONFLICT DO NOTHING",
                                      Nothing, procedureId, actionId, documentId) = 0 Then
                    errorMessage = "Документ уже добавлен к этому мероприятию"
                    Return False
                End If
                Return True
            Catch ex As Exception
                ' Other errors are returned as their message, not thrown, so callers must check
                ' the result.
                errorMessage = ex.Message
                Return False
            End Try
        End Function

        Public Shared Sub Delete(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid)
            ' A link that is not there affects no rows and raises nothing.
            DataAccess.Execute("DELETE FROM ActionDocument WHERE procedure_id = @p0 AND action_id = @p1 AND document_id = @p2", Nothing, procedureId, actionId, documentId)
        End Sub

    End Class

End Namespace
