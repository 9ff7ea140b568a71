' Builds a plain two-column DataTable of user and procedure ids whose composite primary key
' refuses a duplicate pair; there are no typed accessors and no DbTableName.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The procedures users are bound to (UserProcedure: user_id, manproc_id).</summary>
    Partial Public Class UserProcedureDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "UserProcedureDS"
            Dim table As New DataTable("UserProcedure")
            table.Columns.Add("user_id", GetType(Guid))
            table.Columns.Add("manproc_id", GetType(Guid))
            table.PrimaryKey = {table.Columns("user_id"), table.Columns("manproc_id")}
            Tables.Add(table)
        End Sub

    End Class

End Namespace
