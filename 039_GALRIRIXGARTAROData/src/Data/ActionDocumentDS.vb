' Holds one typed table in a DataSet: the constructor registers an ActionDocumentDataTable, and
' the ActionDocument property fetches it back by name. The table class fixes the column schema and
' offers row creation, insertion and lookup by the three Guid columns procedure_id, action_id and
' document_id. Each row property reads and writes its cell through the inherited GetValue and
' SetValue, and has an Is...Null test and a Set...Null reset beside it. The expected order is
' NewActionDocumentRow, then filling the properties, then AddActionDocumentRow; the Find method
' sees a row only once it is in Rows.
Namespace GALRIRIX.GARTARO.Data

    ' Which templates serve which action of a procedure type (ActionDocument). Pattern: ManagerDS.vb.
    Partial Public Class ActionDocumentDS
        Inherits DataSet

        ''' <summary>
        ''' Adding the table in the constructor means each instance already holds it, so the
        ''' ActionDocument property only has to look it up.
        ''' </summary>
        Public Sub New()
            DataSetName = "ActionDocumentDS"
            Tables.Add(New ActionDocumentDataTable())
        End Sub

        Public ReadOnly Property ActionDocument As ActionDocumentDataTable
            Get
                ' The lookup is by name on every call, so it depends on the table built in New
                ' carrying the name ActionDocument; when no table of that name is present the
                ' collection returns Nothing, and this property passes that on.
                Return CType(Tables("ActionDocument"), ActionDocumentDataTable)
            End Get
        End Property

        Public Class ActionDocumentDataTable
            Inherits TypedTable(Of ActionDocumentRow)

            Public Sub New()
                MyBase.New("ActionDocument", "ActionDocument")
                ' The True flag is set on exactly the three columns that
                ' FindByprocedure_idAndaction_idAnddocument_id passes to Rows.Find, and in the
                ' same order.
                AddColumn("procedure_id", GetType(Guid), True)
                AddColumn("action_id", GetType(Guid), True)
                AddColumn("document_id", GetType(Guid), True)
                AddColumn("custom", GetType(Boolean))
                ' The seven columns from p_name to doctype go straight into the DataTable's
                ' Columns collection rather than through AddColumn, so whatever AddColumn does to
                ' a column is not done to them.
                Columns.Add("p_name", GetType(String))
                Columns.Add("p_shortname", GetType(String))
                Columns.Add("a_name", GetType(String))
                Columns.Add("a_priority", GetType(Integer))
                Columns.Add("d_name", GetType(String))
                Columns.Add("is_custom", GetType(Boolean))
                Columns.Add("doctype", GetType(Integer))
            End Sub

            Public Function NewActionDocumentRow() As ActionDocumentRow
                ' The returned row has this table's schema but is not in Rows yet, so
                ' FindByprocedure_idAndaction_idAnddocument_id cannot see it until
                ' AddActionDocumentRow is called.
                Return NewTypedRow()
            End Function

            Public Sub AddActionDocumentRow(ByVal row As ActionDocumentRow)
                ' Rows.Add checks the table's constraints at this point, so a violation surfaces
                ' on this call; a row created by another table is refused with an
                ' ArgumentException.
                Rows.Add(row)
            End Sub

            Public Function FindByprocedure_idAndaction_idAnddocument_id(ByVal procedure_id As Guid, ByVal action_id As Guid, ByVal document_id As Guid) As ActionDocumentRow
                ' Rows.Find compares the values to the key columns in order and returns Nothing
                ' when no row matches, so the result must be tested; swapping procedure_id and
                ' action_id searches for a different triple.
                Return CType(Rows.Find(New Object() {procedure_id, action_id, document_id}), ActionDocumentRow)
            End Function
        End Class

        Public Class ActionDocumentRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend and fed by a DataRowBuilder, which only a DataTable can supply, so rows are
            ''' made by the table rather than by callers with New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property procedure_id As Guid
                Get
                    Return GetValue(Of Guid)("procedure_id")
                End Get
                Set(ByVal value As Guid)
                    ' Guid is a value type, so assigning Nothing from VB hands the Guid default to
                    ' SetValue instead of emptying the cell; Setprocedure_idNull is the way to
                    ' empty it.
                    SetValue("procedure_id", value)
                End Set
            End Property
            Public Function Isprocedure_idNull() As Boolean
                Return IsNull("procedure_id")
            End Function
            Public Sub Setprocedure_idNull()
                SetNull("procedure_id")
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
            ''' <summary>
            ''' Assigning Nothing passes False to SetValue, so IscustomNull is the only way to tell
            ''' an empty cell from a stored False.
            ''' </summary>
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
            Public Property p_name As String
                Get
                    Return GetValue(Of String)("p_name")
                End Get
                Set(ByVal value As String)
                    SetValue("p_name", value)
                End Set
            End Property
            Public Function Isp_nameNull() As Boolean
                Return IsNull("p_name")
            End Function
            Public Sub Setp_nameNull()
                SetNull("p_name")
            End Sub
            Public Property p_shortname As String
                Get
                    Return GetValue(Of String)("p_shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("p_shortname", value)
                End Set
            End Property
            Public Function Isp_shortnameNull() As Boolean
                Return IsNull("p_shortname")
            End Function
            Public Sub Setp_shortnameNull()
                SetNull("p_shortname")
            End Sub
            Public Property a_name As String
                Get
                    Return GetValue(Of String)("a_name")
                End Get
                Set(ByVal value As String)
                    SetValue("a_name", value)
                End Set
            End Property
            Public Function Isa_nameNull() As Boolean
                Return IsNull("a_name")
            End Function
            Public Sub Seta_nameNull()
                SetNull("a_name")
            End Sub
            ''' <summary>
            ''' An empty a_priority cell and a stored 0 differ only through Isa_priorityNull, since
            ''' a_priority = Nothing passes 0 to SetValue.
            ''' </summary>
            Public Property a_priority As Integer
                Get
                    Return GetValue(Of Integer)("a_priority")
                End Get
                Set(ByVal value As Integer)
                    SetValue("a_priority", value)
                End Set
            End Property
            Public Function Isa_priorityNull() As Boolean
                Return IsNull("a_priority")
            End Function
            Public Sub Seta_priorityNull()
                SetNull("a_priority")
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
            ''' <summary>
            ''' is_custom is a separate cell from custom; each setter passes only its own column
            ''' name to SetValue.
            ''' </summary>
            Public Property is_custom As Boolean
                Get
                    Return GetValue(Of Boolean)("is_custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_custom", value)
                End Set
            End Property
            Public Function Isis_customNull() As Boolean
                Return IsNull("is_custom")
            End Function
            Public Sub Setis_customNull()
                SetNull("is_custom")
            End Sub
            ''' <summary>
            ''' doctype follows the same rule as a_priority: Nothing passes 0, and IsdoctypeNull
            ''' marks the empty case.
            ''' </summary>
            Public Property doctype As Integer
                Get
                    Return GetValue(Of Integer)("doctype")
                End Get
                Set(ByVal value As Integer)
                    SetValue("doctype", value)
                End Set
            End Property
            Public Function IsdoctypeNull() As Boolean
                Return IsNull("doctype")
            End Function
            Public Sub SetdoctypeNull()
                SetNull("doctype")
            End Sub
        End Class

    End Class

End Namespace
