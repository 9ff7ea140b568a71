' Declares the typed InternalDS DataSet and its four accounting tables. AccountingAll has separate
' income and outcome columns plus a balance. AccountingIncome and AccountingOutcome each keep a
' single amount. AccountingSummary has the widest column set, and only part of it is typed. The
' constructor registers these four tables, then calls the partial AddOtherTables so other partial
' files can add theirs to the same DataSet. Each table works the same way: a detached row from
' New...Row is filled through properties that read and write columns by name, then attached with
' Add...Row.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The program's read-only views; this file holds the accounting of a procedure (all, incomes, outcomes, summary). Pattern: ManagerDS.vb.</summary>
    Partial Public Class InternalDS
        Inherits DataSet

        ''' <summary>
        ''' The tables are created here for each InternalDS, so two DataSets never share a table
        ''' instance.
        ''' </summary>
        Public Sub New()
            DataSetName = "InternalDS"
            Tables.Add(New AccountingAllDataTable())
            Tables.Add(New AccountingIncomeDataTable())
            Tables.Add(New AccountingOutcomeDataTable())
            Tables.Add(New AccountingSummaryDataTable())
            ' This call comes last, so tables from other partial files follow the four accounting
            ' tables in Tables. Only code that reads Tables by index, not by name, depends on this
            ' order.
            AddOtherTables()
        End Sub

        ''' <summary>Adds the tables that the other partial files of this DataSet declare.</summary>
        Partial Private Sub AddOtherTables()
        End Sub

        ''' <summary>
        ''' Each of the four accessors looks its table up by name and casts it. If the string does
        ''' not match the table's TableName, the indexer returns Nothing and the property does too.
        ''' </summary>
        Public ReadOnly Property AccountingAll As AccountingAllDataTable
            Get
                Return CType(Tables("AccountingAll"), AccountingAllDataTable)
            End Get
        End Property

        Public ReadOnly Property AccountingIncome As AccountingIncomeDataTable
            Get
                Return CType(Tables("AccountingIncome"), AccountingIncomeDataTable)
            End Get
        End Property

        Public ReadOnly Property AccountingOutcome As AccountingOutcomeDataTable
            Get
                Return CType(Tables("AccountingOutcome"), AccountingOutcomeDataTable)
            End Get
        End Property

        ''' <summary>
        ''' AccountingSummary is the only one of the four accounting tables whose class also offers
        ''' a way to remove rows.
        ''' </summary>
        Public ReadOnly Property AccountingSummary As AccountingSummaryDataTable
            Get
                Return CType(Tables("AccountingSummary"), AccountingSummaryDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Compared with the income and outcome tables, this one adds account_name, inreport,
        ''' payment_basing, deptor_account_id, merge_id and balance. It also splits money into
        ''' separate income and outcome columns instead of one amount.
        ''' </summary>
        Public Class AccountingAllDataTable
            Inherits TypedTable(Of AccountingAllRow)

            Public Sub New()
                MyBase.New("AccountingAll", "AccountingAll")
                ' transaction_id is the one column here given the extra True argument, and it is
                ' also the one column without an Is...Null check on the row class.
                AddColumn("transaction_id", GetType(Guid), True)
                AddColumn("account_id", GetType(Guid))
                AddColumn("account_name", GetType(String))
                AddColumn("inreport", GetType(Boolean))
                ' transaction_type is stored as a Short, not an enumeration, so this table sets no
                ' rule on which codes may appear.
                AddColumn("transaction_type", GetType(Short))
                AddColumn("transaction_date", GetType(DateTime))
                AddColumn("payment_date", GetType(DateTime))
                ' Decimal keeps amounts exact in base ten. With Double, adding 0.1 and 0.2 would
                ' give 0.30000000000000004, and sums such as balance would drift.
                AddColumn("income", GetType(Decimal))
                AddColumn("outcome", GetType(Decimal))
                AddColumn("category", GetType(String))
                AddColumn("subcategory", GetType(String))
                AddColumn("notes", GetType(String))
                AddColumn("docnum", GetType(String))
                AddColumn("docdate", GetType(DateTime))
                AddColumn("doctype", GetType(String))
                AddColumn("payer", GetType(String))
                AddColumn("payment_basing", GetType(String))
                ' This file adds no DataRelation, so nothing here checks that deptor_account_id or
                ' merge_id point at rows in another table.
                AddColumn("deptor_account_id", GetType(Guid))
                AddColumn("merge_id", GetType(Guid))
                ' The balance of the row's account, all its transactions summed.
                AddColumn("balance", GetType(Decimal))
            End Sub

            ''' <summary>
            ''' Returns a detached row with this table's twenty columns. It is not counted in Rows
            ''' until AddAccountingAllRow attaches it.
            ''' </summary>
            Public Function NewAccountingAllRow() As AccountingAllRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add raises an ArgumentException for a row that already belongs to a table. When
            ''' transaction_id is the primary key, a second row with the same transaction_id raises
            ''' a ConstraintException.
            ''' </summary>
            Public Sub AddAccountingAllRow(ByVal row As AccountingAllRow)
                Rows.Add(row)
            End Sub
        End Class

        ''' <summary>
        ''' Every column of AccountingAllDataTable has a property here. All of them except
        ''' transaction_id and balance also have an Is...Null check. There are no Set...Null
        ''' methods, so no column can be reset to null through a typed method of this class.
        ''' </summary>
        Public Class AccountingAllRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend limits construction to this assembly. Rows come from the table through
            ''' NewAccountingAllRow, which supplies the DataRowBuilder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Column names are passed as strings. A rename in the table's constructor must be
            ''' repeated in each getter and setter, or the lookup fails at run time rather than at
            ''' compile time.
            ''' </summary>
            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Property account_id As Guid
                Get
                    Return GetValue(Of Guid)("account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_id", value)
                End Set
            End Property
            Public Function Isaccount_idNull() As Boolean
                Return IsNull("account_id")
            End Function
            Public Property account_name As String
                Get
                    Return GetValue(Of String)("account_name")
                End Get
                Set(ByVal value As String)
                    SetValue("account_name", value)
                End Set
            End Property
            Public Function Isaccount_nameNull() As Boolean
                Return IsNull("account_name")
            End Function
            ''' <summary>
            ''' In Visual Basic, assigning Nothing to a Boolean, Short, DateTime, Decimal or Guid
            ''' property passes False, 0, DateTime.MinValue, 0 or Guid.Empty, not a null. Only the
            ''' matching Is...Null shows whether a column is null.
            ''' </summary>
            Public Property inreport As Boolean
                Get
                    Return GetValue(Of Boolean)("inreport")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("inreport", value)
                End Set
            End Property
            Public Function IsinreportNull() As Boolean
                Return IsNull("inreport")
            End Function
            Public Property transaction_type As Short
                Get
                    Return GetValue(Of Short)("transaction_type")
                End Get
                Set(ByVal value As Short)
                    SetValue("transaction_type", value)
                End Set
            End Property
            Public Function Istransaction_typeNull() As Boolean
                Return IsNull("transaction_type")
            End Function
            Public Property transaction_date As DateTime
                Get
                    Return GetValue(Of DateTime)("transaction_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("transaction_date", value)
                End Set
            End Property
            Public Function Istransaction_dateNull() As Boolean
                Return IsNull("transaction_date")
            End Function
            Public Property payment_date As DateTime
                Get
                    Return GetValue(Of DateTime)("payment_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("payment_date", value)
                End Set
            End Property
            Public Function Ispayment_dateNull() As Boolean
                Return IsNull("payment_date")
            End Function
            ''' <summary>
            ''' income and outcome each have their own null check. A row holding only an outcome can
            ''' therefore be told from one with an income of 0 only through IsincomeNull, not by the
            ''' value read.
            ''' </summary>
            Public Property income As Decimal
                Get
                    Return GetValue(Of Decimal)("income")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("income", value)
                End Set
            End Property
            Public Function IsincomeNull() As Boolean
                Return IsNull("income")
            End Function
            Public Property outcome As Decimal
                Get
                    Return GetValue(Of Decimal)("outcome")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("outcome", value)
                End Set
            End Property
            Public Function IsoutcomeNull() As Boolean
                Return IsNull("outcome")
            End Function
            Public Property category As String
                Get
                    Return GetValue(Of String)("category")
                End Get
                Set(ByVal value As String)
                    SetValue("category", value)
                End Set
            End Property
            Public Function IscategoryNull() As Boolean
                Return IsNull("category")
            End Function
            Public Property subcategory As String
                Get
                    Return GetValue(Of String)("subcategory")
                End Get
                Set(ByVal value As String)
                    SetValue("subcategory", value)
                End Set
            End Property
            Public Function IssubcategoryNull() As Boolean
                Return IsNull("subcategory")
            End Function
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
            Public Property docnum As String
                Get
                    Return GetValue(Of String)("docnum")
                End Get
                Set(ByVal value As String)
                    SetValue("docnum", value)
                End Set
            End Property
            Public Function IsdocnumNull() As Boolean
                Return IsNull("docnum")
            End Function
            ''' <summary>
            ''' docdate is a separate DateTime from transaction_date and payment_date, each with its
            ''' own null check, so any of the three may be set while the others are not.
            ''' </summary>
            Public Property docdate As DateTime
                Get
                    Return GetValue(Of DateTime)("docdate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("docdate", value)
                End Set
            End Property
            Public Function IsdocdateNull() As Boolean
                Return IsNull("docdate")
            End Function
            Public Property doctype As String
                Get
                    Return GetValue(Of String)("doctype")
                End Get
                Set(ByVal value As String)
                    SetValue("doctype", value)
                End Set
            End Property
            Public Function IsdoctypeNull() As Boolean
                Return IsNull("doctype")
            End Function
            Public Property payer As String
                Get
                    Return GetValue(Of String)("payer")
                End Get
                Set(ByVal value As String)
                    SetValue("payer", value)
                End Set
            End Property
            Public Function IspayerNull() As Boolean
                Return IsNull("payer")
            End Function
            Public Property payment_basing As String
                Get
                    Return GetValue(Of String)("payment_basing")
                End Get
                Set(ByVal value As String)
                    SetValue("payment_basing", value)
                End Set
            End Property
            Public Function Ispayment_basingNull() As Boolean
                Return IsNull("payment_basing")
            End Function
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
            ''' <summary>
            ''' merge_id is a plain Guid column with a null check and no link to another table in
            ''' this file.
            ''' </summary>
            Public Property merge_id As Guid
                Get
                    Return GetValue(Of Guid)("merge_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("merge_id", value)
                End Set
            End Property
            Public Function Ismerge_idNull() As Boolean
                Return IsNull("merge_id")
            End Function
            ''' <summary>
            ''' balance has no IsbalanceNull, so this getter is the only typed way to read the
            ''' column, and there is no typed way to test it for null first.
            ''' </summary>
            Public Property balance As Decimal
                Get
                    Return GetValue(Of Decimal)("balance")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("balance", value)
                End Set
            End Property
        End Class

        ''' <summary>
        ''' This table keeps one amount column instead of AccountingAll's income and outcome pair.
        ''' It leaves out account_name, inreport, subcategory, docdate, doctype, payment_basing,
        ''' balance and the extra id columns.
        ''' </summary>
        Public Class AccountingIncomeDataTable
            Inherits TypedTable(Of AccountingIncomeRow)

            Public Sub New()
                MyBase.New("AccountingIncome", "AccountingIncome")
                AddColumn("transaction_id", GetType(Guid), True)
                AddColumn("account_id", GetType(Guid))
                ' transaction_type is a column of the table, but AccountingIncomeRow has no
                ' property for it. It is read or written by name through the DataRow indexer.
                AddColumn("transaction_type", GetType(Short))
                AddColumn("transaction_date", GetType(DateTime))
                AddColumn("payment_date", GetType(DateTime))
                AddColumn("amount", GetType(Decimal))
                AddColumn("category", GetType(String))
                AddColumn("payer", GetType(String))
                AddColumn("notes", GetType(String))
                AddColumn("docnum", GetType(String))
            End Sub

            ''' <summary>
            ''' Returns a detached row. It joins Rows only through AddAccountingIncomeRow.
            ''' </summary>
            Public Function NewAccountingIncomeRow() As AccountingIncomeRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws for a row already attached to a table, so each row is added once.
            ''' </summary>
            Public Sub AddAccountingIncomeRow(ByVal row As AccountingIncomeRow)
                Rows.Add(row)
            End Sub
        End Class

        ''' <summary>
        ''' Typed properties cover every column except transaction_type. All of them except
        ''' transaction_id come with an Is...Null check.
        ''' </summary>
        Public Class AccountingIncomeRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Property account_id As Guid
                Get
                    Return GetValue(Of Guid)("account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_id", value)
                End Set
            End Property
            Public Function Isaccount_idNull() As Boolean
                Return IsNull("account_id")
            End Function
            Public Property transaction_date As DateTime
                Get
                    Return GetValue(Of DateTime)("transaction_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("transaction_date", value)
                End Set
            End Property
            Public Function Istransaction_dateNull() As Boolean
                Return IsNull("transaction_date")
            End Function
            Public Property payment_date As DateTime
                Get
                    Return GetValue(Of DateTime)("payment_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("payment_date", value)
                End Set
            End Property
            Public Function Ispayment_dateNull() As Boolean
                Return IsNull("payment_date")
            End Function
            ''' <summary>
            ''' The same amount column name is used in AccountingOutcome and AccountingSummary, so
            ''' code handling any of the three reads it the same way.
            ''' </summary>
            Public Property amount As Decimal
                Get
                    Return GetValue(Of Decimal)("amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("amount", value)
                End Set
            End Property
            Public Function IsamountNull() As Boolean
                Return IsNull("amount")
            End Function
            Public Property category As String
                Get
                    Return GetValue(Of String)("category")
                End Get
                Set(ByVal value As String)
                    SetValue("category", value)
                End Set
            End Property
            Public Function IscategoryNull() As Boolean
                Return IsNull("category")
            End Function
            Public Property payer As String
                Get
                    Return GetValue(Of String)("payer")
                End Get
                Set(ByVal value As String)
                    SetValue("payer", value)
                End Set
            End Property
            Public Function IspayerNull() As Boolean
                Return IsNull("payer")
            End Function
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
            Public Property docnum As String
                Get
                    Return GetValue(Of String)("docnum")
                End Get
                Set(ByVal value As String)
                    SetValue("docnum", value)
                End Set
            End Property
            Public Function IsdocnumNull() As Boolean
                Return IsNull("docnum")
            End Function
        End Class

        ''' <summary>
        ''' Extends the income layout with subcategory, docdate and doctype. payer is the last
        ''' column here, whereas in AccountingIncome it comes before notes. The difference matters
        ''' only to code that uses ItemArray or column indexes.
        ''' </summary>
        Public Class AccountingOutcomeDataTable
            Inherits TypedTable(Of AccountingOutcomeRow)

            Public Sub New()
                MyBase.New("AccountingOutcome", "AccountingOutcome")
                AddColumn("transaction_id", GetType(Guid), True)
                AddColumn("account_id", GetType(Guid))
                ' As in the income table, transaction_type has no property on the row class and is
                ' reached only through the DataRow indexer.
                AddColumn("transaction_type", GetType(Short))
                AddColumn("transaction_date", GetType(DateTime))
                AddColumn("payment_date", GetType(DateTime))
                AddColumn("amount", GetType(Decimal))
                AddColumn("category", GetType(String))
                AddColumn("subcategory", GetType(String))
                AddColumn("notes", GetType(String))
                AddColumn("docnum", GetType(String))
                AddColumn("docdate", GetType(DateTime))
                AddColumn("doctype", GetType(String))
                AddColumn("payer", GetType(String))
            End Sub

            ''' <summary>
            ''' Returns a detached row. It joins Rows only through AddAccountingOutcomeRow.
            ''' </summary>
            Public Function NewAccountingOutcomeRow() As AccountingOutcomeRow
                Return NewTypedRow()
            End Function

            Public Sub AddAccountingOutcomeRow(ByVal row As AccountingOutcomeRow)
                Rows.Add(row)
            End Sub
        End Class

        ''' <summary>
        ''' Properties cover every column except transaction_type. All of them except transaction_id
        ''' come with an Is...Null check.
        ''' </summary>
        Public Class AccountingOutcomeRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Property account_id As Guid
                Get
                    Return GetValue(Of Guid)("account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_id", value)
                End Set
            End Property
            Public Function Isaccount_idNull() As Boolean
                Return IsNull("account_id")
            End Function
            Public Property transaction_date As DateTime
                Get
                    Return GetValue(Of DateTime)("transaction_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("transaction_date", value)
                End Set
            End Property
            Public Function Istransaction_dateNull() As Boolean
                Return IsNull("transaction_date")
            End Function
            Public Property payment_date As DateTime
                Get
                    Return GetValue(Of DateTime)("payment_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("payment_date", value)
                End Set
            End Property
            Public Function Ispayment_dateNull() As Boolean
                Return IsNull("payment_date")
            End Function
            Public Property amount As Decimal
                Get
                    Return GetValue(Of Decimal)("amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("amount", value)
                End Set
            End Property
            Public Function IsamountNull() As Boolean
                Return IsNull("amount")
            End Function
            Public Property category As String
                Get
                    Return GetValue(Of String)("category")
                End Get
                Set(ByVal value As String)
                    SetValue("category", value)
                End Set
            End Property
            Public Function IscategoryNull() As Boolean
                Return IsNull("category")
            End Function
            Public Property subcategory As String
                Get
                    Return GetValue(Of String)("subcategory")
                End Get
                Set(ByVal value As String)
                    SetValue("subcategory", value)
                End Set
            End Property
            Public Function IssubcategoryNull() As Boolean
                Return IsNull("subcategory")
            End Function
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
            Public Property docnum As String
                Get
                    Return GetValue(Of String)("docnum")
                End Get
                Set(ByVal value As String)
                    SetValue("docnum", value)
                End Set
            End Property
            Public Function IsdocnumNull() As Boolean
                Return IsNull("docnum")
            End Function
            ''' <summary>
            ''' docdate has its own null check apart from transaction_date, so an outcome can carry
            ''' a document date without a transaction date, or the other way round.
            ''' </summary>
            Public Property docdate As DateTime
                Get
                    Return GetValue(Of DateTime)("docdate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("docdate", value)
                End Set
            End Property
            Public Function IsdocdateNull() As Boolean
                Return IsNull("docdate")
            End Function
            Public Property doctype As String
                Get
                    Return GetValue(Of String)("doctype")
                End Get
                Set(ByVal value As String)
                    SetValue("doctype", value)
                End Set
            End Property
            Public Function IsdoctypeNull() As Boolean
                Return IsNull("doctype")
            End Function
            Public Property payer As String
                Get
                    Return GetValue(Of String)("payer")
                End Get
                Set(ByVal value As String)
                    SetValue("payer", value)
                End Set
            End Property
            Public Function IspayerNull() As Boolean
                Return IsNull("payer")
            End Function
        End Class

        ''' <summary>
        ''' The first six columns go through AddColumn and the other eighteen through the plain
        ''' DataColumnCollection.Add. AccountingSummaryRow has properties only for those first six.
        ''' Columns such as payer, docnum or has_pinned_file are read and written by name through
        ''' the DataRow indexer.
        ''' </summary>
        Public Class AccountingSummaryDataTable
            Inherits TypedTable(Of AccountingSummaryRow)

            Public Sub New()
                MyBase.New("AccountingSummary", "AccountingSummary")
                AddColumn("transaction_id", GetType(Guid), True)
                AddColumn("transaction_date", GetType(DateTime))
                AddColumn("category", GetType(String))
                AddColumn("amount", GetType(Decimal))
                AddColumn("deposit_amount", GetType(Decimal))
                AddColumn("pledge_amount", GetType(Decimal))
                ' From here on, Columns.Add creates ordinary DataColumns, which allow DBNull by
                ' default and take no part in whatever AddColumn arranges.
                Columns.Add("account_id", GetType(Guid))
                Columns.Add("transaction_type", GetType(Short))
                Columns.Add("date_created", GetType(DateTime))
                Columns.Add("manager_amount", GetType(Decimal))
                Columns.Add("debtor_amount", GetType(Decimal))
                Columns.Add("payer", GetType(String))
                Columns.Add("information_note", GetType(String))
                Columns.Add("info_about_queue", GetType(String))
                Columns.Add("op", GetType(String))
                Columns.Add("_subcategory", GetType(String))
                Columns.Add("notes", GetType(String))
                Columns.Add("docnum", GetType(String))
                Columns.Add("doctype", GetType(String))
                ' Read through the indexer, an unset income_is_confirmed, outcome_is_confirmed or
                ' has_pinned_file gives DBNull.Value, not False. A direct CBool on that value
                ' throws InvalidCastException, so such reads test for DBNull first.
                Columns.Add("income_is_confirmed", GetType(Boolean))
                Columns.Add("outcome_is_confirmed", GetType(Boolean))
                Columns.Add("cur_claim_id", GetType(Guid))
                Columns.Add("debtor_debt_id", GetType(Guid))
                Columns.Add("has_pinned_file", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' The new row is detached and has all twenty-four columns, including the eighteen
            ''' without typed properties.
            ''' </summary>
            Public Function NewAccountingSummaryRow() As AccountingSummaryRow
                Return NewTypedRow()
            End Function

            Public Sub AddAccountingSummaryRow(ByVal row As AccountingSummaryRow)
                Rows.Add(row)
            End Sub
            ''' <summary>
            ''' Rows.Remove deletes the row and accepts the change in one step. The removed row is
            ''' not kept as a Deleted row, and RejectChanges cannot bring it back.
            ''' </summary>
            Public Sub RemoveAccountingSummaryRow(ByVal row As AccountingSummaryRow)
                Rows.Remove(row)
            End Sub
        End Class

        ''' <summary>
        ''' Typed access covers only the table's first six columns. transaction_id has no null
        ''' check, while the date, category and three amount columns each have one.
        ''' </summary>
        Public Class AccountingSummaryRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Property transaction_date As DateTime
                Get
                    Return GetValue(Of DateTime)("transaction_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("transaction_date", value)
                End Set
            End Property
            Public Function Istransaction_dateNull() As Boolean
                Return IsNull("transaction_date")
            End Function
            Public Property category As String
                Get
                    Return GetValue(Of String)("category")
                End Get
                Set(ByVal value As String)
                    SetValue("category", value)
                End Set
            End Property
            Public Function IscategoryNull() As Boolean
                Return IsNull("category")
            End Function
            Public Property amount As Decimal
                Get
                    Return GetValue(Of Decimal)("amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("amount", value)
                End Set
            End Property
            Public Function IsamountNull() As Boolean
                Return IsNull("amount")
            End Function
            ''' <summary>
            ''' deposit_amount and pledge_amount are separate Decimal columns beside amount, each
            ''' with its own null check. An unset one is told from 0 by its Is...Null method, not by
            ''' its value.
            ''' </summary>
            Public Property deposit_amount As Decimal
                Get
                    Return GetValue(Of Decimal)("deposit_amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("deposit_amount", value)
                End Set
            End Property
            Public Function Isdeposit_amountNull() As Boolean
                Return IsNull("deposit_amount")
            End Function
            Public Property pledge_amount As Decimal
                Get
                    Return GetValue(Of Decimal)("pledge_amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("pledge_amount", value)
                End Set
            End Property
            Public Function Ispledge_amountNull() As Boolean
                Return IsNull("pledge_amount")
            End Function
        End Class

    End Class

End Namespace
