' Builds an in-memory DataSet holding three typed tables: accounts, income and outcome categories,
' and account transactions. Each table class declares its columns and a key lookup, and its row
' class exposes each column as a typed property with null checks. Callers get a row from a table's
' New...Row method, fill its properties, then pass it to the matching Add...Row. The row joins the
' table only at that second step, and only then can the FindBy... method find it. Transactions
' refer to accounts only by holding the same account_id Guid, because the set declares no
' relations between its tables.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The procedure's accounting: accounts (учётные группы), their transactions and the categories of income and outcome. Pattern: ManagerDS.vb.</summary>
    Partial Public Class AccountDS
        Inherits DataSet

        ''' <summary>
        ''' Registers the tables in a fixed order, so Tables(0), Tables(1) and Tables(2) are
        ''' Account, AccountCategory and AccountTransaction. The named properties below fetch them
        ''' by name, not by position.
        ''' </summary>
        Public Sub New()
            DataSetName = "AccountDS"
            Tables.Add(New AccountDataTable())
            Tables.Add(New AccountCategoryDataTable())
            ' No DataRelation or ForeignKeyConstraint is added here. Deleting an Account row
            ' leaves its transactions in place, and a transaction whose account_id matches no
            ' account is accepted.
            Tables.Add(New AccountTransactionDataTable())
        End Sub
        ''' <summary>AccountTransaction.transaction_type.</summary>
        Public Enum transaction_type_enum As Short
            ''' <summary>
            ''' These values match the Short stored in AccountTransaction.transaction_type. Compare
            ''' with CShort(transaction_type_enum.Income), which is 1, or convert a stored value
            ''' back with CType(row.transaction_type, transaction_type_enum). A stored value outside
            ''' 1 to 4, zero included, has no named member.
            ''' </summary>
            Income = 1
            Outcome = 2
            Transfer = 3
            DocFlow = 4
        End Enum

        ''' <summary>
        ''' Fetches the table by the name "Account". DataTableCollection returns Nothing for an
        ''' unknown name and CType passes Nothing through, so a mismatched name surfaces later as a
        ''' NullReferenceException, not here.
        ''' </summary>
        Public ReadOnly Property Account As AccountDataTable
            Get
                Return CType(Tables("Account"), AccountDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Same by-name lookup as Account. The string must equal the name the
        ''' AccountCategoryDataTable carries in the set.
        ''' </summary>
        Public ReadOnly Property AccountCategory As AccountCategoryDataTable
            Get
                Return CType(Tables("AccountCategory"), AccountCategoryDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Same by-name lookup. If the name does not match, callers get Nothing instead of an
        ''' exception.
        ''' </summary>
        Public ReadOnly Property AccountTransaction As AccountTransactionDataTable
            Get
                Return CType(Tables("AccountTransaction"), AccountTransactionDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Typed wrapper for the Account table. FindByaccount_id searches on account_id, and
        ''' Rows.Find needs a primary key, so lookups depend on that column being the table's key.
        ''' </summary>
        Public Class AccountDataTable
            Inherits TypedTable(Of AccountRow)

            Public Sub New()
                MyBase.New("Account", "Account")
                ' The True argument marks the single column that FindByaccount_id looks up by. The
                ' other ten columns are added without it.
                AddColumn("account_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("account_name", GetType(String))
                AddColumn("notes", GetType(String))
                AddColumn("inreport", GetType(Boolean))
                AddColumn("author", GetType(Guid))
                AddColumn("is_main", GetType(Boolean))
                ' Stored as Integer. The row property returns Integer, so check
                ' Isaccount_groupNull first when the group may be unset.
                AddColumn("account_group", GetType(Integer))
                AddColumn("account_code", GetType(String))
                AddColumn("analytics_1_code", GetType(String))
                AddColumn("analytics_1_type", GetType(String))
            End Sub

            ''' <summary>
            ''' The returned row is not yet part of Rows. FindByaccount_id cannot see it until it is
            ''' passed to AddAccountRow.
            ''' </summary>
            Public Function NewAccountRow() As AccountRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' DataRowCollection.Add throws ConstraintException when account_id repeats an existing
            ''' key. It throws ArgumentException when the row is Nothing or already belongs to a
            ''' table. In either case nothing is added.
            ''' </summary>
            Public Sub AddAccountRow(ByVal row As AccountRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Boxes the Guid and searches the key index. Returns Nothing when no row has that id,
            ''' so test the result before reading its properties.
            ''' </summary>
            Public Function FindByaccount_id(ByVal account_id As Guid) As AccountRow
                Return CType(Rows.Find(account_id), AccountRow)
            End Function
        End Class

        ''' <summary>
        ''' Each property reads or writes one column by its string name. Every column except
        ''' account_id has an Is...Null check, and notes is the only column this class can clear
        ''' back to DBNull.
        ''' </summary>
        Public Class AccountRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps code outside this assembly from constructing rows directly. Rows come
            ''' from NewAccountRow, and the DataTable supplies the DataRowBuilder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' This is the key column, so it has no null check. Changing it on a row already in the
            ''' table changes what FindByaccount_id finds. The change fails with ConstraintException
            ''' if another row already holds that Guid.
            ''' </summary>
            Public Property account_id As Guid
                Get
                    Return GetValue(Of Guid)("account_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_id", value)
                End Set
            End Property
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Check this before reading manproc_id when the value may be missing. A Guid cannot
            ''' represent a database null.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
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
            ''' <summary>
            ''' This is the only Account column the class can reset to DBNull. Other columns, once
            ''' set, can only be overwritten with another value through these members.
            ''' </summary>
            Public Sub SetnotesNull()
                SetNull("notes")
            End Sub
            Public Property inreport As Boolean
                Get
                    Return GetValue(Of Boolean)("inreport")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("inreport", value)
                End Set
            End Property
            ''' <summary>
            ''' A null inreport is a third state, separate from False. The Boolean getter alone
            ''' cannot show that the flag was never set.
            ''' </summary>
            Public Function IsinreportNull() As Boolean
                Return IsNull("inreport")
            End Function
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
            Public Property is_main As Boolean
                Get
                    Return GetValue(Of Boolean)("is_main")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_main", value)
                End Set
            End Property
            ''' <summary>
            ''' As with inreport, check this before treating the is_main getter's result as the
            ''' answer. A row with no value here is neither marked main nor marked not main.
            ''' </summary>
            Public Function Isis_mainNull() As Boolean
                Return IsNull("is_main")
            End Function
            Public Property account_group As Integer
                Get
                    Return GetValue(Of Integer)("account_group")
                End Get
                Set(ByVal value As Integer)
                    SetValue("account_group", value)
                End Set
            End Property
            Public Function Isaccount_groupNull() As Boolean
                Return IsNull("account_group")
            End Function
            Public Property account_code As String
                Get
                    Return GetValue(Of String)("account_code")
                End Get
                Set(ByVal value As String)
                    SetValue("account_code", value)
                End Set
            End Property
            Public Function Isaccount_codeNull() As Boolean
                Return IsNull("account_code")
            End Function
            ''' <summary>
            ''' analytics_1_code and analytics_1_type are separate string columns with independent
            ''' null checks. Nothing here keeps one filled when the other is.
            ''' </summary>
            Public Property analytics_1_code As String
                Get
                    Return GetValue(Of String)("analytics_1_code")
                End Get
                Set(ByVal value As String)
                    SetValue("analytics_1_code", value)
                End Set
            End Property
            Public Function Isanalytics_1_codeNull() As Boolean
                Return IsNull("analytics_1_code")
            End Function
            Public Property analytics_1_type As String
                Get
                    Return GetValue(Of String)("analytics_1_type")
                End Get
                Set(ByVal value As String)
                    SetValue("analytics_1_type", value)
                End Set
            End Property
            Public Function Isanalytics_1_typeNull() As Boolean
                Return IsNull("analytics_1_type")
            End Function
        End Class

        ''' <summary>
        ''' Keyed on category_id. AccountTransaction stores category and subcategory as String
        ''' columns, not as this Guid, so FindBycategory_id cannot take a transaction's category
        ''' value directly.
        ''' </summary>
        Public Class AccountCategoryDataTable
            Inherits TypedTable(Of AccountCategoryRow)

            Public Sub New()
                MyBase.New("AccountCategory", "AccountCategory")
                ' category_id is the single flagged column and the key FindBycategory_id searches.
                ' The four other columns are plain strings.
                AddColumn("category_id", GetType(Guid), True)
                AddColumn("category_name", GetType(String))
                AddColumn("category_type", GetType(String))
                AddColumn("code", GetType(String))
                AddColumn("target_code", GetType(String))
            End Sub

            ''' <summary>
            ''' Like NewAccountRow, the row stays detached until AddAccountCategoryRow adds it.
            ''' </summary>
            Public Function NewAccountCategoryRow() As AccountCategoryRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Throws ConstraintException when category_id duplicates a row already in the table.
            ''' The row is then not added.
            ''' </summary>
            Public Sub AddAccountCategoryRow(ByVal row As AccountCategoryRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing for an id that no row holds.
            ''' </summary>
            Public Function FindBycategory_id(ByVal category_id As Guid) As AccountCategoryRow
                Return CType(Rows.Find(category_id), AccountCategoryRow)
            End Function
        End Class

        ''' <summary>
        ''' This class has no Set...Null method, so a category's strings can be filled or
        ''' overwritten but not cleared to DBNull through these members. category_id has no null
        ''' check at all.
        ''' </summary>
        Public Class AccountCategoryRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property category_id As Guid
                Get
                    Return GetValue(Of Guid)("category_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("category_id", value)
                End Set
            End Property
            Public Property category_name As String
                Get
                    Return GetValue(Of String)("category_name")
                End Get
                Set(ByVal value As String)
                    SetValue("category_name", value)
                End Set
            End Property
            Public Function Iscategory_nameNull() As Boolean
                Return IsNull("category_name")
            End Function
            Public Property category_type As String
                Get
                    Return GetValue(Of String)("category_type")
                End Get
                Set(ByVal value As String)
                    SetValue("category_type", value)
                End Set
            End Property
            Public Function Iscategory_typeNull() As Boolean
                Return IsNull("category_type")
            End Function
            Public Property code As String
                Get
                    Return GetValue(Of String)("code")
                End Get
                Set(ByVal value As String)
                    SetValue("code", value)
                End Set
            End Property
            Public Function IscodeNull() As Boolean
                Return IsNull("code")
            End Function
            Public Property target_code As String
                Get
                    Return GetValue(Of String)("target_code")
                End Get
                Set(ByVal value As String)
                    SetValue("target_code", value)
                End Set
            End Property
            Public Function Istarget_codeNull() As Boolean
                Return IsNull("target_code")
            End Function
        End Class

        ''' <summary>
        ''' Holds the transactions in 26 columns. transaction_id is the flagged key, and the two
        ''' confirmation flags carry a default of True.
        ''' </summary>
        Public Class AccountTransactionDataTable
            Inherits TypedTable(Of AccountTransactionRow)

            Public Sub New()
                MyBase.New("AccountTransaction", "AccountTransaction")
                ' The only column added with True, and the one FindBytransaction_id searches.
                AddColumn("transaction_id", GetType(Guid), True)
                ' Names the owning Account row by Guid only. Because no relation exists, reach the
                ' account through AccountDS.Account.FindByaccount_id, which may return Nothing.
                AddColumn("account_id", GetType(Guid))
                ' Short, the same underlying type as transaction_type_enum. CShort of an enum
                ' member therefore stores with no conversion loss.
                AddColumn("transaction_type", GetType(Short))
                AddColumn("transaction_date", GetType(DateTime))
                AddColumn("date_created", GetType(DateTime))
                ' Decimal keeps amounts exact in base ten, so totals of many transactions do not
                ' drift the way Double sums can.
                AddColumn("amount", GetType(Decimal))
                AddColumn("category", GetType(String))
                AddColumn("subcategory", GetType(String))
                AddColumn("notes", GetType(String))
                AddColumn("deptor_account_id", GetType(Guid))
                AddColumn("merge_id", GetType(Guid))
                AddColumn("docnum", GetType(String))
                AddColumn("docdate", GetType(DateTime))
                AddColumn("doctype", GetType(String))
                AddColumn("payer", GetType(String))
                AddColumn("payment_date", GetType(DateTime))
                AddColumn("payment_basing", GetType(String))
                AddColumn("author", GetType(Guid))
                AddColumn("cur_claim_id", GetType(Guid))
                AddColumn("is_outcome_on_procedure", GetType(Boolean))
                ' AddColumn returns the DataColumn, and setting DefaultValue to True makes new
                ' rows start with outcome_is_confirmed = True and its null check False. A caller
                ' must set False explicitly for an unconfirmed outcome. The next line gives
                ' income_is_confirmed the same default.
                AddColumn("outcome_is_confirmed", GetType(Boolean)).DefaultValue = True
                AddColumn("income_is_confirmed", GetType(Boolean)).DefaultValue = True
                AddColumn("debtor_debt_id", GetType(Guid))
                AddColumn("sale_debtor_debt_id", GetType(Guid))
                AddColumn("sale_item_id", GetType(Guid))
                AddColumn("has_pinned_file", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' The row stays detached, so FindBytransaction_id cannot see it until it is passed to
            ''' AddAccountTransactionRow.
            ''' </summary>
            Public Function NewAccountTransactionRow() As AccountTransactionRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Throws ConstraintException on a duplicate transaction_id, and ArgumentException for
            ''' Nothing or a row already in a table.
            ''' </summary>
            Public Sub AddAccountTransactionRow(ByVal row As AccountTransactionRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no transaction has that id.
            ''' </summary>
            Public Function FindBytransaction_id(ByVal transaction_id As Guid) As AccountTransactionRow
                Return CType(Rows.Find(transaction_id), AccountTransactionRow)
            End Function
        End Class

        ''' <summary>
        ''' Only notes, deptor_account_id and payment_basing can be cleared back to DBNull through
        ''' this class. transaction_id is the one column without a null check.
        ''' </summary>
        Public Class AccountTransactionRow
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
            ''' <summary>
            ''' Holds the raw Short. For example, a Transfer is stored and read back as 3, and
            ''' CType(row.transaction_type, transaction_type_enum) turns it back into
            ''' transaction_type_enum.Transfer.
            ''' </summary>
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
            ''' <summary>
            ''' DateTime is a structure, so a missing date shows only through this check. In VB,
            ''' comparing the getter's result with Nothing tests for DateTime.MinValue, not for
            ''' DBNull.
            ''' </summary>
            Public Function Istransaction_dateNull() As Boolean
                Return IsNull("transaction_date")
            End Function
            Public Property date_created As DateTime
                Get
                    Return GetValue(Of DateTime)("date_created")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_created", value)
                End Set
            End Property
            ''' <summary>
            ''' date_created is a separate DateTime column from transaction_date, with its own null
            ''' check. Neither is filled from the other here.
            ''' </summary>
            Public Function Isdate_createdNull() As Boolean
                Return IsNull("date_created")
            End Function
            Public Property amount As Decimal
                Get
                    Return GetValue(Of Decimal)("amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("amount", value)
                End Set
            End Property
            ''' <summary>
            ''' An unset amount is distinct from 0D. When totalling, skip or handle rows where this
            ''' returns True before reading amount.
            ''' </summary>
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
            ''' <summary>
            ''' Clears notes to DBNull, after which IsnotesNull returns True.
            ''' </summary>
            Public Sub SetnotesNull()
                SetNull("notes")
            End Sub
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
            ''' Clears deptor_account_id to DBNull. It is the only Guid column of this row with such
            ''' a method, so the other Guid columns, once set, can only be replaced.
            ''' </summary>
            Public Sub Setdeptor_account_idNull()
                SetNull("deptor_account_id")
            End Sub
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
            ''' <summary>
            ''' Clears payment_basing to DBNull. It is the third clearable column of this row,
            ''' alongside notes and deptor_account_id.
            ''' </summary>
            Public Sub Setpayment_basingNull()
                SetNull("payment_basing")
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
            Public Property cur_claim_id As Guid
                Get
                    Return GetValue(Of Guid)("cur_claim_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("cur_claim_id", value)
                End Set
            End Property
            Public Function Iscur_claim_idNull() As Boolean
                Return IsNull("cur_claim_id")
            End Function
            Public Property is_outcome_on_procedure As Boolean
                Get
                    Return GetValue(Of Boolean)("is_outcome_on_procedure")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_outcome_on_procedure", value)
                End Set
            End Property
            Public Function Isis_outcome_on_procedureNull() As Boolean
                Return IsNull("is_outcome_on_procedure")
            End Function
            Public Property outcome_is_confirmed As Boolean
                Get
                    Return GetValue(Of Boolean)("outcome_is_confirmed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("outcome_is_confirmed", value)
                End Set
            End Property
            ''' <summary>
            ''' Because the column defaults to True, this returns False on a freshly created row
            ''' unless the caller has cleared the column by some other means.
            ''' </summary>
            Public Function Isoutcome_is_confirmedNull() As Boolean
                Return IsNull("outcome_is_confirmed")
            End Function
            Public Property income_is_confirmed As Boolean
                Get
                    Return GetValue(Of Boolean)("income_is_confirmed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("income_is_confirmed", value)
                End Set
            End Property
            ''' <summary>
            ''' Same default as outcome_is_confirmed. A new row reads as confirmed, not as null.
            ''' </summary>
            Public Function Isincome_is_confirmedNull() As Boolean
                Return IsNull("income_is_confirmed")
            End Function
            Public Property debtor_debt_id As Guid
                Get
                    Return GetValue(Of Guid)("debtor_debt_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("debtor_debt_id", value)
                End Set
            End Property
            ''' <summary>
            ''' debtor_debt_id and sale_debtor_debt_id are independent columns. The table sets no
            ''' rule that only one of them is filled.
            ''' </summary>
            Public Function Isdebtor_debt_idNull() As Boolean
                Return IsNull("debtor_debt_id")
            End Function
            Public Property sale_debtor_debt_id As Guid
                Get
                    Return GetValue(Of Guid)("sale_debtor_debt_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("sale_debtor_debt_id", value)
                End Set
            End Property
            Public Function Issale_debtor_debt_idNull() As Boolean
                Return IsNull("sale_debtor_debt_id")
            End Function
            Public Property sale_item_id As Guid
                Get
                    Return GetValue(Of Guid)("sale_item_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("sale_item_id", value)
                End Set
            End Property
            Public Function Issale_item_idNull() As Boolean
                Return IsNull("sale_item_id")
            End Function
            Public Property has_pinned_file As Boolean
                Get
                    Return GetValue(Of Boolean)("has_pinned_file")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("has_pinned_file", value)
                End Set
            End Property
            ''' <summary>
            ''' A null has_pinned_file is distinct from False. Check this before relying on the
            ''' getter.
            ''' </summary>
            Public Function Ishas_pinned_fileNull() As Boolean
                Return IsNull("has_pinned_file")
            End Function
        End Class

    End Class

End Namespace
