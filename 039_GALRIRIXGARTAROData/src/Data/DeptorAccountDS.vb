' A typed DataSet with one table of a debtor's accounts, keyed by deptor_account_id and linked to
' the debtor by deptor_id and to a contact by account_contact_id. The table's constructor
' registers fifteen columns through AddColumn and eight more directly on the column collection.
' The eight are five bank_* text columns plus index_type, remote and deleted, which have defaults
' of 0, False and False. Rows come from NewDeptorAccountRow, enter the table through
' AddDeptorAccountRow and are found by key with FindBydeptor_account_id. Every column has a typed
' property and an Is…Null test, and account_note, close_date and blocked_date also get a Set…Null
' writer.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The debtor's bank accounts, with the bank's name and address from its contact. Pattern: ManagerDS.vb.</summary>
    Partial Public Class DeptorAccountDS
        Inherits DataSet

        ''' <summary>
        ''' Names the set and adds its one table. The DeptorAccount property relies on that table
        ''' being present under its name.
        ''' </summary>
        Public Sub New()
            DataSetName = "DeptorAccountDS"
            Tables.Add(New DeptorAccountDataTable())
        End Sub

        Public ReadOnly Property DeptorAccount As DeptorAccountDataTable
            Get
                ' Tables("DeptorAccount") yields Nothing if the table is missing or named
                ' differently. CType then passes Nothing on rather than throwing.
                Return CType(Tables("DeptorAccount"), DeptorAccountDataTable)
            End Get
        End Property

        Public Class DeptorAccountDataTable
            Inherits TypedTable(Of DeptorAccountRow)

            Public Sub New()
                MyBase.New("DeptorAccount", "DeptorAccount")
                ' The id column alone gets True as a third argument. FindBydeptor_account_id
                ' searches it with Rows.Find, which needs the table to have a primary key.
                AddColumn("deptor_account_id", GetType(Guid), True)
                AddColumn("deptor_id", GetType(Guid))
                AddColumn("account", GetType(String))
                AddColumn("account_contact_id", GetType(Guid))
                AddColumn("account_form", GetType(String))
                ' account_type is a plain Integer, and this class applies no range check, so any
                ' Int32 value can be stored.
                AddColumn("account_type", GetType(Integer))
                AddColumn("account_note", GetType(String))
                AddColumn("open_date", GetType(DateTime))
                AddColumn("close_date", GetType(DateTime))
                ' is_close sits next to close_date, just as is_blocked sits next to blocked_date.
                ' The table keeps no rule between a flag and its date, so a row can have is_close
                ' True with a null close_date.
                AddColumn("is_close", GetType(Boolean))
                AddColumn("is_active", GetType(Boolean))
                AddColumn("is_blocked", GetType(Boolean))
                AddColumn("blocked_date", GetType(DateTime))
                AddColumn("author", GetType(Guid))
                ' Decimal keeps base-10 amounts exact. For example, 0.10 + 0.20 sums to exactly
                ' 0.30, with none of the rounding residue a Double column would leave.
                AddColumn("starting_balance", GetType(Decimal))
                ' The five bank_* text columns go straight onto Columns, bypassing AddColumn. As
                ' plain DataColumns they accept DBNull and start null on a new row.
                Columns.Add("bank_fullname", GetType(String))
                Columns.Add("bank_post_index", GetType(String))
                Columns.Add("bank_region1", GetType(String))
                Columns.Add("bank_city", GetType(String))
                Columns.Add("bank_a_address", GetType(String))
                ' DefaultValue fills new rows, so a fresh row reads index_type = 0 and
                ' Isindex_typeNull returns False. An unset index_type therefore looks the same as
                ' an explicit 0.
                Columns.Add("index_type", GetType(Integer)).DefaultValue = 0
                ' remote and deleted likewise start as False on every new row. Neither reads as
                ' null until a null is written into its cell.
                Columns.Add("remote", GetType(Boolean)).DefaultValue = False
                Columns.Add("deleted", GetType(Boolean)).DefaultValue = False
            End Sub

            ''' <summary>
            ''' The row is detached until AddDeptorAccountRow adds it, so FindBydeptor_account_id
            ''' cannot find it before then. The column defaults above are already in it.
            ''' </summary>
            Public Function NewDeptorAccountRow() As DeptorAccountRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table. It also checks the table's
            ''' constraints, such as a duplicate key, at the moment of adding.
            ''' </summary>
            Public Sub AddDeptorAccountRow(ByVal row As DeptorAccountRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has the Guid, so callers test the result before using
            ''' it.
            ''' </summary>
            Public Function FindBydeptor_account_id(ByVal deptor_account_id As Guid) As DeptorAccountRow
                Return CType(Rows.Find(deptor_account_id), DeptorAccountRow)
            End Function
        End Class

        Public Class DeptorAccountRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps row construction inside the assembly. Outside code gets rows from
            ''' NewDeptorAccountRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' A Guid property cannot return Nothing, so an empty key shows up only through
            ''' Isdeptor_account_idNull.
            ''' </summary>
            Public Property deptor_account_id As Guid
                Get
                    Return GetValue(Of Guid)("deptor_account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("deptor_account_id", value)
                End Set
            End Property
            Public Function Isdeptor_account_idNull() As Boolean
                Return IsNull("deptor_account_id")
            End Function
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
            Public Property account As String
                Get
                    Return GetValue(Of String)("account")
                End Get
                Set(ByVal value As String)
                    SetValue("account", value)
                End Set
            End Property
            Public Function IsaccountNull() As Boolean
                Return IsNull("account")
            End Function
            ''' <summary>
            ''' account_contact_id refers to a contact by Guid, but nothing in this set loads that
            ''' contact. The bank_* columns hold whatever a caller stores in them.
            ''' </summary>
            Public Property account_contact_id As Guid
                Get
                    Return GetValue(Of Guid)("account_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_contact_id", value)
                End Set
            End Property
            Public Function Isaccount_contact_idNull() As Boolean
                Return IsNull("account_contact_id")
            End Function
            Public Property account_form As String
                Get
                    Return GetValue(Of String)("account_form")
                End Get
                Set(ByVal value As String)
                    SetValue("account_form", value)
                End Set
            End Property
            Public Function Isaccount_formNull() As Boolean
                Return IsNull("account_form")
            End Function
            Public Property account_type As Integer
                Get
                    Return GetValue(Of Integer)("account_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("account_type", value)
                End Set
            End Property
            Public Function Isaccount_typeNull() As Boolean
                Return IsNull("account_type")
            End Function
            Public Property account_note As String
                Get
                    Return GetValue(Of String)("account_note")
                End Get
                Set(ByVal value As String)
                    SetValue("account_note", value)
                End Set
            End Property
            Public Function Isaccount_noteNull() As Boolean
                Return IsNull("account_note")
            End Function
            Public Sub Setaccount_noteNull()
                SetNull("account_note")
            End Sub
            Public Property open_date As DateTime
                Get
                    Return GetValue(Of DateTime)("open_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("open_date", value)
                End Set
            End Property
            Public Function Isopen_dateNull() As Boolean
                Return IsNull("open_date")
            End Function
            Public Property close_date As DateTime
                Get
                    Return GetValue(Of DateTime)("close_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("close_date", value)
                End Set
            End Property
            Public Function Isclose_dateNull() As Boolean
                Return IsNull("close_date")
            End Function
            ''' <summary>
            ''' Clearing close_date leaves is_close as it was. The two cells change only through
            ''' their own accessors.
            ''' </summary>
            Public Sub Setclose_dateNull()
                SetNull("close_date")
            End Sub
            Public Property is_close As Boolean
                Get
                    Return GetValue(Of Boolean)("is_close")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_close", value)
                End Set
            End Property
            Public Function Isis_closeNull() As Boolean
                Return IsNull("is_close")
            End Function
            ''' <summary>
            ''' is_active, is_close and is_blocked are three separate flags. The class does not
            ''' combine them into one status.
            ''' </summary>
            Public Property is_active As Boolean
                Get
                    Return GetValue(Of Boolean)("is_active")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_active", value)
                End Set
            End Property
            Public Function Isis_activeNull() As Boolean
                Return IsNull("is_active")
            End Function
            Public Property is_blocked As Boolean
                Get
                    Return GetValue(Of Boolean)("is_blocked")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_blocked", value)
                End Set
            End Property
            Public Function Isis_blockedNull() As Boolean
                Return IsNull("is_blocked")
            End Function
            Public Property blocked_date As DateTime
                Get
                    Return GetValue(Of DateTime)("blocked_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("blocked_date", value)
                End Set
            End Property
            Public Function Isblocked_dateNull() As Boolean
                Return IsNull("blocked_date")
            End Function
            Public Sub Setblocked_dateNull()
                SetNull("blocked_date")
            End Sub
            Public Property author As Guid
                Get
                    Return GetValue(Of Guid)("author")
                End Get
                Set(ByVal value As Guid)
                    SetValue("author", value)
                End Set
            End Property
            Public Function IsauthorNull() As Boolean
                Return IsNull("author")
            End Function
            ''' <summary>The balance the account had when it was taken into the accounting.</summary>
            Public Property starting_balance As Decimal
                Get
                    Return GetValue(Of Decimal)("starting_balance")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("starting_balance", value)
                End Set
            End Property
            Public Function Isstarting_balanceNull() As Boolean
                Return IsNull("starting_balance")
            End Function
            ''' <summary>
            ''' bank_fullname and the other bank_* properties read columns the table adds outside
            ''' AddColumn, which start as DBNull. Test Isbank_fullnameNull before reading.
            ''' </summary>
            Public Property bank_fullname As String
                Get
                    Return GetValue(Of String)("bank_fullname")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_fullname", value)
                End Set
            End Property
            Public Function Isbank_fullnameNull() As Boolean
                Return IsNull("bank_fullname")
            End Function
            Public Property bank_post_index As String
                Get
                    Return GetValue(Of String)("bank_post_index")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_post_index", value)
                End Set
            End Property
            Public Function Isbank_post_indexNull() As Boolean
                Return IsNull("bank_post_index")
            End Function
            Public Property bank_region1 As String
                Get
                    Return GetValue(Of String)("bank_region1")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_region1", value)
                End Set
            End Property
            Public Function Isbank_region1Null() As Boolean
                Return IsNull("bank_region1")
            End Function
            Public Property bank_city As String
                Get
                    Return GetValue(Of String)("bank_city")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_city", value)
                End Set
            End Property
            Public Function Isbank_cityNull() As Boolean
                Return IsNull("bank_city")
            End Function
            Public Property bank_a_address As String
                Get
                    Return GetValue(Of String)("bank_a_address")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_a_address", value)
                End Set
            End Property
            Public Function Isbank_a_addressNull() As Boolean
                Return IsNull("bank_a_address")
            End Function
            ''' <summary>
            ''' On a new row this returns 0, the column default. For example,
            ''' NewDeptorAccountRow().index_type is 0 before any assignment.
            ''' </summary>
            Public Property index_type As Integer
                Get
                    Return GetValue(Of Integer)("index_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("index_type", value)
                End Set
            End Property
            Public Function Isindex_typeNull() As Boolean
                Return IsNull("index_type")
            End Function
            Public Property remote As Boolean
                Get
                    Return GetValue(Of Boolean)("remote")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("remote", value)
                End Set
            End Property
            Public Function IsremoteNull() As Boolean
                Return IsNull("remote")
            End Function
            ''' <summary>
            ''' deleted is an ordinary Boolean column, distinct from DataRowState.Deleted, which
            ''' DataRow.Delete sets. A False here says nothing about the row's RowState.
            ''' </summary>
            Public Property deleted As Boolean
                Get
                    Return GetValue(Of Boolean)("deleted")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("deleted", value)
                End Set
            End Property
            Public Function IsdeletedNull() As Boolean
                Return IsNull("deleted")
            End Function
        End Class

    End Class

End Namespace
