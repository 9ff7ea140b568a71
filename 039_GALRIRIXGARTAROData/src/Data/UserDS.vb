' Holds user records in a typed DataSet with one table, read from and written to the database
' table UserList. UserDataTable declares every column through AddColumn, so each column is marked
' as a database column and user_id alone forms the primary key. UserRow properties go through
' TypedRow.GetValue and SetValue. A NULL text column reads as "". A NULL Guid, Integer, Short,
' Boolean or DateTime column throws StrongTypingException unless the column has a default. The
' IsXxxNull functions let callers test for NULL before reading.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class UserDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "UserDS"
            Tables.Add(New UserDataTable())
        End Sub

        Public ReadOnly Property User As UserDataTable
            Get
                Return CType(Tables("User"), UserDataTable)
            End Get
        End Property

        Public Class UserDataTable
            Inherits TypedTable(Of UserRow)

            Public Sub New()
                ' "User" is the DataTable name that the User property looks up, while "UserList"
                ' is stored as DbTableName, so the two names differ in this set.
                MyBase.New("User", "UserList")
                ' Only user_id passes isKey, so it alone is the key that FindByuser_id searches,
                ' and it cannot hold DBNull once the row is in the table.
                AddColumn("user_id", GetType(Guid), True)
                AddColumn("manager_id", GetType(Guid))
                AddColumn("login", GetType(String))
                AddColumn("password", GetType(String))
                AddColumn("fullname", GetType(String))
                AddColumn("accesslevel", GetType(Integer))
                AddColumn("club_au_login", GetType(String))
                AddColumn("club_au_password", GetType(String))
                AddColumn("club_au_auto_login", GetType(Boolean))
                AddColumn("club_au_is_opened", GetType(Boolean))
                AddColumn("data_exchange_settings", GetType(String))
                AddColumn("data_exchange_finish", GetType(DateTime))
                AddColumn("open_create_form_claim", GetType(Boolean))
                ' This is the only column default in the table. New rows start with False, and a
                ' NULL read through GetValue returns False instead of throwing, unlike
                ' open_create_form_claim above.
                AddColumn("open_create_form_claim_cur", GetType(Boolean)).DefaultValue = False
                AddColumn("account_summary_settings", GetType(String))
                AddColumn("scheduller_options", GetType(String))
                AddColumn("settings_auto_exclude_living_wage", GetType(Short))
            End Sub

            Public Function NewUserRow() As UserRow
                ' NewTypedRow reaches NewRowFromBuilder, which builds the UserRow through its
                ' Friend constructor; the row stays detached until AddUserRow.
                Return NewTypedRow()
            End Function

            Public Sub AddUserRow(ByVal row As UserRow)
                ' Adding enforces the primary key, so a second row with a user_id already in the
                ' table raises ConstraintException.
                Rows.Add(row)
            End Sub

            Public Function FindByuser_id(ByVal user_id As Guid) As UserRow
                ' Returns Nothing when no row has that id.
                Return CType(Rows.Find(user_id), UserRow)
            End Function
        End Class

        Public Class UserRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property user_id As Guid
                Get
                    ' There is no Isuser_idNull. A row in the table holds a key value, but a
                    ' detached row whose id was never set throws here.
                    Return GetValue(Of Guid)("user_id")
                End Get
                Set(ByVal value As Guid)
                    ' The Guid arrives boxed and is never Nothing, so SetValue never falls back to
                    ' a default, and Guid.Empty is stored as it is.
                    SetValue("user_id", value)
                End Set
            End Property
            Public Property manager_id As Guid
                Get
                    ' When manager_id is NULL this read throws StrongTypingException, so call
                    ' Ismanager_idNull first.
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manager_id", value)
                End Set
            End Property
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            Public Property login As String
                Get
                    ' A NULL login reads as "", so only the row's IsNull can tell NULL apart from
                    ' a stored empty string.
                    Return GetValue(Of String)("login")
                End Get
                Set(ByVal value As String)
                    ' Passing Nothing stores the column default, which is DBNull for this text
                    ' column, so Nothing leaves the column NULL.
                    SetValue("login", value)
                End Set
            End Property
            Public Property password As String
                Get
                    Return GetValue(Of String)("password")
                End Get
                Set(ByVal value As String)
                    SetValue("password", value)
                End Set
            End Property
            Public Property fullname As String
                Get
                    Return GetValue(Of String)("fullname")
                End Get
                Set(ByVal value As String)
                    SetValue("fullname", value)
                End Set
            End Property
            Public Function IsfullnameNull() As Boolean
                Return IsNull("fullname")
            End Function
            Public Property accesslevel As Integer
                Get
                    ' This column has no default and no IsaccesslevelNull, so reading NULL throws;
                    ' DataRow.IsNull("accesslevel") tests it beforehand.
                    Return GetValue(Of Integer)("accesslevel")
                End Get
                Set(ByVal value As Integer)
                    SetValue("accesslevel", value)
                End Set
            End Property
            Public Property club_au_login As String
                Get
                    Return GetValue(Of String)("club_au_login")
                End Get
                Set(ByVal value As String)
                    SetValue("club_au_login", value)
                End Set
            End Property
            Public Property club_au_password As String
                Get
                    Return GetValue(Of String)("club_au_password")
                End Get
                Set(ByVal value As String)
                    SetValue("club_au_password", value)
                End Set
            End Property
            Public Function Isclub_au_passwordNull() As Boolean
                Return IsNull("club_au_password")
            End Function
            Public Property club_au_auto_login As Boolean
                Get
                    ' A NULL Boolean without a default throws here rather than reading as False.
                    Return GetValue(Of Boolean)("club_au_auto_login")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("club_au_auto_login", value)
                End Set
            End Property
            Public Property club_au_is_opened As Boolean
                Get
                    Return GetValue(Of Boolean)("club_au_is_opened")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("club_au_is_opened", value)
                End Set
            End Property
            Public Property data_exchange_settings As String
                Get
                    Return GetValue(Of String)("data_exchange_settings")
                End Get
                Set(ByVal value As String)
                    SetValue("data_exchange_settings", value)
                End Set
            End Property
            Public Function Isdata_exchange_settingsNull() As Boolean
                Return IsNull("data_exchange_settings")
            End Function
            Public Property data_exchange_finish As DateTime
                Get
                    ' Reading a NULL finish time throws; test Isdata_exchange_finishNull first.
                    Return GetValue(Of DateTime)("data_exchange_finish")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("data_exchange_finish", value)
                End Set
            End Property
            Public Function Isdata_exchange_finishNull() As Boolean
                Return IsNull("data_exchange_finish")
            End Function
            Public Property open_create_form_claim As Boolean
                Get
                    ' This column has no default, so NULL throws here, whereas the _cur column
                    ' below reads False.
                    Return GetValue(Of Boolean)("open_create_form_claim")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("open_create_form_claim", value)
                End Set
            End Property
            Public Property open_create_form_claim_cur As Boolean
                Get
                    Return GetValue(Of Boolean)("open_create_form_claim_cur")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("open_create_form_claim_cur", value)
                End Set
            End Property
            Public Property account_summary_settings As String
                Get
                    Return GetValue(Of String)("account_summary_settings")
                End Get
                Set(ByVal value As String)
                    SetValue("account_summary_settings", value)
                End Set
            End Property
            Public Function Isaccount_summary_settingsNull() As Boolean
                Return IsNull("account_summary_settings")
            End Function
            Public Property scheduller_options As String
                Get
                    Return GetValue(Of String)("scheduller_options")
                End Get
                Set(ByVal value As String)
                    SetValue("scheduller_options", value)
                End Set
            End Property
            Public Function Isscheduller_optionsNull() As Boolean
                Return IsNull("scheduller_options")
            End Function
            Public Property settings_auto_exclude_living_wage As Short
                Get
                    ' A NULL Short throws StrongTypingException;
                    ' Issettings_auto_exclude_living_wageNull is the check to make first.
                    Return GetValue(Of Short)("settings_auto_exclude_living_wage")
                End Get
                Set(ByVal value As Short)
                    SetValue("settings_auto_exclude_living_wage", value)
                End Set
            End Property
            Public Function Issettings_auto_exclude_living_wageNull() As Boolean
                Return IsNull("settings_auto_exclude_living_wage")
            End Function
        End Class

    End Class

End Namespace
