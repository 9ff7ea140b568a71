' Reads and saves the specialists engaged in one manager procedure, and formats their contract
' details for display. Load is the single read path: it appends a WHERE fragment to a query joined
' to Contact, sorts by queue and then starting date, and wraps any failure in a BOException. New
' rows get their id here, but the caller must add them to the table before Create or Update saves
' it. The contractor helper reads the name columns that only this joined query adds.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The specialists a manager engages in a procedure (ManagerProcedureTeam) and their contracts. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ManagerProcedureTeamBO

        ' The specialist with the contact's names.
        Private Const SelectSql As String =
            "SELECT T.*, C.firstname, C.lastname, C.middlename, TRIM(CONCAT_WS(' ', C.lastname, C.firstname, C.middlename)) AS fullname " &
            "FROM ManagerProcedureTeam T LEFT JOIN Contact C ON C.contact_id = T.contact_id "

        ''' <summary>
        ''' Only Shared members are used, so the class is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As ManagerProcedureTeamDS
            Try
                Dim ds As New ManagerProcedureTeamDS()
                ' The fragment is appended straight after the trailing space of SelectSql and must
                ' start with WHERE; its @p0, @p1 … placeholders match args by position.
                DataAccess.Fill(ds.ManagerProcedureTeam, SelectSql & where & " ORDER BY T.queue, T.starting_date", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении привлеченных специалистов", ex)
            End Try
        End Function

        Public Shared Function GetAll(ByVal manprocId As Guid) As ManagerProcedureTeamDS
            ' Every specialist of one procedure; the table is empty when there are none.
            Return Load("WHERE T.manproc_id = @p0", manprocId)
        End Function

        Public Shared Function GetById(ByVal teamId As Guid) As ManagerProcedureTeamDS
            ' A whole DataSet is returned, so callers take the row from its table, which is empty
            ' for an unknown id.
            Return Load("WHERE T.team_id = @p0", teamId)
        End Function

        ''' <summary>A new row with its own id; the caller adds it to the table.</summary>
        Public Shared Function NewManagerProcedureTeamRow(ByVal ds As ManagerProcedureTeamDS) As ManagerProcedureTeamDS.ManagerProcedureTeamRow
            Dim row = ds.ManagerProcedureTeam.NewManagerProcedureTeamRow()
            ' The key is set now because the row is not added to the table; only rows the caller
            ' adds reach Create or Update.
            row.team_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Copies the specialist's values (not the id) into the target row and returns it.</summary>
        Public Shared Function CloneManProcTeam(ByVal source As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal target As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As ManagerProcedureTeamDS.ManagerProcedureTeamRow
            For Each column As DataColumn In source.Table.Columns
                ' The target keeps its own team_id, and columns the target lacks are skipped. A
                ' joined column such as fullname is copied only when the target table has it too.
                If column.ColumnName <> "team_id" AndAlso target.Table.Columns.Contains(column.ColumnName) Then target(column.ColumnName) = source(column)
            Next
            Return target
        End Function

        Public Shared Sub Create(ByVal ds As ManagerProcedureTeamDS, Optional ByVal trans As IDbTransaction = Nothing)
            ' Create adds nothing beyond Update.
            Update(ds, trans)
        End Sub

        Public Shared Sub Update(ByVal ds As ManagerProcedureTeamDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.ManagerProcedureTeam, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении привлеченного специалиста", ex)
            End Try
        End Sub

        Public Shared Function Delete(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As Boolean
            Try
                ' The row is deleted in the database but stays in its DataSet; False means no row
                ' had that id.
                Return DataAccess.Execute("DELETE FROM ManagerProcedureTeam WHERE team_id = @p0", Nothing, row.team_id) > 0
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении привлеченного специалиста", ex)
            End Try
        End Function

        ''' <summary>Who the contract is with: the full name, or the last name and initials.</summary>
        Public Shared Function SafeGetContractor(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal fullName As Boolean) As String
            ' fullname comes from CONCAT_WS, which skips NULL parts, so lastname "A", firstname
            ' "B" and no middle name give "A B".
            If fullName Then Return DBCommon.StringDBValue(row, "fullname")
            Return DeptorBO.ShortPersonName(DBCommon.StringDBValue(row, "lastname"), DBCommon.StringDBValue(row, "firstname"), DBCommon.StringDBValue(row, "middlename"))
        End Function

        ''' <summary>The contract's term: "с ... по ..." (the end as described when it has no date).</summary>
        Public Shared Function SafeGetContractLine(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            Dim parts As New List(Of String)
            ' Each set part adds one piece, and the pieces are joined with spaces. With only a
            ' start date and the description "X", the result is "с <start> X"; with nothing set,
            ' it is "".
            If Not row.IsNull("starting_date") Then parts.Add("с " & DBCommon.StringDBValue(row, "starting_date"))
            If Not row.IsNull("expiration_date") Then
                parts.Add("по " & DBCommon.StringDBValue(row, "expiration_date"))
            ElseIf DBCommon.StringDBValue(row, "expiration_desc") <> "" Then
                parts.Add(DBCommon.StringDBValue(row, "expiration_desc"))
            End If
            Return String.Join(" ", parts)
        End Function

        ''' <summary>The contract's amount with two decimals, in thousands when asked; "" when not set.</summary>
        Public Shared Function SafeGetContractAmount(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal thousand As Boolean) As String
            If row.IsNull("amount") Then Return String.Empty
            Dim amount = CDec(row("amount"))
            ' With thousand set, 1234567.891 becomes 1234.567891 and is shown in ru-RU style as 1
            ' 234,57.
            Return If(thousand, amount / 1000D, amount).ToString("N2", Globalization.CultureInfo.GetCultureInfo("ru-RU"))
        End Function

    End Class

End Namespace
