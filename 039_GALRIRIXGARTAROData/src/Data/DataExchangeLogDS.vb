' A typed DataSet that carries one table of log entries, each with a Guid key, a user Guid, start
' and finish times, two text fields, a timer flag and a _username text column. The set's
' constructor adds the single DataExchangeLogDataTable, and the DataExchangeLog property returns
' it by name. The table defines its columns in its constructor, builds detached rows with
' NewDataExchangeLogRow, inserts them with AddDataExchangeLogRow and finds them by key with
' FindBydata_exchange_log_id. Each row exposes every column as a typed property with an Is…Null
' test and a Set…Null writer. All of them reach the cell through the base row by column name, so
' those name strings must match the table's.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class DataExchangeLogDS
        Inherits DataSet

        ''' <summary>
        ''' The table is added once, here. Tables.Add throws DuplicateNameException if a table of
        ''' the same name is already in the set, so adding it a second time elsewhere would fail.
        ''' </summary>
        Public Sub New()
            DataSetName = "DataExchangeLogDS"
            Tables.Add(New DataExchangeLogDataTable())
        End Sub

        Public ReadOnly Property DataExchangeLog As DataExchangeLogDataTable
            Get
                ' The indexer returns Nothing when no table has this name, and CType passes
                ' Nothing on. The string must therefore stay equal to the one the table's
                ' constructor passes to its base, or the property quietly returns Nothing.
                Return CType(Tables("DataExchangeLog"), DataExchangeLogDataTable)
            End Get
        End Property

        Public Class DataExchangeLogDataTable
            Inherits TypedTable(Of DataExchangeLogRow)

            Public Sub New()
                MyBase.New("DataExchangeLog", "DataExchangeLog")
                AddColumn("data_exchange_log_id", GetType(Guid), True)
                AddColumn("user_id", GetType(Guid))
                AddColumn("start_date", GetType(DateTime))
                AddColumn("finish_date", GetType(DateTime))
                AddColumn("description", GetType(String))
                AddColumn("filepath", GetType(String))
                AddColumn("is_started_by_timer", GetType(Boolean))
                ' _username is added straight to Columns rather than through AddColumn, so nothing
                ' AddColumn does reaches it. A plain DataColumn allows DBNull, so new rows leave
                ' this cell null until a caller fills it.
                Columns.Add("_username", GetType(String))
            End Sub

            Public Function NewDataExchangeLogRow() As DataExchangeLogRow
                Return NewTypedRow()
            End Function

            Public Sub AddDataExchangeLogRow(ByVal row As DataExchangeLogRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find works only once the table has a primary key, and it returns Nothing when
            ''' no row has the given Guid. Rows that have been created but not yet added are not
            ''' searched.
            ''' </summary>
            Public Function FindBydata_exchange_log_id(ByVal data_exchange_log_id As Guid) As DataExchangeLogRow
                Return CType(Rows.Find(data_exchange_log_id), DataExchangeLogRow)
            End Function
        End Class

        Public Class DataExchangeLogRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Guid is a value type and cannot carry a database null, so Isdata_exchange_log_idNull
            ''' is the way to tell an empty cell from a stored key.
            ''' </summary>
            Public Property data_exchange_log_id As Guid
                Get
                    Return GetValue(Of Guid)("data_exchange_log_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("data_exchange_log_id", value)
                End Set
            End Property
            Public Function Isdata_exchange_log_idNull() As Boolean
                Return IsNull("data_exchange_log_id")
            End Function
            Public Sub Setdata_exchange_log_idNull()
                SetNull("data_exchange_log_id")
            End Sub
            Public Property user_id As Guid
                Get
                    Return GetValue(Of Guid)("user_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("user_id", value)
                End Set
            End Property
            Public Function Isuser_idNull() As Boolean
                Return IsNull("user_id")
            End Function
            Public Sub Setuser_idNull()
                SetNull("user_id")
            End Sub
            ''' <summary>
            ''' Start and finish are independent cells. Nothing in the row requires a finish_date or
            ''' orders it after start_date, so a row can hold a start with a null finish.
            ''' </summary>
            Public Property start_date As DateTime
                Get
                    Return GetValue(Of DateTime)("start_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("start_date", value)
                End Set
            End Property
            Public Function Isstart_dateNull() As Boolean
                Return IsNull("start_date")
            End Function
            Public Sub Setstart_dateNull()
                SetNull("start_date")
            End Sub
            Public Property finish_date As DateTime
                Get
                    Return GetValue(Of DateTime)("finish_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("finish_date", value)
                End Set
            End Property
            Public Function Isfinish_dateNull() As Boolean
                Return IsNull("finish_date")
            End Function
            Public Sub Setfinish_dateNull()
                SetNull("finish_date")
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
            Public Property filepath As String
                Get
                    Return GetValue(Of String)("filepath")
                End Get
                Set(ByVal value As String)
                    SetValue("filepath", value)
                End Set
            End Property
            Public Function IsfilepathNull() As Boolean
                Return IsNull("filepath")
            End Function
            Public Sub SetfilepathNull()
                SetNull("filepath")
            End Sub
            ''' <summary>
            ''' The Boolean property has two values but the cell has three states. True, False and
            ''' null can only be told apart by pairing the property with Isis_started_by_timerNull.
            ''' </summary>
            Public Property is_started_by_timer As Boolean
                Get
                    Return GetValue(Of Boolean)("is_started_by_timer")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_started_by_timer", value)
                End Set
            End Property
            Public Function Isis_started_by_timerNull() As Boolean
                Return IsNull("is_started_by_timer")
            End Function
            Public Sub Setis_started_by_timerNull()
                SetNull("is_started_by_timer")
            End Sub
            Public Property _username As String
                Get
                    Return GetValue(Of String)("_username")
                End Get
                Set(ByVal value As String)
                    SetValue("_username", value)
                End Set
            End Property
            Public Function Is_usernameNull() As Boolean
                Return IsNull("_username")
            End Function
            Public Sub Set_usernameNull()
                SetNull("_username")
            End Sub
        End Class

    End Class

End Namespace
