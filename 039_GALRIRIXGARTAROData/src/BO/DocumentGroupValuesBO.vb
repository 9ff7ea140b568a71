' Reads which groups the templates belong to, either as bare DocumentGroupValues rows or, through
' TemplateSql, joined with the template, its group and each action and procedure type linked to
' it. Each reader passes its clause and arguments to Load, which fills a fresh set and wraps
' failures in a BOException. GetTemplatesByProcedureID also trims the loaded set in memory against
' DocumentGroupBO's builders' groups. The joins can give one template several rows, and
' RemoveDuplicateDocuments thins such a set in place.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The groups of the templates (DocumentGroupValues), read with the template, the action and
    ''' the procedure type each one serves (ActionDocument). Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class DocumentGroupValuesBO

        ''' <summary>
        ''' The inner join drops group rows whose template is gone. The left joins give one row per
        ''' action link, and a template with no link still gives one row, with null action and
        ''' procedure fields. The template's name fills both documentname and name.
        ''' </summary>
        Private Const TemplateSql As String =
            "SELECT DG.document_id, DG.documentgroup_id, AD.procedure_id, AD.action_id, D.name AS documentname, D.name AS name, " &
            "D.custom AS customdoc, A.name AS actionname, D.extend, D.template, D.description AS docdescription, D.excluded, " &
            "D.ref_document_id, AD.custom AS customactiondoc, G.name AS groupname, A.priority AS actionpriority, P.name AS procname " &
            "FROM DocumentGroupValues DG JOIN Document D ON D.document_id = DG.document_id " &
            "LEFT JOIN DocumentGroup G ON G.documentgroup_id = DG.documentgroup_id " &
            "LEFT JOIN ActionDocument AD ON AD.document_id = DG.document_id LEFT JOIN ActionList A ON A.action_id = AD.action_id LEFT JOIN ProcedureList P ON P.procedure_id = AD.procedure_id "
        ''' <summary>
        ''' Rows sort by action priority, then by template name. The leading space lets this follow
        ''' any WHERE clause.
        ''' </summary>
        Private Const OrderSql As String = " ORDER BY A.priority, D.name"

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal sql As String, ByVal ParamArray args() As Object) As DocumentGroupValuesDS
            Try
                Dim ds As New DocumentGroupValuesDS()
                DataAccess.Fill(ds.DocumentGroupValues, sql, Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении групп шаблонов", ex)
            End Try
        End Function

        Public Shared Function GetAll() As DocumentGroupValuesDS
            ' Reads only the table's own columns, with none of the joined template or action
            ' fields.
            Return Load("SELECT * FROM DocumentGroupValues")
        End Function

        Public Shared Function GetByDocumentId(ByVal documentId As Guid) As DocumentGroupValuesDS
            Return Load("SELECT * FROM DocumentGroupValues WHERE document_id = @p0", documentId)
        End Function

        ''' <summary>Puts the template into the group (once).</summary>
        Public Shared Sub Insert(ByVal documentId As Guid, ByVal groupId As Guid)
            ' ON CONFLICT DO NOTHING skips the insert instead of failing when a unique constraint
            ' of the table already holds the pair.
            DataAccess.Execute("INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", Nothing, documentId, groupId)
        End Sub

        ''' <summary>The template's first group row, with its action; Nothing if it is in no group.</summary>
        Public Shared Function GetRowByDocumentId(ByVal documentId As Guid) As DocumentGroupValuesDS.DocumentGroupValuesRow
            ' Only the first row of the ordered query is kept, the one whose action sorts first by
            ' priority.
            Return Load(TemplateSql & "WHERE DG.document_id = @p0" & OrderSql, documentId).DocumentGroupValues.FirstOrDefault()
        End Function

        Public Shared Function GetByDocumentIdAndActionID(ByVal documentId As Guid, ByVal actionId As Guid) As DocumentGroupValuesDS
            ' The condition on AD.action_id leaves out templates with no action link, even though
            ' the join is a left one.
            Return Load(TemplateSql & "WHERE DG.document_id = @p0 AND AD.action_id = @p1" & OrderSql, documentId, actionId)
        End Function

        Public Shared Function GetTemplatesByGroupID(ByVal procedureId As Guid, ByVal groupId As Guid) As DocumentGroupValuesDS
            Return Load(TemplateSql & "WHERE AD.procedure_id = @p0 AND DG.documentgroup_id = @p1" & OrderSql, procedureId, groupId)
        End Function

        ''' <summary>The procedure type's templates: custom and/or standard ones, builders' groups only or without them.</summary>
        Public Shared Function GetTemplatesByProcedureID(ByVal procedureId As Guid, ByVal custom As Boolean, ByVal standard As Boolean, ByVal builders As Boolean) As DocumentGroupValuesDS
            ' @p1 admits custom templates and @p2 standard ones, and a null custom flag counts as
            ' standard. Both False gives an empty set; both True gives every template of the
            ' procedure type.
            Dim ds = Load(TemplateSql & "WHERE AD.procedure_id = @p0 AND ((COALESCE(D.custom, false) AND @p1) OR (NOT COALESCE(D.custom, false) AND @p2))" & OrderSql,
                          procedureId, custom, standard)
            Dim buildings = DocumentGroupBO.DocumentsOnBuildings
            ' A row is removed when being in a builders' group differs from builders. With
            ' builders False a row of group 14 goes; with True every row outside groups 14 and 15
            ' goes. The rows are copied to a list first so they can be removed while looping.
            For Each row In ds.DocumentGroupValues.Where(Function(r) buildings.Contains(r.documentgroup_id) <> builders).ToList()
                ds.DocumentGroupValues.Rows.Remove(row)
            Next
            Return ds
        End Function

        ''' <summary>Every template, with the excluded ones or without them.</summary>
        Public Shared Function GetTemplates(ByVal withExcluded As Boolean) As DocumentGroupValuesDS
            ' With withExcluded True every template is read. Otherwise only templates not excluded
            ' are read, and a null flag counts as not excluded.
            Return Load(TemplateSql & "WHERE @p0 OR NOT COALESCE(D.excluded, false)" & OrderSql, withExcluded)
        End Function

        Public Shared Function GetTemplatesByCustomDoc(ByVal custom As Boolean, ByVal excluded As Boolean) As DocumentGroupValuesDS
            Return Load(TemplateSql & "WHERE COALESCE(D.custom, false) = @p0 AND COALESCE(D.excluded, false) = @p1" & OrderSql, custom, excluded)
        End Function

        ''' <summary>Keeps one row per template (per template and action when grouped by action).</summary>
        Public Shared Sub RemoveDuplicateDocuments(ByVal ds As DocumentGroupValuesDS, ByVal groupByAction As Boolean)
            Dim seen As New HashSet(Of String)
            For Each row In ds.DocumentGroupValues.ToList()
                ' A row with no action is keyed by its template id alone, so such rows of one
                ' template collapse to one even when grouping by action. The first row of each
                ' key, in the set's order, survives.
                Dim key = row.document_id.ToString() & If(groupByAction AndAlso Not row.Isaction_idNull(), row.action_id.ToString(), "")
                If Not seen.Add(key) Then ds.DocumentGroupValues.Rows.Remove(row)
            Next
            ' Every remaining row then reads as unchanged, so a later save of the set writes none
            ' of them.
            ds.AcceptChanges()
        End Sub

    End Class

End Namespace
