' Holds one typed table of parameter values, looked up by four Guids: manproc_id, action_id,
' document_id and param_id. Each row also stores a string value, a generation date and three more
' columns. A row is made with NewDocumentParamValuesRow, filled through its typed properties, and
' stored with AddDocumentParamValuesRow. FindBymanproc_idAndaction_idAnddocument_idAndparam_id
' fetches it back using all four ids. Every row property reads and writes its column by name
' through TypedRow's GetValue and SetValue, and every column has an Is...Null and Set...Null pair.
Namespace GALRIRIX.GARTARO.Data

    ' The values the parameters of a generated document last had (DocumentParamValues). Pattern: ManagerDS.vb.
    Partial Public Class DocumentParamValuesDS
        Inherits DataSet

        ''' <summary>
        ''' The table is registered under the name that the DocumentParamValues property looks up,
        ''' so the DataSet and its one table both exist as soon as New returns.
        ''' </summary>
        Public Sub New()
            DataSetName = "DocumentParamValuesDS"
            Tables.Add(New DocumentParamValuesDataTable())
        End Sub

        Public ReadOnly Property DocumentParamValues As DocumentParamValuesDataTable
            Get
                ' DataTableCollection's string indexer returns Nothing for a name it doesn't hold,
                ' and CType passes Nothing through. If the table were removed, this property would
                ' yield Nothing rather than throw.
                Return CType(Tables("DocumentParamValues"), DocumentParamValuesDataTable)
            End Get
        End Property

        Public Class DocumentParamValuesDataTable
            Inherits TypedTable(Of DocumentParamValuesRow)

            Public Sub New()
                ' The first argument is the same string the DocumentParamValues property passes to
                ' Tables(...), so a rename has to change both.
                MyBase.New("DocumentParamValues", "DocumentParamValues")
                ' The four columns flagged True are the ones the FindBy method hands to Rows.Find,
                ' in the same order. Rows.Find compares its array to the primary key column by
                ' column, so reordering these calls or that array makes a lookup compare the wrong
                ' ids.
                AddColumn("manproc_id", GetType(Guid), True)
                AddColumn("action_id", GetType(Guid), True)
                AddColumn("document_id", GetType(Guid), True)
                AddColumn("param_id", GetType(Guid), True)
                AddColumn("param_value", GetType(String))
                AddColumn("generation_date", GetType(DateTime))
                ' These three columns go through DataTable's own Columns.Add rather than
                ' AddColumn. Columns.Add(name, type) gives a column that accepts DBNull, and the
                ' row still reads them by name like the others.
                Columns.Add("_dataname", GetType(String))
                Columns.Add("_datasource", GetType(String))
                ' ExactSumm is Decimal rather than Double, so a sum such as 0.1 + 0.2 is held as
                ' exactly 0.3 instead of a binary approximation.
                Columns.Add("ExactSumm", GetType(Decimal))
            End Sub

            Public Function NewDocumentParamValuesRow() As DocumentParamValuesRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws ArgumentException if the row already belongs to a table. If the four
            ''' ids form the key and another row already has the same four, it throws
            ''' ConstraintException.
            ''' </summary>
            Public Sub AddDocumentParamValuesRow(ByVal row As DocumentParamValuesRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row matches. Rows.Find throws MissingPrimaryKeyException if
            ''' the table has no primary key, and ArgumentException if the key has other than four
            ''' columns. For ids m, a, d and p, the array {m, a, d, p} is compared to the key's
            ''' columns in turn, so all four are needed.
            ''' </summary>
            Public Function FindBymanproc_idAndaction_idAnddocument_idAndparam_id(ByVal manproc_id As Guid, ByVal action_id As Guid, ByVal document_id As Guid, ByVal param_id As Guid) As DocumentParamValuesRow
                Return CType(Rows.Find(New Object() {manproc_id, action_id, document_id, param_id}), DocumentParamValuesRow)
            End Function
        End Class

        Public Class DocumentParamValuesRow
            Inherits TypedRow

            ''' <summary>
            ''' DataRowBuilder instances only come from DataTable's own row creation, so rows of
            ''' this type are obtained through NewDocumentParamValuesRow, not New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' The four id properties each map to a column used by the FindBy lookup, so changing
            ''' one on a stored row changes which ids find it.
            ''' </summary>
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
            Public Property param_id As Guid
                Get
                    Return GetValue(Of Guid)("param_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("param_id", value)
                End Set
            End Property
            Public Function Isparam_idNull() As Boolean
                Return IsNull("param_id")
            End Function
            Public Sub Setparam_idNull()
                SetNull("param_id")
            End Sub
            ''' <summary>
            ''' An empty string and DBNull are different stored values, and Isparam_valueNull is how
            ''' an unset value is told apart from an empty one.
            ''' </summary>
            Public Property param_value As String
                Get
                    Return GetValue(Of String)("param_value")
                End Get
                Set(ByVal value As String)
                    SetValue("param_value", value)
                End Set
            End Property
            Public Function Isparam_valueNull() As Boolean
                Return IsNull("param_value")
            End Function
            Public Sub Setparam_valueNull()
                SetNull("param_value")
            End Sub
            Public Property generation_date As DateTime
                Get
                    Return GetValue(Of DateTime)("generation_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("generation_date", value)
                End Set
            End Property
            Public Function Isgeneration_dateNull() As Boolean
                Return IsNull("generation_date")
            End Function
            Public Sub Setgeneration_dateNull()
                SetNull("generation_date")
            End Sub
            Public Property _dataname As String
                Get
                    Return GetValue(Of String)("_dataname")
                End Get
                Set(ByVal value As String)
                    SetValue("_dataname", value)
                End Set
            End Property
            Public Function Is_datanameNull() As Boolean
                Return IsNull("_dataname")
            End Function
            Public Sub Set_datanameNull()
                SetNull("_dataname")
            End Sub
            Public Property _datasource As String
                Get
                    Return GetValue(Of String)("_datasource")
                End Get
                Set(ByVal value As String)
                    SetValue("_datasource", value)
                End Set
            End Property
            Public Function Is_datasourceNull() As Boolean
                Return IsNull("_datasource")
            End Function
            Public Sub Set_datasourceNull()
                SetNull("_datasource")
            End Sub
            ''' <summary>
            ''' Read and written as Decimal end to end, so no Double rounding enters between the
            ''' column and the caller.
            ''' </summary>
            Public Property ExactSumm As Decimal
                Get
                    Return GetValue(Of Decimal)("ExactSumm")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("ExactSumm", value)
                End Set
            End Property
            Public Function IsExactSummNull() As Boolean
                Return IsNull("ExactSumm")
            End Function
            Public Sub SetExactSummNull()
                SetNull("ExactSumm")
            End Sub
        End Class

    End Class

End Namespace
