' Describes documents of a procedure in a one-table DataSet. Each row has a Guid id, the
' procedure's manproc_id, a file_path with an in_file_storage flag, a name, a type, a publish_date
' and a casebook_id. The constructor builds the table and the CourtDocuments property returns it
' by name. Rows are created with NewCourtDocumentsRow, added with AddCourtDocumentsRow and found
' by id with FindByid. Every column is read and written through a typed property and has an
' Is...Null test and a Set...Null setter.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class CourtDocumentsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "CourtDocumentsDS"
            Tables.Add(New CourtDocumentsDataTable())
        End Sub

        Public ReadOnly Property CourtDocuments As CourtDocumentsDataTable
            Get
                ' The name given here must equal the one the table's constructor passes to its
                ' base; otherwise the lookup finds no table and the property returns Nothing.
                Return CType(Tables("CourtDocuments"), CourtDocumentsDataTable)
            End Get
        End Property

        Public Class CourtDocumentsDataTable
            Inherits TypedTable(Of CourtDocumentsRow)

            Public Sub New()
                MyBase.New("CourtDocuments", "CourtDocuments")
                ' id is the only column added with True, and it is the value FindByid hands to
                ' Rows.Find. Rows.Find searches the primary key, so the lookup works only while id
                ' is that key.
                AddColumn("id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("file_path", GetType(String))
                ' in_file_storage is a Boolean kept apart from file_path. As it can also be empty,
                ' a row has three states here, and only Isin_file_storageNull reveals the third.
                AddColumn("in_file_storage", GetType(Boolean))
                AddColumn("name", GetType(String))
                AddColumn("type", GetType(String))
                AddColumn("publish_date", GetType(DateTime))
                ' casebook_id is a plain Guid column; nothing in this DataSet links it to another
                ' table.
                AddColumn("casebook_id", GetType(Guid))
            End Sub

            Public Function NewCourtDocumentsRow() As CourtDocumentsRow
                ' The row returned is not yet in Rows, so FindByid does not see it until
                ' AddCourtDocumentsRow adds it.
                Return NewTypedRow()
            End Function

            Public Sub AddCourtDocumentsRow(ByVal row As CourtDocumentsRow)
                ' Rows.Add throws when the row already sits in a table or breaks a constraint of
                ' this one, such as a repeated primary key value.
                Rows.Add(row)
            End Sub

            Public Function FindByid(ByVal id As Guid) As CourtDocumentsRow
                ' CType keeps Nothing as Nothing, so an id no row has gives Nothing rather than an
                ' exception, and callers must test for it.
                Return CType(Rows.Find(id), CourtDocumentsRow)
            End Function
        End Class

        Public Class CourtDocumentsRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so outside the assembly a row comes from NewCourtDocumentsRow instead of
            ''' being built directly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property id As Guid
                Get
                    Return GetValue(Of Guid)("id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("id", value)
                End Set
            End Property
            Public Function IsidNull() As Boolean
                Return IsNull("id")
            End Function
            Public Sub SetidNull()
                SetNull("id")
            End Sub
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                SetNull("manproc_id")
            End Sub
            Public Property file_path As String
                Get
                    Return GetValue(Of String)("file_path")
                End Get
                Set(ByVal value As String)
                    SetValue("file_path", value)
                End Set
            End Property
            Public Function Isfile_pathNull() As Boolean
                Return IsNull("file_path")
            End Function
            Public Sub Setfile_pathNull()
                SetNull("file_path")
            End Sub
            Public Property in_file_storage As Boolean
                Get
                    Return GetValue(Of Boolean)("in_file_storage")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("in_file_storage", value)
                End Set
            End Property
            Public Function Isin_file_storageNull() As Boolean
                Return IsNull("in_file_storage")
            End Function
            Public Sub Setin_file_storageNull()
                SetNull("in_file_storage")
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
            Public Property type As String
                Get
                    Return GetValue(Of String)("type")
                End Get
                Set(ByVal value As String)
                    SetValue("type", value)
                End Set
            End Property
            Public Function IstypeNull() As Boolean
                Return IsNull("type")
            End Function
            Public Sub SettypeNull()
                SetNull("type")
            End Sub
            ''' <summary>
            ''' A DateTime cannot hold null, so call Ispublish_dateNull before relying on this
            ''' value.
            ''' </summary>
            Public Property publish_date As DateTime
                Get
                    Return GetValue(Of DateTime)("publish_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("publish_date", value)
                End Set
            End Property
            Public Function Ispublish_dateNull() As Boolean
                Return IsNull("publish_date")
            End Function
            Public Sub Setpublish_dateNull()
                SetNull("publish_date")
            End Sub
            Public Property casebook_id As Guid
                Get
                    Return GetValue(Of Guid)("casebook_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("casebook_id", value)
                End Set
            End Property
            Public Function Iscasebook_idNull() As Boolean
                Return IsNull("casebook_id")
            End Function
            Public Sub Setcasebook_idNull()
                SetNull("casebook_id")
            End Sub
        End Class

    End Class

End Namespace
