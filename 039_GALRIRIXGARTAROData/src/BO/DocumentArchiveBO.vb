' Reads, adds, renames and deletes the stored copies of generated documents. Each row is keyed by
' a row id and tied to a procedure, an action and a template. Both readers go through Load, which
' puts SelectSql ahead of a WHERE clause and wraps any failure in a BOException. Insert builds one
' row in a fresh set and writes it. Rename and Delete each send a single statement, and their
' failures reach the caller as DataAccess raises them.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The documents generated for a procedure and kept in the database (DocumentArchive).</summary>
    Public NotInheritable Class DocumentArchiveBO

        ''' <summary>
        ''' The left joins keep archive rows whose procedure or debtor row is missing, with a null
        ''' d_name. The trailing space lets Load append its clause directly.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT A.*, D.name AS d_name FROM DocumentArchive A LEFT JOIN ManagerProcedure MP ON MP.manproc_id = A.manproc_id " &
            "LEFT JOIN Deptor D ON D.deptor_id = MP.deptor_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As DocumentArchiveDS
            Try
                Dim ds As New DocumentArchiveDS()
                DataAccess.Fill(ds.DocumentArchive, SelectSql & where, Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении архива документов", ex)
            End Try
        End Function

        ''' <summary>
        ''' Gives an empty set, not an error, when no row has that id.
        ''' </summary>
        Public Shared Function GetByID(ByVal rowId As Guid) As DocumentArchiveDS
            Return Load("WHERE A.row_id = @p0", rowId)
        End Function

        Public Shared Function GetListByKeys(ByVal manProcId As Guid, ByVal actionId As Guid) As DocumentArchiveDS
            ' The newest document comes first, so the caller's first row is the latest one made
            ' for that procedure and action.
            Return Load("WHERE A.manproc_id = @p0 AND A.action_id = @p1 ORDER BY A.date_created DESC", manProcId, actionId)
        End Function

        ''' <summary>Keeps a generated document (its bytes, zipped or not, and its parameters) and returns its id.</summary>
        Public Shared Function Insert(ByVal manprocId As Guid, ByVal actionId As Guid, ByVal documentId As Guid, ByVal dateCreated As DateTime,
                                      ByVal lastUpdated As DateTime, ByVal documentName As String, ByVal type As Integer, ByVal content As Byte(),
                                      ByVal params As Byte(), ByVal zippedData As Boolean) As Guid
            Try
                Dim ds As New DocumentArchiveDS()
                Dim row = ds.DocumentArchive.NewDocumentArchiveRow()
                ' The id is made here rather than by the database, so it can be returned once
                ' DataAccess.Update has written the row.
                row.row_id = Guid.NewGuid()
                row.manproc_id = manprocId
                row.action_id = actionId
                row.document_id = documentId
                row.date_created = dateCreated
                row.last_updated = lastUpdated
                row.document_name = documentName
                row.type = type
                row.document = content
                row.params = params
                row.zipped_data = zippedData
                ds.DocumentArchive.AddDocumentArchiveRow(row)
                DataAccess.Update(ds.DocumentArchive)
                Return row.row_id
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении документа в архив", ex)
            End Try
        End Function

        Public Shared Sub Rename(ByVal rowId As Guid, ByVal documentName As String)
            ' last_updated takes this machine's local clock at the moment of the call.
            DataAccess.Execute("UPDATE DocumentArchive SET document_name = @p0, last_updated = @p1 WHERE row_id = @p2", Nothing, documentName, DateTime.Now, rowId)
        End Sub

        Public Shared Sub Delete(ByVal rowId As Guid)
            ' An id that matches no row deletes nothing and raises nothing.
            DataAccess.Execute("DELETE FROM DocumentArchive WHERE row_id = @p0", Nothing, rowId)
        End Sub

    End Class

End Namespace
