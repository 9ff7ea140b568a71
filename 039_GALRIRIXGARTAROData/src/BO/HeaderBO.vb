' Reads and writes each manager's letterhead settings and renders the letterhead text for one
' document. Insert and Update both go through SetValues, so a header row gets its template link,
' logo name, flags, sizes and image by the same rules. GetTableByDocumentId reads the header
' template through DocumentBO, turns the fields of a GetManagerData object into XML and runs the
' template's XSLT file over it.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The letterhead of a manager's documents (Header). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class HeaderBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The key is the manager's id, so the set holds that manager's header rows.
        ''' </summary>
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
            ''' <summary>
            ''' GetTableByDocumentId reads these fields by reflection and gives each an element of
            ''' the same name. Renaming or adding a field therefore changes what the XSLT receives.
            ''' </summary>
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
                ' Only rows already stored change. A manager with no header row gets nothing
                ' written, and Insert is the way to create one.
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
            ' Only a non-empty Guid is stored. Nothing, Guid.Empty or a value of any other type
            ' clears the link.
            row("document_id") = If(TypeOf documentId Is Guid AndAlso CType(documentId, Guid) <> Guid.Empty, documentId, DBNull.Value)
            row("logo") = If(String.IsNullOrEmpty(logoName), CObj(DBNull.Value), logoName)
            row.dont_use_logo = dontUseLogo
            ' CInt throws OverflowException for a value beyond the Integer range, and Insert and
            ' Update turn it into a BOException.
            row.logo_zoom = CInt(zoom)
            row.logo_width = CInt(width)
            row.logo_height = CInt(height)
            ' Nothing as the image clears the column.
            row("logo_image") = If(logoImage, CObj(DBNull.Value))
        End Sub

        ''' <summary>
        ''' The text of the letterhead that the header document documentId lays out: its template (an XSLT of
        ''' the shipped templates) over the fields of data; empty when there is no such document.
        ''' </summary>
        Public Shared Function GetTableByDocumentId(ByVal documentId As Guid, ByVal data As GetManagerData) As String
            Dim document = DocumentBO.GetRowById(documentId)
            If document Is Nothing OrElse document.IstemplateNull() Then Return String.Empty
            ' Builds one parameters element with a child per public field, and a field holding
            ' Nothing becomes an empty element.
            Dim parameters As New XElement("parameters", GetType(GetManagerData).GetFields().Select(Function(f) New XElement(f.Name, If(f.GetValue(data), ""))))
            Dim transform As New Xml.Xsl.XslCompiledTransform()
            ' The XSLT file is loaded from the template folder on each call. A load or transform
            ' failure reaches the caller unwrapped.
            transform.Load(IO.Path.Combine(Common.Settings.Instance.AXsltTemplateRoot, document.template))
            Using writer As New IO.StringWriter()
                transform.Transform(parameters.CreateReader(), Nothing, writer)
                ' Trailing whitespace of the output is dropped.
                Return writer.ToString().TrimEnd()
            End Using
        End Function

    End Class

End Namespace
