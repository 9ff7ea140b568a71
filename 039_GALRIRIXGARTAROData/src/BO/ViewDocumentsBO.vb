Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The actions of a manager's procedure with their templates (ViewDocumentsDS): one row per
    ''' action and template, with the template's group, and one row per action whose document
    ''' name is the placeholder the grid shows for adding a template. Pattern: ViewMngProcActionBO.vb.
    ''' </summary>
    Public NotInheritable Class ViewDocumentsBO

        Private Const Columns As String =
            "SELECT MP.manager_id, MP.procedure_id, MP.deptor_id, A.action_id, A.name AS a_name, A.priority AS a_priority, " &
            "COALESCE(A.deadline_desc, '') AS a_deadline, S.planned_date AS a_deadline_date, COALESCE(S.done_action, false) AS a_done, " &
            "COALESCE(S.is_hided, false) AS a_is_hided, COALESCE(A.custom, false) AS a_custom, De.name AS d_name, P.shortname AS p_shortname, "
        Private Const Joins As String =
            "LEFT JOIN ActionStatus S ON S.manproc_id = MP.manproc_id AND S.action_id = A.action_id " &
            "LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id LEFT JOIN Deptor De ON De.deptor_id = MP.deptor_id " &
            "WHERE MP.manproc_id = @p0 AND (NOT COALESCE(A.custom, false) OR S.manproc_id IS NOT NULL)"

        Private Sub New()
        End Sub

        ''' <summary>The rows of the procedure; placeholder names the add-a-template row of each action.</summary>
        Public Shared Function GetByManProcId(ByVal manProcId As Guid, ByVal placeholder As String) As ViewDocumentsDS
            Try
                Dim ds As New ViewDocumentsDS()
                DataAccess.Fill(ds.ViewDocuments,
                    Columns & "AD.document_id AS dd_document_id, COALESCE(AD.custom, false) AS dd_document_custom, Doc.template, Doc.name AS dd_document_name, " &
                    "(SELECT MIN(G.name) FROM DocumentGroupValues GV JOIN DocumentGroup G ON G.documentgroup_id = GV.documentgroup_id WHERE GV.document_id = Doc.document_id) AS g_groupname " &
                    "FROM ManagerProcedure MP JOIN ActionList A ON A.procedure_id = MP.procedure_id " &
                    "JOIN ActionDocument AD ON AD.procedure_id = MP.procedure_id AND AD.action_id = A.action_id JOIN Document Doc ON Doc.document_id = AD.document_id " &
                    Joins & " UNION ALL " &
                    Columns & "NULL, NULL, NULL, @p1, NULL FROM ManagerProcedure MP JOIN ActionList A ON A.procedure_id = MP.procedure_id " &
                    Joins & " ORDER BY a_priority, a_name, dd_document_name", Nothing, manProcId, placeholder)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении документов мероприятий", ex)
            End Try
        End Function

    End Class

End Namespace
