' Holds the rows of the ViewMngProcAction view in a typed DataSet with one table built in code.
' Columns go in through Columns.Add instead of AddColumn, so no column is marked as a database
' column and the table has no primary key. Rows are made with NewViewMngProcActionRow and added
' with AddViewMngProcActionRow. ViewMngProcActionRow reads and writes through TypedRow: NULL text
' reads as "", a NULL of any other type throws StrongTypingException, and the IsXxxNull/SetXxxNull
' pairs test for and write NULL. The last three columns have neither helper.
Namespace GALRIRIX.GARTARO.Data

    ' The actions of each manager's procedure with their state (the view ViewMngProcAction). Pattern: ManagerDS.vb.
    Partial Public Class ViewMngProcActionDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ViewMngProcActionDS"
            ' The ViewMngProcAction property below finds this table under the name its constructor
            ' gives it.
            Tables.Add(New ViewMngProcActionDataTable())
        End Sub

        Public ReadOnly Property ViewMngProcAction As ViewMngProcActionDataTable
            Get
                Return CType(Tables("ViewMngProcAction"), ViewMngProcActionDataTable)
            End Get
        End Property

        Public Class ViewMngProcActionDataTable
            Inherits TypedTable(Of ViewMngProcActionRow)

            Public Sub New()
                ' The DataTable name and DbTableName are both ViewMngProcAction.
                MyBase.New("ViewMngProcAction", "ViewMngProcAction")
                ' No column is declared a key, so duplicate rows are accepted and Rows.Find on
                ' this table throws MissingPrimaryKeyException.
                Columns.Add("manproc_id", GetType(Guid))
                Columns.Add("manager_id", GetType(Guid))
                Columns.Add("procedure_id", GetType(Guid))
                Columns.Add("deptor_id", GetType(Guid))
                Columns.Add("action_id", GetType(Guid))
                Columns.Add("a_name", GetType(String))
                Columns.Add("a_priority", GetType(Integer))
                ' a_document_body is plain text; a NULL body reads as "".
                Columns.Add("a_document_body", GetType(String))
                Columns.Add("name", GetType(String))
                Columns.Add("p_shortname", GetType(String))
                Columns.Add("d_name", GetType(String))
                ' status and type are stored as plain Integers, and no range is checked here, so
                ' any Integer value is kept.
                Columns.Add("status", GetType(Integer))
                Columns.Add("type", GetType(Integer))
                Columns.Add("notes", GetType(String))
                ' deadline_type, deadline_days and deadline_base are separate columns from the
                ' a_deadline columns below, and nothing in this class keeps the two groups in
                ' step.
                Columns.Add("deadline_type", GetType(Integer))
                Columns.Add("deadline_days", GetType(Integer))
                Columns.Add("deadline_base", GetType(String))
                Columns.Add("done_action", GetType(Boolean))
                ' done_date and planned_date are DateTime columns with no default, so reading
                ' either one while it is NULL throws.
                Columns.Add("done_date", GetType(DateTime))
                Columns.Add("planned_date", GetType(DateTime))
                Columns.Add("deadline_modified", GetType(Boolean))
                Columns.Add("is_hided", GetType(Boolean))
                Columns.Add("account_id", GetType(Guid))
                Columns.Add("account_name", GetType(String))
                Columns.Add("assembly_id", GetType(Guid))
                Columns.Add("analytics_query_id", GetType(Guid))
                ' The deadline as the action form shows it: its kind (0 default, 1 manual, 2 a description only), whether the manager set it, the description.
                Columns.Add("a_deadline", GetType(Integer))
                ' a_deadline_modified is a column separate from deadline_modified above; writing
                ' one leaves the other unchanged.
                Columns.Add("a_deadline_modified", GetType(Boolean))
                Columns.Add("a_deadline_desc", GetType(String))
            End Sub

            Public Function NewViewMngProcActionRow() As ViewMngProcActionRow
                ' The new row is detached and every column starts as DBNull, since none has a
                ' default, so reading any non-text property before it is set throws.
                Return NewTypedRow()
            End Function

            Public Sub AddViewMngProcActionRow(ByVal row As ViewMngProcActionRow)
                ' No key means no duplicate check. The row must come from this table's
                ' NewViewMngProcActionRow, because DataRowCollection.Add throws ArgumentException
                ' for a row that belongs to another table.
                Rows.Add(row)
            End Sub

        End Class

        Public Class ViewMngProcActionRow
            Inherits TypedRow

            ''' <summary>
            ''' Called only through NewRowFromBuilder, which finds this Friend constructor by
            ''' reflection with NonPublic binding.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property manproc_id As Guid
                Get
                    ' A NULL manproc_id throws here; Ismanproc_idNull tests it first.
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    ' A boxed Guid is never Nothing, so no default is substituted; to store NULL,
                    ' call Setmanproc_idNull instead.
                    SetValue("manproc_id", value)
                End Set
            End Property
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                ' SetNull writes DBNull directly, while SetValue(Nothing) writes the column
                ' default; with no defaults in this table, both leave the column NULL.
                SetNull("manproc_id")
            End Sub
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
            Public Property procedure_id As Guid
                Get
                    Return GetValue(Of Guid)("procedure_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("procedure_id", value)
                End Set
            End Property
            Public Function Isprocedure_idNull() As Boolean
                Return IsNull("procedure_id")
            End Function
            Public Sub Setprocedure_idNull()
                SetNull("procedure_id")
            End Sub
            Public Property deptor_id As Guid
                Get
                    Return GetValue(Of Guid)("deptor_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("deptor_id", value)
                End Set
            End Property
            Public Function Isdeptor_idNull() As Boolean
                Return IsNull("deptor_id")
            End Function
            Public Sub Setdeptor_idNull()
                SetNull("deptor_id")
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
            Public Property a_name As String
                Get
                    ' A NULL a_name reads as "", so use Isa_nameNull to tell it apart from an
                    ' empty name.
                    Return GetValue(Of String)("a_name")
                End Get
                Set(ByVal value As String)
                    ' Passing Nothing stores DBNull, because the column has no default, which is
                    ' the same as Seta_nameNull.
                    SetValue("a_name", value)
                End Set
            End Property
            Public Function Isa_nameNull() As Boolean
                Return IsNull("a_name")
            End Function
            Public Sub Seta_nameNull()
                SetNull("a_name")
            End Sub
            Public Property a_priority As Integer
                Get
                    ' A NULL priority throws rather than reading 0.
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
            Public Property a_document_body As String
                Get
                    Return GetValue(Of String)("a_document_body")
                End Get
                Set(ByVal value As String)
                    SetValue("a_document_body", value)
                End Set
            End Property
            Public Function Isa_document_bodyNull() As Boolean
                Return IsNull("a_document_body")
            End Function
            Public Sub Seta_document_bodyNull()
                SetNull("a_document_body")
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
            Public Property status As Integer
                Get
                    ' Reading status while it is NULL throws; IsstatusNull tests it first.
                    Return GetValue(Of Integer)("status")
                End Get
                Set(ByVal value As Integer)
                    SetValue("status", value)
                End Set
            End Property
            Public Function IsstatusNull() As Boolean
                Return IsNull("status")
            End Function
            Public Sub SetstatusNull()
                SetNull("status")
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
            Public Property notes As String
                Get
                    Return GetValue(Of String)("notes")
                End Get
                Set(ByVal value As String)
                    SetValue("notes", value)
                End Set
            End Property
            Public Function IsnotesNull() As Boolean
                Return IsNull("notes")
            End Function
            Public Sub SetnotesNull()
                SetNull("notes")
            End Sub
            Public Property deadline_type As Integer
                Get
                    ' A NULL deadline_type throws; check Isdeadline_typeNull first.
                    Return GetValue(Of Integer)("deadline_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("deadline_type", value)
                End Set
            End Property
            Public Function Isdeadline_typeNull() As Boolean
                Return IsNull("deadline_type")
            End Function
            Public Sub Setdeadline_typeNull()
                SetNull("deadline_type")
            End Sub
            Public Property deadline_days As Integer
                Get
                    ' A NULL day count throws rather than reading 0, so test Isdeadline_daysNull
                    ' before reading.
                    Return GetValue(Of Integer)("deadline_days")
                End Get
                Set(ByVal value As Integer)
                    SetValue("deadline_days", value)
                End Set
            End Property
            Public Function Isdeadline_daysNull() As Boolean
                Return IsNull("deadline_days")
            End Function
            Public Sub Setdeadline_daysNull()
                SetNull("deadline_days")
            End Sub
            Public Property deadline_base As String
                Get
                    ' A NULL deadline_base reads as "".
                    Return GetValue(Of String)("deadline_base")
                End Get
                Set(ByVal value As String)
                    SetValue("deadline_base", value)
                End Set
            End Property
            Public Function Isdeadline_baseNull() As Boolean
                Return IsNull("deadline_base")
            End Function
            Public Sub Setdeadline_baseNull()
                SetNull("deadline_base")
            End Sub
            Public Property done_action As Boolean
                Get
                    ' done_action has no default, so NULL throws here instead of reading False.
                    Return GetValue(Of Boolean)("done_action")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("done_action", value)
                End Set
            End Property
            Public Function Isdone_actionNull() As Boolean
                Return IsNull("done_action")
            End Function
            Public Sub Setdone_actionNull()
                SetNull("done_action")
            End Sub
            Public Property done_date As DateTime
                Get
                    ' Test Isdone_dateNull before reading, because a NULL date throws.
                    Return GetValue(Of DateTime)("done_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("done_date", value)
                End Set
            End Property
            Public Function Isdone_dateNull() As Boolean
                Return IsNull("done_date")
            End Function
            Public Sub Setdone_dateNull()
                SetNull("done_date")
            End Sub
            Public Property planned_date As DateTime
                Get
                    ' A NULL planned_date throws, so call Isplanned_dateNull first.
                    Return GetValue(Of DateTime)("planned_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("planned_date", value)
                End Set
            End Property
            Public Function Isplanned_dateNull() As Boolean
                Return IsNull("planned_date")
            End Function
            Public Sub Setplanned_dateNull()
                SetNull("planned_date")
            End Sub
            Public Property deadline_modified As Boolean
                Get
                    ' This flag and a_deadline_modified are read and written independently.
                    Return GetValue(Of Boolean)("deadline_modified")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("deadline_modified", value)
                End Set
            End Property
            Public Function Isdeadline_modifiedNull() As Boolean
                Return IsNull("deadline_modified")
            End Function
            Public Sub Setdeadline_modifiedNull()
                SetNull("deadline_modified")
            End Sub
            Public Property is_hided As Boolean
                Get
                    ' A NULL is_hided throws rather than counting as not hidden.
                    Return GetValue(Of Boolean)("is_hided")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_hided", value)
                End Set
            End Property
            Public Function Isis_hidedNull() As Boolean
                Return IsNull("is_hided")
            End Function
            Public Sub Setis_hidedNull()
                SetNull("is_hided")
            End Sub
            Public Property account_id As Guid
                Get
                    ' A NULL account_id throws; Isaccount_idNull tests it first.
                    Return GetValue(Of Guid)("account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_id", value)
                End Set
            End Property
            Public Function Isaccount_idNull() As Boolean
                Return IsNull("account_id")
            End Function
            Public Sub Setaccount_idNull()
                SetNull("account_id")
            End Sub
            Public Property account_name As String
                Get
                    ' A NULL account_name reads as "".
                    Return GetValue(Of String)("account_name")
                End Get
                Set(ByVal value As String)
                    SetValue("account_name", value)
                End Set
            End Property
            Public Function Isaccount_nameNull() As Boolean
                Return IsNull("account_name")
            End Function
            Public Sub Setaccount_nameNull()
                SetNull("account_name")
            End Sub
            Public Property assembly_id As Guid
                Get
                    ' A NULL assembly_id throws; call Isassembly_idNull first.
                    Return GetValue(Of Guid)("assembly_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("assembly_id", value)
                End Set
            End Property
            Public Function Isassembly_idNull() As Boolean
                Return IsNull("assembly_id")
            End Function
            Public Sub Setassembly_idNull()
                SetNull("assembly_id")
            End Sub
            Public Property analytics_query_id As Guid
                Get
                    ' A NULL analytics_query_id throws; call Isanalytics_query_idNull first.
                    Return GetValue(Of Guid)("analytics_query_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("analytics_query_id", value)
                End Set
            End Property
            Public Function Isanalytics_query_idNull() As Boolean
                Return IsNull("analytics_query_id")
            End Function
            Public Sub Setanalytics_query_idNull()
                SetNull("analytics_query_id")
            End Sub
            Public Property a_deadline As Integer
                Get
                    ' There is no Isa_deadlineNull, so a row from NewViewMngProcActionRow whose
                    ' deadline kind was never set throws here; DataRow.IsNull("a_deadline") tests
                    ' it beforehand.
                    Return GetValue(Of Integer)("a_deadline")
                End Get
                Set(ByVal value As Integer)
                    SetValue("a_deadline", value)
                End Set
            End Property
            Public Property a_deadline_modified As Boolean
                Get
                    ' A NULL here throws, because the column has no default;
                    ' DataRow.IsNull("a_deadline_modified") is the available check.
                    Return GetValue(Of Boolean)("a_deadline_modified")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("a_deadline_modified", value)
                End Set
            End Property
            Public Property a_deadline_desc As String
                Get
                    ' A NULL description reads as "", and passing Nothing to the setter stores
                    ' DBNull, since the column has no default.
                    Return GetValue(Of String)("a_deadline_desc")
                End Get
                Set(ByVal value As String)
                    SetValue("a_deadline_desc", value)
                End Set
            End Property
        End Class

    End Class

End Namespace
