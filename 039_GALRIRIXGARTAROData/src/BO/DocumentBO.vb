' Reads and saves the document templates and works out which meeting a template serves. The
' readers share Load, which fills a fresh set and wraps any failure in a BOException. GetRowById
' and GetNameById narrow GetById to one row or to its name. GetAssemblyTypeByDocumentGroup
' combines DocumentGroupValuesBO's rows with DocumentGroupBO's group lists. InsertCustom and
' DeleteCustom handle the user's own templates, writing fixed column values on insert and removing
' them with one multi-table delete.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The document templates (Document). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class DocumentBO

        ''' <summary>Document.type of the letterheads a manager chooses from (after DocumentType Portrait and Registry).</summary>
        Public Const HeaderType As Integer = 2

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal sql As String, ByVal ParamArray args() As Object) As DocumentDS
            Try
                Dim ds As New DocumentDS()
                DataAccess.Fill(ds.Document, sql, Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении шаблонов документов", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal documentId As Guid) As DocumentDS
            Return Load("SELECT * FROM Document WHERE document_id = @p0", documentId)
        End Function

        ''' <summary>The template's row, Nothing if there is none.</summary>
        Public Shared Function GetRowById(ByVal documentId As Guid) As DocumentDS.DocumentRow
            ' FirstOrDefault gives Nothing for an id with no row, which GetNameById relies on.
            Return GetById(documentId).Document.FirstOrDefault()
        End Function

        Public Shared Function GetNameById(ByVal documentId As Guid) As String
            Dim row = GetRowById(documentId)
            ' A missing template and a null name both give an empty string, so the caller can't
            ' tell them apart.
            Return If(row Is Nothing OrElse row.IsnameNull(), String.Empty, row.name)
        End Function

        Public Shared Function GetByName(ByVal name As String) As DocumentDS
            ' Names are compared exactly, and every template of that name comes back.
            Return Load("SELECT * FROM Document WHERE name = @p0", name)
        End Function

        Public Shared Function GetHeaders() As DocumentDS
            Return Load("SELECT * FROM Document WHERE type = @p0 ORDER BY name", HeaderType)
        End Function

        ''' <summary>The templates the procedure type ties to the action (ActionDocument).</summary>
        Public Shared Function GetDocListByAction(ByVal procedureId As Guid, ByVal actionId As Guid) As DocumentDS
            ' The inner join leaves out templates with no link to the action. A template linked
            ' twice for the same procedure type and action appears twice.
            Return Load("SELECT D.* FROM Document D JOIN ActionDocument AD ON AD.document_id = D.document_id " &
                        "WHERE AD.procedure_id = @p0 AND AD.action_id = @p1 ORDER BY D.name", procedureId, actionId)
        End Function

        ''' <summary>Which meeting the template's group belongs to (DocumentGroupBO's lists).</summary>
        Public Shared Function GetAssemblyTypeByDocumentGroup(ByVal documentId As Guid) As AssemblyType
            ' A template may sit in several groups, so every group id is collected before any
            ' check.
            Dim groups = DocumentGroupValuesBO.GetByDocumentId(documentId).DocumentGroupValues.Select(Function(r) r.documentgroup_id).ToList()
            ' The order of the checks settles overlaps. A template in groups 11 and 14 counts as
            ' the committee's, and one in 12 and 14 as the workers'. A template in no group, or
            ' only in groups 10 or 13, falls through to the creditors' meeting.
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnCommCreditors.Contains(g)) Then Return AssemblyType.CommitteeCreditor
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(g)) Then Return AssemblyType.WorkerAssembly
            If groups.Any(Function(g) DocumentGroupBO.DocumentsOnBuildings.Contains(g)) Then Return AssemblyType.BuilderAssembly
            Return AssemblyType.CreditorAssembly
        End Function

        Public Shared Sub Update(ByVal ds As DocumentDS)
            Try
                DataAccess.Update(ds.Document)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении шаблона документа", ex)
            End Try
        End Sub

        ''' <summary>A new template of the user's own (custom, Word) of the name and stored file; returns its id.</summary>
        Public Shared Function InsertCustom(ByVal name As String, ByVal template As String) As Guid
            Dim documentId As Guid = Guid.NewGuid()
            Try
                ' The new template gets type 0, custom true and extend 'word', with mail_type 0
                ' and the other flags false. Its id is made beforehand so it can be returned.
                DataAccess.Execute("INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, custom, extend, onblank, excluded) " &
                                   "VALUES (@p0, 0, @p1, @p2, false, false, 0, true, 'word', false, false)", Nothing, documentId, name, template)
                Return documentId
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении шаблона документа", ex)
            End Try
        End Function

        ''' <summary>Deletes a template of the user's own (only such) with its groups and its links to actions.</summary>
        Public Shared Sub DeleteCustom(ByVal documentId As Guid)
            Try
                ' All three deletes run as one statement. The group and action-link deletes take
                ' their ids from what D removed, and D removes only a custom row. So the id of a
                ' standard template leaves all three tables untouched.
                DataAccess.Execute("WITH D AS (DELETE FROM Document WHERE document_id = @p0 AND custom RETURNING document_id), " &
                                   "G AS (DELETE FROM DocumentGroupValues WHERE document_id IN (SELECT document_id FROM D)) " &
                                   "DELETE FROM ActionDocument WHERE document_id IN (SELECT document_id FROM D)", Nothing, documentId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении шаблона документа", ex)
            End Try
        End Sub

    End Class

End Namespace
