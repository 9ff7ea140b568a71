' A typed DataSet holding one table of bank card records, keyed by bank_card_id and linked to a
' debtor through debtor_id. The set's constructor adds a DebtorBankCardDataTable, and the
' DebtorBankCard property returns it by name. The table registers twelve columns through AddColumn
' and two more, card_id and _card_state, directly on its column collection. Rows are built with
' NewDebtorBankCardRow, inserted with AddDebtorBankCardRow and found with FindBybank_card_id. The
' row class gives each of the twelve AddColumn columns a typed property, an Is…Null test and a
' Set…Null writer, each reaching its cell by column name.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class DebtorBankCardDS
        Inherits DataSet

        ''' <summary>
        ''' DataSetName is set before the table goes in. The table is the set's only one, and the
        ''' DebtorBankCard property depends on it being added here.
        ''' </summary>
        Public Sub New()
            DataSetName = "DebtorBankCardDS"
            Tables.Add(New DebtorBankCardDataTable())
        End Sub

        Public ReadOnly Property DebtorBankCard As DebtorBankCardDataTable
            Get
                ' The table is looked up by the same name its constructor passes to the base. A
                ' mismatch makes the indexer return Nothing, and this property then returns
                ' Nothing too.
                Return CType(Tables("DebtorBankCard"), DebtorBankCardDataTable)
            End Get
        End Property

        Public Class DebtorBankCardDataTable
            Inherits TypedTable(Of DebtorBankCardRow)

            Public Sub New()
                MyBase.New("DebtorBankCard", "DebtorBankCard")
                ' Only the id column gets the extra True argument. FindBybank_card_id searches
                ' this Guid through Rows.Find, which throws MissingPrimaryKeyException if the
                ' table has no primary key.
                AddColumn("bank_card_id", GetType(Guid), True)
                AddColumn("debtor_id", GetType(Guid))
                AddColumn("account_num", GetType(String))
                AddColumn("bank_name", GetType(String))
                AddColumn("bank_address", GetType(String))
                AddColumn("card_num", GetType(String))
                ' The expiry is held as text, not DateTime. It keeps whatever format the caller
                ' writes and must be parsed before it can be compared as a date.
                AddColumn("card_exp_date", GetType(String))
                AddColumn("card_status", GetType(String))
                AddColumn("is_virtual", GetType(Boolean))
                ' These are two DateTime cells, and each can be null on its own. Test
                ' Isstatus_changed_dateNull or Istransfer_dateNull before reading them.
                AddColumn("status_changed_date", GetType(DateTime))
                AddColumn("transfer_date", GetType(DateTime))
                AddColumn("comments", GetType(String))
                ' card_id and _card_state are added on Columns directly, bypassing AddColumn.
                ' Plain columns like these allow DBNull, so a new row starts with both null.
                Columns.Add("card_id", GetType(Guid))
                Columns.Add("_card_state", GetType(String))
            End Sub

            ''' <summary>
            ''' Returns a row bound to this table's schema but detached. It joins Rows only when
            ''' AddDebtorBankCardRow is called, and until then FindBybank_card_id cannot see it.
            ''' </summary>
            Public Function NewDebtorBankCardRow() As DebtorBankCardRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row is already in a table, and it applies the table's
            ''' constraints when adding. A second row with an existing bank_card_id therefore fails
            ''' once that column is the primary key.
            ''' </summary>
            Public Sub AddDebtorBankCardRow(ByVal row As DebtorBankCardRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row matches, so test the result before reading from it.
            ''' </summary>
            Public Function FindBybank_card_id(ByVal bank_card_id As Guid) As DebtorBankCardRow
                Return CType(Rows.Find(bank_card_id), DebtorBankCardRow)
            End Function
        End Class

        Public Class DebtorBankCardRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps this constructor inside the assembly. Other code gets rows from
            ''' NewDebtorBankCardRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property bank_card_id As Guid
                Get
                    Return GetValue(Of Guid)("bank_card_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("bank_card_id", value)
                End Set
            End Property
            Public Function Isbank_card_idNull() As Boolean
                Return IsNull("bank_card_id")
            End Function
            Public Sub Setbank_card_idNull()
                SetNull("bank_card_id")
            End Sub
            ''' <summary>
            ''' debtor_id is a Guid value type, so a missing debtor cannot show up as Nothing here.
            ''' Isdebtor_idNull is the test for an unset link.
            ''' </summary>
            Public Property debtor_id As Guid
                Get
                    Return GetValue(Of Guid)("debtor_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("debtor_id", value)
                End Set
            End Property
            Public Function Isdebtor_idNull() As Boolean
                Return IsNull("debtor_id")
            End Function
            Public Sub Setdebtor_idNull()
                SetNull("debtor_id")
            End Sub
            Public Property account_num As String
                Get
                    Return GetValue(Of String)("account_num")
                End Get
                Set(ByVal value As String)
                    SetValue("account_num", value)
                End Set
            End Property
            Public Function Isaccount_numNull() As Boolean
                Return IsNull("account_num")
            End Function
            Public Sub Setaccount_numNull()
                SetNull("account_num")
            End Sub
            Public Property bank_name As String
                Get
                    Return GetValue(Of String)("bank_name")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_name", value)
                End Set
            End Property
            Public Function Isbank_nameNull() As Boolean
                Return IsNull("bank_name")
            End Function
            Public Sub Setbank_nameNull()
                SetNull("bank_name")
            End Sub
            Public Property bank_address As String
                Get
                    Return GetValue(Of String)("bank_address")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_address", value)
                End Set
            End Property
            Public Function Isbank_addressNull() As Boolean
                Return IsNull("bank_address")
            End Function
            Public Sub Setbank_addressNull()
                SetNull("bank_address")
            End Sub
            ''' <summary>
            ''' For text columns, a null cell and an empty string are different states.
            ''' Iscard_numNull is True only for the null, while "" counts as a stored value.
            ''' </summary>
            Public Property card_num As String
                Get
                    Return GetValue(Of String)("card_num")
                End Get
                Set(ByVal value As String)
                    SetValue("card_num", value)
                End Set
            End Property
            Public Function Iscard_numNull() As Boolean
                Return IsNull("card_num")
            End Function
            Public Sub Setcard_numNull()
                SetNull("card_num")
            End Sub
            Public Property card_exp_date As String
                Get
                    Return GetValue(Of String)("card_exp_date")
                End Get
                Set(ByVal value As String)
                    SetValue("card_exp_date", value)
                End Set
            End Property
            Public Function Iscard_exp_dateNull() As Boolean
                Return IsNull("card_exp_date")
            End Function
            Public Sub Setcard_exp_dateNull()
                SetNull("card_exp_date")
            End Sub
            ''' <summary>
            ''' Writing card_status does not touch status_changed_date. Nothing in this row keeps
            ''' the two in step, so callers set both when they need them to agree.
            ''' </summary>
            Public Property card_status As String
                Get
                    Return GetValue(Of String)("card_status")
                End Get
                Set(ByVal value As String)
                    SetValue("card_status", value)
                End Set
            End Property
            Public Function Iscard_statusNull() As Boolean
                Return IsNull("card_status")
            End Function
            Public Sub Setcard_statusNull()
                SetNull("card_status")
            End Sub
            ''' <summary>
            ''' True, False and null are separate states of this cell. Isis_virtualNull tells the
            ''' null case apart, which the Boolean property alone cannot.
            ''' </summary>
            Public Property is_virtual As Boolean
                Get
                    Return GetValue(Of Boolean)("is_virtual")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_virtual", value)
                End Set
            End Property
            Public Function Isis_virtualNull() As Boolean
                Return IsNull("is_virtual")
            End Function
            Public Sub Setis_virtualNull()
                SetNull("is_virtual")
            End Sub
            Public Property status_changed_date As DateTime
                Get
                    Return GetValue(Of DateTime)("status_changed_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("status_changed_date", value)
                End Set
            End Property
            Public Function Isstatus_changed_dateNull() As Boolean
                Return IsNull("status_changed_date")
            End Function
            Public Sub Setstatus_changed_dateNull()
                SetNull("status_changed_date")
            End Sub
            Public Property transfer_date As DateTime
                Get
                    Return GetValue(Of DateTime)("transfer_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("transfer_date", value)
                End Set
            End Property
            Public Function Istransfer_dateNull() As Boolean
                Return IsNull("transfer_date")
            End Function
            Public Sub Settransfer_dateNull()
                SetNull("transfer_date")
            End Sub
            Public Property comments As String
                Get
                    Return GetValue(Of String)("comments")
                End Get
                Set(ByVal value As String)
                    SetValue("comments", value)
                End Set
            End Property
            Public Function IscommentsNull() As Boolean
                Return IsNull("comments")
            End Function
            Public Sub SetcommentsNull()
                SetNull("comments")
            End Sub
        End Class

    End Class

End Namespace
