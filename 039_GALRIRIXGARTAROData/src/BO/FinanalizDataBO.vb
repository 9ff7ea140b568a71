' Reads, saves and deletes the figures of financial analyses, and smooths one row of a loaded
' table. The readers share Load, which orders rows by reporting date and wraps failures in a
' BOException. GetActive picks its analysis through the Finanaliz table.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The figures of the financial analyses (Finanaliz_data), one row per reporting date. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class FinanalizDataBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As FinanalizDataDS
            Try
                Dim ds As New FinanalizDataDS()
                DataAccess.Fill(ds.FinanalizData, "SELECT D.* FROM Finanaliz_data D " & where & " ORDER BY D.date_pick", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении данных финансового анализа", ex)
            End Try
        End Function

        Public Shared Function GetList(ByVal finanalizId As Guid) As FinanalizDataDS
            Return Load("WHERE D.finanaliz_id = @p0", finanalizId)
        End Function

        ''' <summary>The figures of the procedure's latest analysis.</summary>
        Public Shared Function GetActive(ByVal manprocId As Guid) As FinanalizDataDS
            ' The newest analysis is the one created last. A procedure with no analysis gives a
            ' null id, and so no rows.
            Return Load("WHERE D.finanaliz_id = (SELECT F.finanaliz_id FROM Finanaliz F WHERE F.manproc_id = @p0 ORDER BY F.date_created DESC LIMIT 1)", manprocId)
        End Function

        Public Shared Sub Create(ByVal ds As FinanalizDataDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.FinanalizData, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении данных финансового анализа", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal dataId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            ' Removes one figure row and leaves its analysis in place.
            DataAccess.Execute("DELETE FROM Finanaliz_data WHERE data_id = @p0", trans, dataId)
        End Sub

        ''' <summary>Replaces each figure of the row with the average of the rows before and after it.</summary>
        Public Shared Sub InterpolateRowData(ByVal ds As FInanalizDataNbDS, ByVal index As Integer)
            Dim table = ds.FinanalizDataNb
            For Each column As DataColumn In table.Columns
                If column.DataType Is GetType(Double) Then
                    ' The row needs a neighbour on each side, so index must run from 1 to the row
                    ' count minus 2. Only Double columns change.
                    Dim before = table(index - 1)(column), after = table(index + 1)(column)
                    ' A null neighbour counts as 0, so 4 and 8 give 6, and 10 and null give 5.
                    table(index)(column) = (If(IsDBNull(before), 0.0, CDbl(before)) + If(IsDBNull(after), 0.0, CDbl(after))) / 2
                End If
            Next
        End Sub

    End Class

End Namespace
