Imports System.Text.RegularExpressions

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The parameters of the document templates (ParamsDS): the catalogue Params, and the
    ''' parameters each document takes (DocumentParams: document, parameter, parent). A parameter
    ''' stands once per document and parent, so the sets read here carry no key.
    ''' </summary>
    Public NotInheritable Class ParamBO

        Private Const SelectSql As String =
            "SELECT p.param_id, dp.document_id, p.name, p.datasource, p.dataname, p.type, p.visible, dp.parent_id, dp.parent_action_id " &
            "FROM DocumentParams dp JOIN Params p ON p.param_id = dp.param_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal sql As String, ByVal ParamArray args() As Object) As ParamsDS
            Try
                Dim ds As New ParamsDS()
                ds.Params.PrimaryKey = New DataColumn() {}
                DataAccess.Fill(ds.Params, sql, Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении параметров документа", ex)
            End Try
        End Function

        ''' <summary>The parameters of every document.</summary>
        Public Shared Function GetAll() As ParamsDS
            Return Load(SelectSql & "ORDER BY dp.document_id, p.name")
        End Function

        ''' <summary>The parameters the document takes.</summary>
        Public Shared Function GetById(ByVal documentId As Guid) As ParamsDS
            Return Load(SelectSql & "WHERE dp.document_id = @p0 ORDER BY p.name", documentId)
        End Function

        Public Shared Function GetCountById(ByVal documentId As Guid) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM DocumentParams WHERE document_id = @p0", Nothing, documentId))
        End Function

        ''' <summary>The parameter of the catalogue.</summary>
        Public Shared Function GetByParamId(ByVal paramId As Guid) As ParamsDS
            Return Load("SELECT * FROM Params WHERE param_id = @p0", paramId)
        End Function

        ''' <summary>
        ''' The parameters of the catalogue that the filter names ("param_id = '{...}' OR ..."), as
        ''' parameters of the document.
        ''' </summary>
        Public Shared Function GetBySetQuery(ByVal documentId As Guid, ByVal query As String) As ParamsDS
            Dim ids = Regex.Matches(If(query, ""), "[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}").
                Cast(Of Match)().Select(Function(m) New Guid(m.Value)).ToArray()
            Return Load("SELECT p.param_id, @p0 AS document_id, p.name, p.datasource, p.dataname, p.type, p.visible, p.parent_id, p.parent_action_id " &
                        "FROM Params p WHERE p.param_id = ANY(@p1) ORDER BY p.name", documentId, ids)
        End Function

    End Class

End Namespace
