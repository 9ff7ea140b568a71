' Carries the log of users' changes as one Logs table, whose rows LogsController fills and
' LogsBO.Update writes inside the caller's transaction. LogsController takes a detached row from
' NewLogsRow, sets its identity, time, action, text, user, procedure, table and section columns,
' and sets id_record when it can. It then attaches the row with AddLogsRow, and the set keeps
' every added entry until SaveLogsToDB. Each column has a typed property and an Is...Null test,
' because some columns can be left unset.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The log of the users' changes (Logs): who did what to which record of which procedure, in which section. Pattern: ManagerDS.vb.</summary>
    Public Class LogsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "LogsDS"
            Tables.Add(New LogsDataTable())
        End Sub

        Public ReadOnly Property Logs As LogsDataTable
            Get
                Return CType(Tables("Logs"), LogsDataTable)
            End Get
        End Property

        Public Class LogsDataTable
            Inherits TypedTable(Of LogsRow)

            Public Sub New()
                MyBase.New("Logs", "Logs")
                ' log_id is the only column here added with True, and LogsController gives every
                ' entry a fresh value from Guid.NewGuid().
                AddColumn("log_id", GetType(Guid), True)
                ' LogsController sets this from DateTime.Now, which is the local clock of the
                ' machine writing the entry, not UTC.
                AddColumn("date_change", GetType(DateTime))
                AddColumn("act_event", GetType(String))
                AddColumn("description", GetType(String))
                AddColumn("user_id", GetType(Guid))
                AddColumn("manproc_id", GetType(Guid))
                ' id_record is set only when the changed row's table has a first key column of
                ' type Guid that holds a value; for a deleted row, its Original version is read
                ' because its current values can no longer be read. Otherwise the column stays
                ' null, so check Isid_recordNull before reading id_record.
                AddColumn("id_record", GetType(Guid))
                ' This holds the table's DataAccess.DbTableProperty extended property when that
                ' property is present, and otherwise the DataTable's own name.
                AddColumn("name_table", GetType(String))
                ' This holds one of the fixed names from LogsController.SectionName. For example,
                ' a CreditorClaim row with isRegistry False and isBuilding True gets "Реестр жилых
                ' помещений", and a table not in its list gets "Делопроизводство".
                AddColumn("name_section", GetType(String))
                ' The names the log screen shows (LogsBO: the user's login, "debtor procedure").
                Columns.Add("_user_name", GetType(String))
                ' These two columns go through Columns.Add instead of AddColumn, so they are
                ' outside whatever AddColumn sets up. LogsController does not fill them, so after
                ' AddLogsRow they stay null until other code sets them.
                Columns.Add("_procedure_name", GetType(String))
            End Sub

            Public Function NewLogsRow() As LogsRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Only rows added here are in the table that LogsController passes to LogsBO.Update; a
            ''' row from NewLogsRow that is never added is not written.
            ''' </summary>
            Public Sub AddLogsRow(ByVal row As LogsRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class LogsRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property log_id As Guid
                Get
                    Return GetValue(Of Guid)("log_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("log_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Each Is...Null test reads the same column name as its property; call it before the
            ''' getter of a column that may be unset, such as id_record or the two display-name
            ''' columns.
            ''' </summary>
            Public Function Islog_idNull() As Boolean
                Return IsNull("log_id")
            End Function
            Public Property date_change As DateTime
                Get
                    Return GetValue(Of DateTime)("date_change")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_change", value)
                End Set
            End Property
            Public Function Isdate_changeNull() As Boolean
                Return IsNull("date_change")
            End Function
            Public Property act_event As String
                Get
                    Return GetValue(Of String)("act_event")
                End Get
                Set(ByVal value As String)
                    SetValue("act_event", value)
                End Set
            End Property
            Public Function Isact_eventNull() As Boolean
                Return IsNull("act_event")
            End Function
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
            Public Property id_record As Guid
                Get
                    Return GetValue(Of Guid)("id_record")
                End Get
                Set(ByVal value As Guid)
                    SetValue("id_record", value)
                End Set
            End Property
            Public Function Isid_recordNull() As Boolean
                Return IsNull("id_record")
            End Function
            Public Property name_table As String
                Get
                    Return GetValue(Of String)("name_table")
                End Get
                Set(ByVal value As String)
                    SetValue("name_table", value)
                End Set
            End Property
            Public Function Isname_tableNull() As Boolean
                Return IsNull("name_table")
            End Function
            Public Property name_section As String
                Get
                    Return GetValue(Of String)("name_section")
                End Get
                Set(ByVal value As String)
                    SetValue("name_section", value)
                End Set
            End Property
            Public Function Isname_sectionNull() As Boolean
                Return IsNull("name_section")
            End Function
            Public Property _user_name As String
                Get
                    Return GetValue(Of String)("_user_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_user_name", value)
                End Set
            End Property
            Public Function Is_user_nameNull() As Boolean
                Return IsNull("_user_name")
            End Function
            Public Property _procedure_name As String
                Get
                    Return GetValue(Of String)("_procedure_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_procedure_name", value)
                End Set
            End Property
            Public Function Is_procedure_nameNull() As Boolean
                Return IsNull("_procedure_name")
            End Function
        End Class

    End Class

End Namespace
