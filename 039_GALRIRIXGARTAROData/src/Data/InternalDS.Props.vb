' Adds a Props table to InternalDS. Each row holds a document_id, datasource and dataname strings,
' a name, a type and value stored as text, a param_id, two Boolean flags and a context_name.
' AddOtherTables is the body of the partial method that InternalDS's constructor calls after
' registering its accounting tables, so every new InternalDS has Props. Rows are created with
' NewPropsRow or the nine-value AddPropsRow overload, and taken out again with RemovePropsRow.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The values of a document's parameters while it is generated (filled by 004's generators, edited in the generation form). Pattern: ManagerDS.vb.</summary>
    Partial Public Class InternalDS

        ''' <summary>
        ''' This implements the partial method declared in InternalDS.vb. When a partial method has
        ''' no implementation, Visual Basic drops the call entirely, so this sub is what puts the
        ''' Props table into the DataSet.
        ''' </summary>
        Private Sub AddOtherTables()
            Tables.Add(New PropsDataTable())
        End Sub

        ''' <summary>
        ''' The table is found by name, not by position, so it still works although Props is added
        ''' after the four accounting tables.
        ''' </summary>
        Public ReadOnly Property Props As PropsDataTable
            Get
                Return CType(Tables("Props"), PropsDataTable)
            End Get
        End Property

        Public Class PropsDataTable
            Inherits TypedTable(Of PropsRow)

            ''' <summary>
            ''' Both type and value are plain strings, so any typed parameter value is kept as text.
            ''' No column is given the extra True argument, and the table offers no lookup by key.
            ''' </summary>
            Public Sub New()
                MyBase.New("Props", "Props")
                AddColumn("document_id", GetType(Guid))
                AddColumn("datasource", GetType(String))
                AddColumn("dataname", GetType(String))
                AddColumn("name", GetType(String))
                AddColumn("type", GetType(String))
                AddColumn("value", GetType(String))
                AddColumn("param_id", GetType(Guid))
                AddColumn("cdata", GetType(Boolean))
                AddColumn("visible", GetType(Boolean))
                ' The context a parameter belongs to (empty for the document's general parameters).
                AddColumn("context_name", GetType(String))
            End Sub

            ''' <summary>
            ''' Returns a detached row with all ten columns. It joins the table only through
            ''' AddPropsRow.
            ''' </summary>
            Public Function NewPropsRow() As PropsRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table, so each row is added once.
            ''' </summary>
            Public Sub AddPropsRow(ByVal row As PropsRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' ItemArray assigns values by position, so the nine arguments must stay in the
            ''' constructor's column order. For example, param_id is the seventh element and lands
            ''' in the seventh column. context_name, the tenth column, is not in the array, so this
            ''' overload leaves it as the new row has it. The row is attached only after all nine
            ''' values are set.
            ''' </summary>
            Public Function AddPropsRow(ByVal document_id As Guid, ByVal datasource As String, ByVal dataname As String, ByVal name As String,
                                        ByVal type As String, ByVal value As String, ByVal param_id As Guid, ByVal cdata As Boolean,
                                        ByVal visible As Boolean) As PropsRow
                Dim row = NewPropsRow()
                row.ItemArray = New Object() {document_id, datasource, dataname, name, type, value, param_id, cdata, visible}
                Rows.Add(row)
                Return row
            End Function

            ''' <summary>
            ''' Rows.Remove deletes the row and accepts the change at once. The removal therefore
            ''' leaves no Deleted row for GetChanges to report or RejectChanges to undo.
            ''' </summary>
            Public Sub RemovePropsRow(ByVal row As PropsRow)
                Rows.Remove(row)
            End Sub
        End Class

        ''' <summary>
        ''' Of all the columns, only name and value get Is...Null checks, and none gets a Set...Null
        ''' method.
        ''' </summary>
        Public Class PropsRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property document_id As Guid
                Get
                    Return GetValue(Of Guid)("document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("document_id", value)
                End Set
            End Property
            Public Property datasource As String
                Get
                    Return GetValue(Of String)("datasource")
                End Get
                Set(ByVal value As String)
                    SetValue("datasource", value)
                End Set
            End Property
            Public Property dataname As String
                Get
                    Return GetValue(Of String)("dataname")
                End Get
                Set(ByVal value As String)
                    SetValue("dataname", value)
                End Set
            End Property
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
            Public Property type As String
                Get
                    Return GetValue(Of String)("type")
                End Get
                Set(ByVal value As String)
                    SetValue("type", value)
                End Set
            End Property
            Public Property value As String
                Get
                    Return GetValue(Of String)("value")
                End Get
                Set(ByVal value As String)
                    SetValue("value", value)
                End Set
            End Property
            Public Function IsvalueNull() As Boolean
                Return IsNull("value")
            End Function
            Public Property param_id As Guid
                Get
                    Return GetValue(Of Guid)("param_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("param_id", value)
                End Set
            End Property
            Public Property cdata As Boolean
                Get
                    Return GetValue(Of Boolean)("cdata")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("cdata", value)
                End Set
            End Property
            Public Property visible As Boolean
                Get
                    Return GetValue(Of Boolean)("visible")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("visible", value)
                End Set
            End Property
            ''' <summary>
            ''' context_name is the one column the nine-value AddPropsRow leaves out, so this setter
            ''' is the typed way to fill it.
            ''' </summary>
            Public Property context_name As String
                Get
                    Return GetValue(Of String)("context_name")
                End Get
                Set(ByVal value As String)
                    SetValue("context_name", value)
                End Set
            End Property
        End Class

    End Class

End Namespace
