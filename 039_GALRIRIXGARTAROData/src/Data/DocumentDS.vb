' Defines an in-memory DataSet that holds one typed table of document templates. Each row is keyed
' by document_id and carries text fields such as name, template and description, integer codes,
' Boolean flags, and two further Guid columns, blank_id and ref_document_id. The constructor adds
' the table and the Document property fetches it back by name. New rows come from NewDocumentRow,
' are filled through the typed properties and join the table through AddDocumentRow, after which
' FindBydocument_id returns them by key. Every column has a property plus matching Is...Null and
' Set...Null helpers, and no getter guards against DBNull itself.
Namespace GALRIRIX.GARTARO.Data

    ' The document templates (Document). Pattern: ManagerDS.vb.
    Partial Public Class DocumentDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "DocumentDS"
            ' The set holds this one table from construction on, so the Document property finds it
            ' on any set built through this constructor.
            Tables.Add(New DocumentDataTable())
        End Sub

        Public ReadOnly Property Document As DocumentDataTable
            Get
                ' Looked up by name on each read. The result is Nothing if no table named Document
                ' is present, and the cast throws InvalidCastException if a table of another type
                ' has that name.
                Return CType(Tables("Document"), DocumentDataTable)
            End Get
        End Property

        Public Class DocumentDataTable
            Inherits TypedTable(Of DocumentRow)

            Public Sub New()
                ' The name Document given here is the string the DataSet property searches for, so
                ' the two must change together.
                MyBase.New("Document", "Document")
                ' document_id is the only column added with True, and FindBydocument_id passes one
                ' value to Rows.Find, which matches against the primary key. The lookup therefore
                ' relies on document_id being that single key column.
                AddColumn("document_id", GetType(Guid), True)
                ' type and mail_type are plain Integer columns; no enumeration or range check is
                ' applied to them in this table.
                AddColumn("type", GetType(Integer))
                AddColumn("name", GetType(String))
                ' template is held as a String; nothing here reads, checks or loads what it names
                ' or contains.
                AddColumn("template", GetType(String))
                ' copy_file, add_reports, custom, onblank and excluded are independent Boolean
                ' columns; no member here derives one from another or acts on them.
                AddColumn("copy_file", GetType(Boolean))
                AddColumn("add_reports", GetType(Boolean))
                AddColumn("mail_type", GetType(Integer))
                AddColumn("r_name", GetType(String))
                AddColumn("r_addr", GetType(String))
                AddColumn("custom", GetType(Boolean))
                AddColumn("extend", GetType(String))
                ' onblank and blank_id are separate columns and the table ties neither to the
                ' other, so a row may set one without the other.
                AddColumn("onblank", GetType(Boolean))
                AddColumn("blank_id", GetType(Guid))
                AddColumn("description", GetType(String))
                AddColumn("excluded", GetType(Boolean))
                ' ref_document_id has the same Guid type as document_id, so its value can be
                ' passed to FindBydocument_id to reach another template in the same table. That
                ' call returns Nothing when no template has the key.
                AddColumn("ref_document_id", GetType(Guid))
                ' checksumm is stored text only; no member here computes it or compares it with
                ' template or any other column.
                AddColumn("checksumm", GetType(String))
                ' elems and fields are plain String columns; any structure inside them is not
                ' parsed or checked by this table.
                AddColumn("elems", GetType(String))
                AddColumn("fields", GetType(String))
            End Sub

            Public Function NewDocumentRow() As DocumentRow
                ' Row creation is left to the TypedTable base. Fill the row through its
                ' properties, then give it to AddDocumentRow to put it into Rows.
                Return NewTypedRow()
            End Function

            Public Sub AddDocumentRow(ByVal row As DocumentRow)
                ' Rows.Add throws if the row already belongs to a table, or if it breaks a
                ' constraint such as a document_id already present.
                Rows.Add(row)
            End Sub

            Public Function FindBydocument_id(ByVal document_id As Guid) As DocumentRow
                ' Rows.Find yields Nothing when no row carries this document_id, so test the
                ' result before use. It throws MissingPrimaryKeyException if the table has no
                ' primary key.
                Return CType(Rows.Find(New Object() {document_id}), DocumentRow)
            End Function
        End Class

        Public Class DocumentRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                ' Friend, so only this assembly can call it. The DataRowBuilder comes from the
                ' DataTable's row-creation path.
                MyBase.New(builder)
            End Sub

            Public Property document_id As Guid
                Get
                    ' No DBNull test is made here; the result for a null column depends on
                    ' TypedRow.GetValue, so check Isdocument_idNull first on a row that may be
                    ' unfilled. Every getter in this class reads its column the same way.
                    Return GetValue(Of Guid)("document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("document_id", value)
                End Set
            End Property
            Public Function Isdocument_idNull() As Boolean
                Return IsNull("document_id")
            End Function
            Public Sub Setdocument_idNull()
                SetNull("document_id")
            End Sub
            Public Property type As Integer
                Get
                    Return GetValue(Of Integer)("type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type", value)
                End Set
            End Property
            Public Function IstypeNull() As Boolean
                Return IsNull("type")
            End Function
            Public Sub SettypeNull()
                SetNull("type")
            End Sub
            Public Property name As String
                Get
                    Return GetValue(Of String)("name")
                End Get
                Set(ByVal value As String)
                    SetValue("name", value)
                End Set
            End Property
            Public Function IsnameNull() As Boolean
                Return IsNull("name")
            End Function
            Public Sub SetnameNull()
                SetNull("name")
            End Sub
            Public Property template As String
                Get
                    Return GetValue(Of String)("template")
                End Get
                Set(ByVal value As String)
                    SetValue("template", value)
                End Set
            End Property
            Public Function IstemplateNull() As Boolean
                Return IsNull("template")
            End Function
            Public Sub SettemplateNull()
                SetNull("template")
            End Sub
            Public Property copy_file As Boolean
                Get
                    Return GetValue(Of Boolean)("copy_file")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("copy_file", value)
                End Set
            End Property
            Public Function Iscopy_fileNull() As Boolean
                Return IsNull("copy_file")
            End Function
            Public Sub Setcopy_fileNull()
                SetNull("copy_file")
            End Sub
            Public Property add_reports As Boolean
                Get
                    Return GetValue(Of Boolean)("add_reports")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("add_reports", value)
                End Set
            End Property
            Public Function Isadd_reportsNull() As Boolean
                Return IsNull("add_reports")
            End Function
            Public Sub Setadd_reportsNull()
                SetNull("add_reports")
            End Sub
            Public Property mail_type As Integer
                Get
                    Return GetValue(Of Integer)("mail_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("mail_type", value)
                End Set
            End Property
            Public Function Ismail_typeNull() As Boolean
                Return IsNull("mail_type")
            End Function
            Public Sub Setmail_typeNull()
                SetNull("mail_type")
            End Sub
            Public Property r_name As String
                Get
                    Return GetValue(Of String)("r_name")
                End Get
                Set(ByVal value As String)
                    SetValue("r_name", value)
                End Set
            End Property
            Public Function Isr_nameNull() As Boolean
                Return IsNull("r_name")
            End Function
            Public Sub Setr_nameNull()
                SetNull("r_name")
            End Sub
            Public Property r_addr As String
                Get
                    Return GetValue(Of String)("r_addr")
                End Get
                Set(ByVal value As String)
                    SetValue("r_addr", value)
                End Set
            End Property
            Public Function Isr_addrNull() As Boolean
                Return IsNull("r_addr")
            End Function
            Public Sub Setr_addrNull()
                SetNull("r_addr")
            End Sub
            Public Property custom As Boolean
                Get
                    Return GetValue(Of Boolean)("custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("custom", value)
                End Set
            End Property
            Public Function IscustomNull() As Boolean
                Return IsNull("custom")
            End Function
            Public Sub SetcustomNull()
                SetNull("custom")
            End Sub
            Public Property extend As String
                Get
                    Return GetValue(Of String)("extend")
                End Get
                Set(ByVal value As String)
                    SetValue("extend", value)
                End Set
            End Property
            Public Function IsextendNull() As Boolean
                Return IsNull("extend")
            End Function
            Public Sub SetextendNull()
                SetNull("extend")
            End Sub
            Public Property onblank As Boolean
                Get
                    Return GetValue(Of Boolean)("onblank")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("onblank", value)
                End Set
            End Property
            Public Function IsonblankNull() As Boolean
                Return IsNull("onblank")
            End Function
            Public Sub SetonblankNull()
                SetNull("onblank")
            End Sub
            Public Property blank_id As Guid
                Get
                    Return GetValue(Of Guid)("blank_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("blank_id", value)
                End Set
            End Property
            Public Function Isblank_idNull() As Boolean
                Return IsNull("blank_id")
            End Function
            Public Sub Setblank_idNull()
                SetNull("blank_id")
            End Sub
            Public Property description As String
                Get
                    Return GetValue(Of String)("description")
                End Get
                Set(ByVal value As String)
                    SetValue("description", value)
                End Set
            End Property
            Public Function IsdescriptionNull() As Boolean
                Return IsNull("description")
            End Function
            Public Sub SetdescriptionNull()
                SetNull("description")
            End Sub
            Public Property excluded As Boolean
                Get
                    ' excluded is only stored: FindBydocument_id and the other members return
                    ' excluded rows like any other row.
                    Return GetValue(Of Boolean)("excluded")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("excluded", value)
                End Set
            End Property
            Public Function IsexcludedNull() As Boolean
                Return IsNull("excluded")
            End Function
            Public Sub SetexcludedNull()
                SetNull("excluded")
            End Sub
            Public Property ref_document_id As Guid
                Get
                    ' The stored value is returned as it stands, even if it equals the row's own
                    ' document_id; nothing here checks what it refers to.
                    Return GetValue(Of Guid)("ref_document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ref_document_id", value)
                End Set
            End Property
            Public Function Isref_document_idNull() As Boolean
                Return IsNull("ref_document_id")
            End Function
            Public Sub Setref_document_idNull()
                SetNull("ref_document_id")
            End Sub
            Public Property checksumm As String
                Get
                    Return GetValue(Of String)("checksumm")
                End Get
                Set(ByVal value As String)
                    SetValue("checksumm", value)
                End Set
            End Property
            Public Function IschecksummNull() As Boolean
                Return IsNull("checksumm")
            End Function
            Public Sub SetchecksummNull()
                SetNull("checksumm")
            End Sub
            Public Property elems As String
                Get
                    Return GetValue(Of String)("elems")
                End Get
                Set(ByVal value As String)
                    SetValue("elems", value)
                End Set
            End Property
            Public Function IselemsNull() As Boolean
                Return IsNull("elems")
            End Function
            Public Sub SetelemsNull()
                SetNull("elems")
            End Sub
            Public Property fields As String
                Get
                    Return GetValue(Of String)("fields")
                End Get
                Set(ByVal value As String)
                    SetValue("fields", value)
                End Set
            End Property
            Public Function IsfieldsNull() As Boolean
                Return IsNull("fields")
            End Function
            Public Sub SetfieldsNull()
                SetNull("fields")
            End Sub
        End Class

    End Class

End Namespace
