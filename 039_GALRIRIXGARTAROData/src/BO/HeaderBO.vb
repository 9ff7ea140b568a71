Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The letterhead of a manager's documents (Header). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class HeaderBO

        Private Sub New()
        End Sub

        Public Shared Function GetByID(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As HeaderDS
            Try
                Dim ds As New HeaderDS()
                DataAccess.Fill(ds.Header, "SELECT * FROM Header WHERE manager_id = @p0", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении заголовка документов", ex)
            End Try
        End Function

        ''' <summary>The letterhead's data of one document: the manager, the debtor and the procedure.</summary>
        Public Class GetManagerData
            Public ProcedureManagerTitle As String
            Public ProcedureTitle As String
            Public ManagerName As String
            Public ManagerAdress As String
            Public ManagerPhone As String
            Public ManagerEmail As String
            Public ManagerMemberOf As String
            Public DefaultPostAddress As String
            Public DeptorName As String
            Public DeptorFullName As String
            Public DeptorINN As String
            Public DeptorKPP As String
            Public DeptorAdress As String
            Public DeptorFax As String
        End Class

        ''' <summary>The manager's first letterhead: the header document, the logo file's name and image, its scale and size.</summary>
        Public Shared Sub Insert(ByVal managerId As Guid, ByVal documentId As Object, ByVal logoName As String, ByVal dontUseLogo As Boolean, ByVal zoom As Long,
                                 ByVal width As Long, ByVal height As Long, ByVal logoImage As Byte(), Optional ByVal trans As IDbTransaction = Nothing)
            Try
                Dim ds As New HeaderDS()
                Dim row = ds.Header.NewHeaderRow()
                row.manager_id = managerId
                SetValues(row, documentId, logoName, dontUseLogo, zoom, width, height, logoImage)
                ds.Header.AddHeaderRow(row)
                DataAccess.Update(ds.Header, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при создании заголовка документов", ex)
            End Try
        End Sub

        Public Shared Sub Update(ByVal managerId As Guid, ByVal documentId As Object, ByVal logoName As String, ByVal dontUseLogo As Boolean, ByVal zoom As Long,
                                 ByVal width As Long, ByVal height As Long, ByVal logoImage As Byte(), Optional ByVal trans As IDbTransaction = Nothing)
            Try
                Dim ds = GetByID(managerId, trans)
                For Each row In ds.Header
                    SetValues(row, documentId, logoName, dontUseLogo, zoom, width, height, logoImage)
                Next
                DataAccess.Update(ds.Header, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении заголовка документов", ex)
            End Try
        End Sub

        Private Shared Sub SetValues(ByVal row As HeaderDS.HeaderRow, ByVal documentId As Object, ByVal logoName As String, ByVal dontUseLogo As Boolean,
                                     ByVal zoom As Long, ByVal width As Long, ByVal height As Long, ByVal logoImage As Byte())
            row("document_id") = If(TypeOf documentId Is Guid AndAlso CType(documentId, Guid) <> Guid.Empty, documentId, DBNull.Value)
            row("logo") = If(String.IsNullOrEmpty(logoName), CObj(DBNull.Value), logoName)
            row.dont_use_logo = dontUseLogo
            row.logo_zoom = CInt(zoom)
            row.logo_width = CInt(width)
            row.logo_height = CInt(height)
            row("logo_image") = If(logoImage, CObj(DBNull.Value))
        End Sub

        ''' <summary>
        ''' The text of the letterhead that the header document documentId lays out: the lines of
        ''' the procedure's manager, then those of the debtor (empty ones left out), one per line;
        ''' empty when there is no such document.
        ''' </summary>
        Public Shared Function GetTableByDocumentId(ByVal documentId As Guid, ByVal data As GetManagerData) As String
            If CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Document WHERE document_id = @p0", Nothing, documentId)) = 0 Then Return String.Empty
            Dim lines = {data.ProcedureTitle, data.ManagerName, data.ManagerAdress, data.ManagerPhone, data.ManagerEmail, data.ManagerMemberOf,
                         data.DeptorFullName, data.DeptorINN, data.DeptorKPP, data.DeptorAdress}
            Return String.Join(vbCrLf, lines.Where(Function(l) Not String.IsNullOrWhiteSpace(l)))
        End Function

    End Class

End Namespace
