' Lists procedures with their debtor and procedure type, for the whole database or for one
' manager. Both methods append their tail to SelectSql, whose WHERE ends in a space so "ORDER BY"
' or "AND ..." can follow directly. @p0 is showClosed: True lets closed procedures through, False
' keeps those whose closed flag is false or NULL.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The list of procedures with their debtor, as the procedure list shows it.</summary>
    Public NotInheritable Class ViewManagerProcedureListBO

        ''' <summary>
        ''' The LEFT JOINs keep a procedure that lacks a debtor or procedure type row, leaving those
        ''' columns NULL; d_shortname repeats D.name.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT MP.manproc_id, MP.manager_id, MP.procedure_id, MP.deptor_id, COALESCE(MP.closed, false) AS closed, P.name AS procedure_type_name, " &
            "D.name AS d_name, D.name AS d_shortname, D.last_name AS d_lastname, D.first_name AS d_firstname, D.middle_name AS d_middlename, " &
            "D.inn, D.ogrn, D.snils, D.region1, D.city FROM ManagerProcedure MP LEFT JOIN Deptor D ON D.deptor_id = MP.deptor_id " &
            "LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id WHERE (@p0 OR NOT COALESCE(MP.closed, false)) "

        Private Sub New()
        End Sub

        Public Shared Function GetManagerProcedureList(ByVal showClosed As Boolean) As viewManagerProcedureListDS
            Dim ds As New viewManagerProcedureListDS()
            DataAccess.Fill(ds.ViewManagerProcedureList, SelectSql & "ORDER BY D.name", Nothing, showClosed)
            Return ds
        End Function

        Public Shared Function GetManagerProcedureListByManager(ByVal showClosed As Boolean, ByVal managerId As Guid) As viewManagerProcedureListDS
            Dim ds As New viewManagerProcedureListDS()
            ' managerId binds to @p1 after showClosed at @p0; rows sort by debtor name.
            DataAccess.Fill(ds.ViewManagerProcedureList, SelectSql & "AND MP.manager_id = @p1 ORDER BY D.name", Nothing, showClosed, managerId)
            Return ds
        End Function

    End Class

End Namespace
