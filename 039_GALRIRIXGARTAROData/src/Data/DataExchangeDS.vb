' Holds two typed tables, DataExchange and ManagerDataExchange, each with a row class whose
' properties read and write named columns, plus Find methods that look a row up by a Guid through
' Rows.Find. Rows come in through DataAccess.Fill, which matches query columns to these column
' names, or through a NewXRow call followed by the matching AddXRow. DataAccess.Update then turns
' each row's state into SQL: an added row becomes an INSERT, a changed one an UPDATE, and a
' deleted one a DELETE by its original key values. The columns whose names begin with an
' underscore are extra columns that Update leaves out of that SQL.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class DataExchangeDS
        Inherits DataSet

        ''' <summary>
        ''' Both tables are added here, so every new DataExchangeDS starts with exactly these two
        ''' empty tables, and the two properties below find them by name.
        ''' </summary>
        Public Sub New()
            DataSetName = "DataExchangeDS"
            Tables.Add(New DataExchangeDataTable())
            Tables.Add(New ManagerDataExchangeDataTable())
        End Sub

        Public ReadOnly Property DataExchange As DataExchangeDataTable
            Get
                ' The lookup is by table name, so it depends on the name the table got in its
                ' constructor; Tables returns Nothing for a missing name and CType passes Nothing
                ' through, so a renamed table would show up here as Nothing, not as an error.
                Return CType(Tables("DataExchange"), DataExchangeDataTable)
            End Get
        End Property

        Public ReadOnly Property ManagerDataExchange As ManagerDataExchangeDataTable
            Get
                Return CType(Tables("ManagerDataExchange"), ManagerDataExchangeDataTable)
            End Get
        End Property

        Public Class DataExchangeDataTable
            Inherits TypedTable(Of DataExchangeRow)

            Public Sub New()
                MyBase.New("DataExchange", "DataExchange")
                ' The third argument True appears only here and on manager_id, the columns that
                ' the two Find methods search by.
                AddColumn("manproc_id", GetType(Guid), True)
                AddColumn("is_use_access_available", GetType(Boolean))
                AddColumn("is_use_data_mart", GetType(Boolean))
                AddColumn("is_use_data_mart_km", GetType(Boolean))
                AddColumn("is_use_data_mart_report", GetType(Boolean))
                AddColumn("is_use_data_mart_rtt", GetType(Boolean))
                AddColumn("send_km_for_bidding", GetType(Boolean))
                AddColumn("outcome_source_type", GetType(Integer))
                AddColumn("date_exchange_finish", GetType(DateTime))
                ' These three columns are added with plain Columns.Add, so their
                ' ExtendedProperties are empty, and DataAccess.Update, which writes only columns
                ' marked with the db property, never sends them to the database; a Fill whose
                ' query returns columns with these names still fills them.
                Columns.Add("_debtor_name", GetType(String))
                Columns.Add("_procedure_type", GetType(String))
                Columns.Add("_case_number", GetType(String))
            End Sub

            ''' <summary>
            ''' The row comes back detached: it is not yet in Rows and not in the Added state until
            ''' AddDataExchangeRow adds it, and only then will DataAccess.Update write it as an
            ''' INSERT.
            ''' </summary>
            Public Function NewDataExchangeRow() As DataExchangeRow
                Return NewTypedRow()
            End Function

            Public Sub AddDataExchangeRow(ByVal row As DataExchangeRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find searches by the table's primary key and returns Nothing when no row has
            ''' this value; it throws if the table has no primary key, which is also the condition
            ''' under which DataAccess.Update throws BOException.
            ''' </summary>
            Public Function FindBymanproc_id(ByVal manproc_id As Guid) As DataExchangeRow
                Return CType(Rows.Find(manproc_id), DataExchangeRow)
            End Function
        End Class

        Public Class DataExchangeRow
            Inherits TypedRow

            ''' <summary>
            ''' Because this constructor is Friend and takes a DataRowBuilder, code outside the
            ''' assembly gets rows only from the table, through NewDataExchangeRow or Fill.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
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
            Public Property is_use_access_available As Boolean
                Get
                    Return GetValue(Of Boolean)("is_use_access_available")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_use_access_available", value)
                End Set
            End Property
            Public Function Isis_use_access_availableNull() As Boolean
                Return IsNull("is_use_access_available")
            End Function
            Public Sub Setis_use_access_availableNull()
                SetNull("is_use_access_available")
            End Sub
            Public Property is_use_data_mart As Boolean
                Get
                    Return GetValue(Of Boolean)("is_use_data_mart")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_use_data_mart", value)
                End Set
            End Property
            Public Function Isis_use_data_martNull() As Boolean
                Return IsNull("is_use_data_mart")
            End Function
            Public Sub Setis_use_data_martNull()
                SetNull("is_use_data_mart")
            End Sub
            Public Property is_use_data_mart_km As Boolean
                Get
                    Return GetValue(Of Boolean)("is_use_data_mart_km")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_use_data_mart_km", value)
                End Set
            End Property
            Public Function Isis_use_data_mart_kmNull() As Boolean
                Return IsNull("is_use_data_mart_km")
            End Function
            Public Sub Setis_use_data_mart_kmNull()
                SetNull("is_use_data_mart_km")
            End Sub
            Public Property is_use_data_mart_report As Boolean
                Get
                    Return GetValue(Of Boolean)("is_use_data_mart_report")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_use_data_mart_report", value)
                End Set
            End Property
            Public Function Isis_use_data_mart_reportNull() As Boolean
                Return IsNull("is_use_data_mart_report")
            End Function
            Public Sub Setis_use_data_mart_reportNull()
                SetNull("is_use_data_mart_report")
            End Sub
            Public Property is_use_data_mart_rtt As Boolean
                Get
                    Return GetValue(Of Boolean)("is_use_data_mart_rtt")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_use_data_mart_rtt", value)
                End Set
            End Property
            Public Function Isis_use_data_mart_rttNull() As Boolean
                Return IsNull("is_use_data_mart_rtt")
            End Function
            Public Sub Setis_use_data_mart_rttNull()
                SetNull("is_use_data_mart_rtt")
            End Sub
            Public Property send_km_for_bidding As Boolean
                Get
                    Return GetValue(Of Boolean)("send_km_for_bidding")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("send_km_for_bidding", value)
                End Set
            End Property
            Public Function Issend_km_for_biddingNull() As Boolean
                Return IsNull("send_km_for_bidding")
            End Function
            Public Sub Setsend_km_for_biddingNull()
                SetNull("send_km_for_bidding")
            End Sub
            ''' <summary>
            ''' Typed as Integer here; its meaning is defined by the code that reads and writes it,
            ''' not by this class.
            ''' </summary>
            Public Property outcome_source_type As Integer
                Get
                    Return GetValue(Of Integer)("outcome_source_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("outcome_source_type", value)
                End Set
            End Property
            Public Function Isoutcome_source_typeNull() As Boolean
                Return IsNull("outcome_source_type")
            End Function
            Public Sub Setoutcome_source_typeNull()
                SetNull("outcome_source_type")
            End Sub
            ''' <summary>
            ''' Has no setter and no Set...Null method, so through this row class
            ''' date_exchange_finish can only be read; its value comes from Fill or from code that
            ''' writes the column by name.
            ''' </summary>
            Public ReadOnly Property date_exchange_finish As DateTime
                Get
                    Return GetValue(Of DateTime)("date_exchange_finish")
                End Get
            End Property
            ''' <summary>
            ''' Check this before reading date_exchange_finish on a row whose query can return NULL
            ''' for that column.
            ''' </summary>
            Public Function Isdate_exchange_finishNull() As Boolean
                Return IsNull("date_exchange_finish")
            End Function
            ''' <summary>
            ''' Changing this value still makes an unchanged row Modified, so the next
            ''' DataAccess.Update sends an UPDATE for the row that rewrites only the marked columns,
            ''' with their current values.
            ''' </summary>
            Public Property _debtor_name As String
                Get
                    Return GetValue(Of String)("_debtor_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_debtor_name", value)
                End Set
            End Property
            Public Function Is_debtor_nameNull() As Boolean
                Return IsNull("_debtor_name")
            End Function
            Public Sub Set_debtor_nameNull()
                SetNull("_debtor_name")
            End Sub
            Public Property _procedure_type As String
                Get
                    Return GetValue(Of String)("_procedure_type")
                End Get
                Set(ByVal value As String)
                    SetValue("_procedure_type", value)
                End Set
            End Property
            Public Function Is_procedure_typeNull() As Boolean
                Return IsNull("_procedure_type")
            End Function
            Public Sub Set_procedure_typeNull()
                SetNull("_procedure_type")
            End Sub
            Public Property _case_number As String
                Get
                    Return GetValue(Of String)("_case_number")
                End Get
                Set(ByVal value As String)
                    SetValue("_case_number", value)
                End Set
            End Property
            Public Function Is_case_numberNull() As Boolean
                Return IsNull("_case_number")
            End Function
            Public Sub Set_case_numberNull()
                SetNull("_case_number")
            End Sub
        End Class

        ''' <summary>
        ''' Built the same way as DataExchangeDataTable, but it has only three columns and no
        ''' underscore extras, so every column it has comes from AddColumn.
        ''' </summary>
        Public Class ManagerDataExchangeDataTable
            Inherits TypedTable(Of ManagerDataExchangeRow)

            Public Sub New()
                MyBase.New("ManagerDataExchange", "ManagerDataExchange")
                AddColumn("manager_id", GetType(Guid), True)
                AddColumn("is_accept_access", GetType(Boolean))
                AddColumn("is_accept_data_mart", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' As with NewDataExchangeRow, the row stays detached and is not written by
            ''' DataAccess.Update until AddManagerDataExchangeRow puts it in Rows.
            ''' </summary>
            Public Function NewManagerDataExchangeRow() As ManagerDataExchangeRow
                Return NewTypedRow()
            End Function

            Public Sub AddManagerDataExchangeRow(ByVal row As ManagerDataExchangeRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Follows the same Rows.Find rules as FindBymanproc_id: it returns Nothing when no row
            ''' matches and throws when the table has no primary key.
            ''' </summary>
            Public Function FindBymanager_id(ByVal manager_id As Guid) As ManagerDataExchangeRow
                Return CType(Rows.Find(manager_id), ManagerDataExchangeRow)
            End Function
        End Class

        Public Class ManagerDataExchangeRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend like the DataExchangeRow constructor, so rows come only from
            ''' NewManagerDataExchangeRow or from Fill.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' A changed manager_id goes to DataAccess.Update as a new SET value, and if manager_id
            ''' is the key, the row is still matched by its Original value.
            ''' </summary>
            Public Property manager_id As Guid
                Get
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manager_id", value)
                End Set
            End Property
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            Public Sub Setmanager_idNull()
                SetNull("manager_id")
            End Sub
            Public Property is_accept_access As Boolean
                Get
                    Return GetValue(Of Boolean)("is_accept_access")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_accept_access", value)
                End Set
            End Property
            Public Function Isis_accept_accessNull() As Boolean
                Return IsNull("is_accept_access")
            End Function
            Public Sub Setis_accept_accessNull()
                SetNull("is_accept_access")
            End Sub
            Public Property is_accept_data_mart As Boolean
                Get
                    Return GetValue(Of Boolean)("is_accept_data_mart")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_accept_data_mart", value)
                End Set
            End Property
            ''' <summary>
            ''' Call this before reading is_accept_data_mart when the column may hold DBNull, for
            ''' example after a Fill from a query that leaves it NULL.
            ''' </summary>
            Public Function Isis_accept_data_martNull() As Boolean
                Return IsNull("is_accept_data_mart")
            End Function
            Public Sub Setis_accept_data_martNull()
                SetNull("is_accept_data_mart")
            End Sub
        End Class

    End Class

End Namespace
