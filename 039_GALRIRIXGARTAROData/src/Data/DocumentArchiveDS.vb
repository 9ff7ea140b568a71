' Defines an in-memory DataSet that holds one typed table of archived documents, with a column per
' stored field plus one extra text column, d_name. The constructor adds the single table, and the
' DocumentArchive property fetches it back by name, so both depend on the table being registered
' as DocumentArchive. Rows are made by NewDocumentArchiveRow, filled through the typed properties,
' and put into the table with AddDocumentArchiveRow. FindByrow_id then reads a row back by its
' key. Every property reads and writes the column of the same name through the TypedRow helpers,
' and each column has matching Is...Null and Set...Null helpers.
Namespace GALRIRIX.GARTARO.Data

    ' The documents generated for a procedure and kept in the database (DocumentArchive). Pattern: ManagerDS.vb.
    Partial Public Class DocumentArchiveDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "DocumentArchiveDS"
            ' The set holds this one table from construction on, so the DocumentArchive property
            ' finds it on any set built through this constructor.
            Tables.Add(New DocumentArchiveDataTable())
        End Sub

        Public ReadOnly Property DocumentArchive As DocumentArchiveDataTable
            Get
                ' The table is looked up by name on every read rather than kept in a field. If no
                ' table named DocumentArchive is present, the indexer gives Nothing and so does
                ' the property. If a table of another type carries that name, the cast throws
                ' InvalidCastException.
                Return CType(Tables("DocumentArchive"), DocumentArchiveDataTable)
            End Get
        End Property

        Public Class DocumentArchiveDataTable
            Inherits TypedTable(Of DocumentArchiveRow)

            Public Sub New()
                MyBase.New("DocumentArchive", "DocumentArchive")
                ' row_id is the only column added with True. FindByrow_id passes a single value to
                ' Rows.Find, which matches it against the primary key, so the lookup relies on
                ' row_id being the one key column.
                AddColumn("row_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("action_id", GetType(Guid))
                ' document_id has the same Guid type as the key of DocumentDS's template table, so
                ' it can be handed to FindBydocument_id there. A DataRelation cannot span two
                ' DataSets, so no link between the two is enforced.
                AddColumn("document_id", GetType(Guid))
                AddColumn("documentprofile_id", GetType(Guid))
                AddColumn("date_created", GetType(DateTime))
                AddColumn("last_updated", GetType(DateTime))
                AddColumn("document_name", GetType(String))
                AddColumn("type", GetType(Integer))
                ' document and params hold raw bytes that these members pass through unchanged;
                ' nothing here compresses or expands them, whatever zipped_data holds.
                AddColumn("document", GetType(Byte()))
                AddColumn("params", GetType(Byte()))
                AddColumn("zipped_data", GetType(Boolean))
                ' d_name goes straight into Columns instead of through AddColumn, so whatever
                ' AddColumn does beyond adding the column is not applied to it. Its property and
                ' null helpers work like the others.
                Columns.Add("d_name", GetType(String))
            End Sub

            Public Function NewDocumentArchiveRow() As DocumentArchiveRow
                ' Row creation is left to the TypedTable base. Fill the row through its
                ' properties, then give it to AddDocumentArchiveRow to put it into Rows.
                Return NewTypedRow()
            End Function

            Public Sub AddDocumentArchiveRow(ByVal row As DocumentArchiveRow)
                ' Rows.Add throws if the row already belongs to a table, or if it breaks a
                ' constraint of the table such as a key value already present.
                Rows.Add(row)
            End Sub

            Public Function FindByrow_id(ByVal row_id As Guid) As DocumentArchiveRow
                ' Rows.Find yields Nothing when no row carries this row_id, so callers must test
                ' the result for Nothing. It throws MissingPrimaryKeyException if the table has no
                ' primary key.
                Return CType(Rows.Find(New Object() {row_id}), DocumentArchiveRow)
            End Function
        End Class

        Public Class DocumentArchiveRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so only code in this assembly can call it. The DataRowBuilder argument comes
            ''' from the DataTable's own row-creation path, not from callers.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property row_id As Guid
                Get
                    ' No null test is made here; what a DBNull column yields depends on
                    ' TypedRow.GetValue, so check Isrow_idNull first on a row that may be
                    ' unfilled. The same holds for every getter in this class.
                    Return GetValue(Of Guid)("row_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("row_id", value)
                End Set
            End Property
            Public Function Isrow_idNull() As Boolean
                Return IsNull("row_id")
            End Function
            Public Sub Setrow_idNull()
                SetNull("row_id")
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
            Public Property action_id As Guid
                Get
                    Return GetValue(Of Guid)("action_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("action_id", value)
                End Set
            End Property
            Public Function Isaction_idNull() As Boolean
                Return IsNull("action_id")
            End Function
            Public Sub Setaction_idNull()
                SetNull("action_id")
            End Sub
            Public Property document_id As Guid
                Get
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
            Public Property documentprofile_id As Guid
                Get
                    Return GetValue(Of Guid)("documentprofile_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("documentprofile_id", value)
                End Set
            End Property
            Public Function Isdocumentprofile_idNull() As Boolean
                Return IsNull("documentprofile_id")
            End Function
            Public Sub Setdocumentprofile_idNull()
                SetNull("documentprofile_id")
            End Sub
            Public Property date_created As DateTime
                Get
                    Return GetValue(Of DateTime)("date_created")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_created", value)
                End Set
            End Property
            Public Function Isdate_createdNull() As Boolean
                Return IsNull("date_created")
            End Function
            Public Sub Setdate_createdNull()
                SetNull("date_created")
            End Sub
            Public Property last_updated As DateTime
                Get
                    Return GetValue(Of DateTime)("last_updated")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("last_updated", value)
                End Set
            End Property
            Public Function Islast_updatedNull() As Boolean
                Return IsNull("last_updated")
            End Function
            Public Sub Setlast_updatedNull()
                SetNull("last_updated")
            End Sub
            Public Property document_name As String
                Get
                    Return GetValue(Of String)("document_name")
                End Get
                Set(ByVal value As String)
                    SetValue("document_name", value)
                End Set
            End Property
            Public Function Isdocument_nameNull() As Boolean
                Return IsNull("document_name")
            End Function
            Public Sub Setdocument_nameNull()
                SetNull("document_name")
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
            Public Property document As Byte()
                Get
                    Return GetValue(Of Byte())("document")
                End Get
                Set(ByVal value As Byte())
                    SetValue("document", value)
                End Set
            End Property
            Public Function IsdocumentNull() As Boolean
                Return IsNull("document")
            End Function
            Public Sub SetdocumentNull()
                SetNull("document")
            End Sub
            Public Property params As Byte()
                Get
                    Return GetValue(Of Byte())("params")
                End Get
                Set(ByVal value As Byte())
                    SetValue("params", value)
                End Set
            End Property
            Public Function IsparamsNull() As Boolean
                Return IsNull("params")
            End Function
            Public Sub SetparamsNull()
                SetNull("params")
            End Sub
            Public Property zipped_data As Boolean
                Get
                    ' zipped_data is only stored; the document and params getters return their
                    ' bytes the same way whether it is True or False.
                    Return GetValue(Of Boolean)("zipped_data")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("zipped_data", value)
                End Set
            End Property
            Public Function Iszipped_dataNull() As Boolean
                Return IsNull("zipped_data")
            End Function
            Public Sub Setzipped_dataNull()
                SetNull("zipped_data")
            End Sub
            Public Property d_name As String
                Get
                    Return GetValue(Of String)("d_name")
                End Get
                Set(ByVal value As String)
                    SetValue("d_name", value)
                End Set
            End Property
            Public Function Isd_nameNull() As Boolean
                Return IsNull("d_name")
            End Function
            Public Sub Setd_nameNull()
                SetNull("d_name")
            End Sub
        End Class

    End Class

End Namespace
