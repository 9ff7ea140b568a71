Imports GARTARO.Domain

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The court documents of the procedures (CourtDocumentsDS). Pattern: ManagerBO.vb. A file kept
    ''' in the file storage is stored relative to its root (Settings.AFMRoot).
    ''' </summary>
    Public NotInheritable Class CourtDocumentsBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As CourtDocumentsDS
            Try
                Dim ds As New CourtDocumentsDS()
                DataAccess.Fill(ds.CourtDocuments, "SELECT * FROM CourtDocuments " & where & " ORDER BY publish_date, name", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении судебных актов", ex)
            End Try
        End Function

        Private Shared Function ToInfo(ByVal row As CourtDocumentsDS.CourtDocumentsRow) As CourtDocInfo
            Return New CourtDocInfo With {
                .Id = row.id,
                .ManProcId = If(row.Ismanproc_idNull(), Guid.Empty, row.manproc_id),
                .FilePath = If(row.Isfile_pathNull(), "", row.file_path),
                .InFileStorage = Not row.Isin_file_storageNull() AndAlso row.in_file_storage,
                .Name = If(row.IsnameNull(), "", row.name),
                .Type = If(row.IstypeNull(), "", row.type),
                .PublishDate = If(row.Ispublish_dateNull(), DateTime.MinValue, row.publish_date)}
        End Function

        Public Shared Function GetAll() As CourtDocumentsDS
            Return Load("", Nothing)
        End Function

        ''' <summary>The documents of the procedure (only those kept in the file storage when asked).</summary>
        Public Shared Function GetCourtDocList(ByVal manProcId As Guid, ByVal inFileStorageOnly As Boolean) As List(Of CourtDocInfo)
            Return Load("WHERE manproc_id = @p0 AND (NOT @p1 OR COALESCE(in_file_storage, FALSE))", Nothing, manProcId, inFileStorageOnly).CourtDocuments.Select(AddressOf ToInfo).ToList()
        End Function

        ''' <summary>The document, or Nothing.</summary>
        Public Shared Function GetCourtDocumentsInfoById(ByVal id As Guid) As CourtDocInfo
            Return Load("WHERE id = @p0", Nothing, id).CourtDocuments.Select(AddressOf ToInfo).FirstOrDefault()
        End Function

        ''' <summary>The procedure's document published on the day, or Nothing.</summary>
        Public Shared Function GetCourtDocByDateAndManProcId(ByVal [date] As DateTime, ByVal manProcId As Guid) As CourtDocInfo
            Return Load("WHERE manproc_id = @p0 AND publish_date >= @p1 AND publish_date < @p2", Nothing, manProcId, [date].Date, [date].Date.AddDays(1)) _
                .CourtDocuments.Select(AddressOf ToInfo).FirstOrDefault()
        End Function

        ''' <summary>The documents that came from the case book's document.</summary>
        Public Shared Function GetCourtDocumentByCaseBookId(ByVal caseBookId As Guid) As CourtDocumentsDS
            Return Load("WHERE casebook_id = @p0", Nothing, caseBookId)
        End Function

        Public Shared Function GetCountByManprocId(ByVal manProcId As Guid) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM CourtDocuments WHERE manproc_id = @p0", Nothing, manProcId))
        End Function

        ''' <summary>Adds the document with a new id and returns the id.</summary>
        Public Shared Function Create(ByVal info As CourtDocInfo) As Guid
            Try
                Dim ds As New CourtDocumentsDS()
                Dim row = ds.CourtDocuments.NewCourtDocumentsRow()
                row.id = Guid.NewGuid()
                ds.CourtDocuments.AddCourtDocumentsRow(row)
                CopyInfo(info, row)
                DataAccess.Update(ds.CourtDocuments)
                Return row.id
            Catch ex As Exception
                Throw New BOException("Ошибка при добавлении судебного акта", ex)
            End Try
        End Function

        Public Shared Sub UpdateCourtDocById(ByVal info As CourtDocInfo)
            Try
                Dim ds = Load("WHERE id = @p0", Nothing, info.Id)
                If ds.CourtDocuments.Count = 0 Then Throw New BOException("Судебный акт не найден")
                CopyInfo(info, ds.CourtDocuments(0))
                DataAccess.Update(ds.CourtDocuments)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении судебного акта", ex)
            End Try
        End Sub

        Private Shared Sub CopyInfo(ByVal info As CourtDocInfo, ByVal row As CourtDocumentsDS.CourtDocumentsRow)
            row.manproc_id = info.ManProcId
            row.file_path = info.FilePath
            row.in_file_storage = info.InFileStorage
            row.name = info.Name
            row.type = info.Type
            If info.PublishDate = DateTime.MinValue Then row.Setpublish_dateNull() Else row.publish_date = info.PublishDate
        End Sub

        Public Shared Sub DeleteById(ByVal id As Guid)
            Try
                DataAccess.Execute("DELETE FROM CourtDocuments WHERE id = @p0", Nothing, id)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении судебного акта", ex)
            End Try
        End Sub

        ''' <summary>
        ''' After the procedure's folder moved from sourcePath to targetPath (full paths), points its
        ''' documents kept in the file storage at the new folder.
        ''' </summary>
        Public Shared Sub ChangeManagerFolderOfFileStorageDocuments(ByVal manProcId As Guid, ByVal sourcePath As String, ByVal targetPath As String)
            Dim root = Common.Settings.Instance.AFMRoot
            Dim source = sourcePath.Replace(root, ""), target = targetPath.Replace(root, "")
            DataAccess.Execute("UPDATE CourtDocuments SET file_path = @p2 || substr(file_path, length(@p1) + 1) " &
                               "WHERE manproc_id = @p0 AND COALESCE(in_file_storage, FALSE) AND left(file_path, length(@p1)) = @p1",
                               Nothing, manProcId, source, target)
        End Sub

        ''' <summary>
        ''' Whether the path is a full one (a drive, a network share, ...); a path relative to the
        ''' file storage root starts with a single separator.
        ''' </summary>
        Public Shared Function IsPathRooted(ByVal path As String) As Boolean
            If String.IsNullOrEmpty(path) Then Return False
            If path.StartsWith("\\") OrElse path.StartsWith("//") Then Return True
            If path.StartsWith("\") OrElse path.StartsWith("/") Then Return File.Exists(path)
            Return IO.Path.IsPathRooted(path)
        End Function

        ''' <summary>The full path of a path relative to the file storage root.</summary>
        Public Shared Function AddFMRootToRelativePath(ByVal path As String) As String
            Return IO.Path.Combine(Common.Settings.Instance.AConnectedFMRoot, path.TrimStart("\"c, "/"c))
        End Function

    End Class

End Namespace
