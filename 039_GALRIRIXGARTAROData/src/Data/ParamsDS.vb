' Keeps parameters in one Params table, each row keyed by param_id and tied to a document_id. A
' row names the parameter, its data source and data name, its type as a string, whether it is
' visible, and two parent ids. Rows are made with NewParamsRow and added with AddParamsRow, either
' as a filled row or through the overload that sets every column and adds the row in one call.
' FindByparam_id then looks them up by id.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ParamsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ParamsDS"
            Tables.Add(New ParamsDataTable())
        End Sub

        Public ReadOnly Property Params As ParamsDataTable
            Get
                ' Finds the table by the name Params on each call, and gives Nothing if no table
                ' by that name is in the set.
                Return CType(Tables("Params"), ParamsDataTable)
            End Get
        End Property

        Public Class ParamsDataTable
            Inherits TypedTable(Of ParamsRow)

            Public Sub New()
                MyBase.New("Params", "Params")
                ' param_id is the only column added with True, and it is what FindByparam_id
                ' searches through Rows.Find.
                AddColumn("param_id", GetType(Guid), True)
                AddColumn("document_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("datasource", GetType(String))
                AddColumn("dataname", GetType(String))
                AddColumn("type", GetType(String))
                AddColumn("visible", GetType(Boolean))
                AddColumn("parent_id", GetType(Guid))
                AddColumn("parent_action_id", GetType(Guid))
            End Sub

            Public Function NewParamsRow() As ParamsRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Adds a row made by NewParamsRow. Rows.Add refuses a row that already belongs to this
            ''' or another table.
            ''' </summary>
            Public Sub AddParamsRow(ByVal row As ParamsRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' The arguments do not follow the column order: type comes before datasource and
            ''' dataname, and param_id comes sixth after document_id. A call written in column order
            ''' would put values in the wrong columns with no compile error, since the swapped
            ''' strings are all String and the swapped ids are all Guid.
            ''' </summary>
            Public Function AddParamsRow(ByVal document_id As Guid, ByVal name As String, ByVal type As String, ByVal datasource As String, ByVal dataname As String,
                                         ByVal param_id As Guid, ByVal parent_id As Guid, ByVal parent_action_id As Guid, ByVal visible As Boolean) As ParamsRow
                ' Every column is set before Rows.Add, so the row enters the table complete. The
                ' Guid and Boolean arguments are value types, so this overload cannot ask for a
                ' null parent_id, parent_action_id or visible; use the Set...Null methods on the
                ' returned row for that.
                Dim row = NewParamsRow()
                row.param_id = param_id
                row.document_id = document_id
                row.name = name
                row.datasource = datasource
                row.dataname = dataname
                row.type = type
                row.visible = visible
                row.parent_id = parent_id
                row.parent_action_id = parent_action_id
                ' If param_id already exists and is the table's key, Rows.Add throws and the row
                ' stays out of the table. Otherwise the added row is returned for further use.
                Rows.Add(row)
                Return row
            End Function

            ''' <summary>
            ''' Returns Nothing when no row has this param_id, so check the result before using it.
            ''' </summary>
            Public Function FindByparam_id(ByVal param_id As Guid) As ParamsRow
                Return CType(Rows.Find(param_id), ParamsRow)
            End Function
        End Class

        Public Class ParamsRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so rows are only built by the table through NewParamsRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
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
            Public Property datasource As String
                Get
                    Return GetValue(Of String)("datasource")
                End Get
                Set(ByVal value As String)
                    SetValue("datasource", value)
                End Set
            End Property
            Public Function IsdatasourceNull() As Boolean
                Return IsNull("datasource")
            End Function
            Public Sub SetdatasourceNull()
                SetNull("datasource")
            End Sub
            Public Property dataname As String
                Get
                    Return GetValue(Of String)("dataname")
                End Get
                Set(ByVal value As String)
                    SetValue("dataname", value)
                End Set
            End Property
            Public Function IsdatanameNull() As Boolean
                Return IsNull("dataname")
            End Function
            Public Sub SetdatanameNull()
                SetNull("dataname")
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
            ''' visible may be True, False or null. IsvisibleNull tells a parameter with no setting
            ''' apart from a hidden one.
            ''' </summary>
            Public Property visible As Boolean
                Get
                    Return GetValue(Of Boolean)("visible")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("visible", value)
                End Set
            End Property
            Public Function IsvisibleNull() As Boolean
                Return IsNull("visible")
            End Function
            Public Sub SetvisibleNull()
                SetNull("visible")
            End Sub
            ''' <summary>
            ''' parent_id and parent_action_id are separate Guid columns that may each be null. Test
            ''' them with Isparent_idNull and Isparent_action_idNull before reading, since a Guid
            ''' getter has no null to return.
            ''' </summary>
            Public Property parent_id As Guid
                Get
                    Return GetValue(Of Guid)("parent_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("parent_id", value)
                End Set
            End Property
            Public Function Isparent_idNull() As Boolean
                Return IsNull("parent_id")
            End Function
            Public Sub Setparent_idNull()
                SetNull("parent_id")
            End Sub
            Public Property parent_action_id As Guid
                Get
                    Return GetValue(Of Guid)("parent_action_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("parent_action_id", value)
                End Set
            End Property
            Public Function Isparent_action_idNull() As Boolean
                Return IsNull("parent_action_id")
            End Function
            Public Sub Setparent_action_idNull()
                SetNull("parent_action_id")
            End Sub
        End Class

    End Class

End Namespace
