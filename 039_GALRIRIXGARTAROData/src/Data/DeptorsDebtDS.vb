' Keeps debt records in memory as a data set with one typed table, whose rows expose each column
' as a typed property. The data set's constructor creates the table, and the table's constructor
' fixes its columns. Callers reach the table through DeptorsDebt, create a row with
' NewDeptorsDebtRow, fill it through the row properties, attach it with AddDeptorsDebtRow, and
' later find it again with FindByID. Every row property reads and writes its column by name, so
' each string in the row class must match a name given in the table's constructor. Nearly every
' column also has an Is...Null check for a database null.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The debts owed to the debtor (дебиторская задолженность). Pattern: ManagerDS.vb.</summary>
    Partial Public Class DeptorsDebtDS
        Inherits DataSet

        ''' <summary>
        ''' The data set owns exactly one table, created here. DeptorsDebt depends on that table
        ''' being present under the name it looks up.
        ''' </summary>
        Public Sub New()
            DataSetName = "DeptorsDebtDS"
            Tables.Add(New DeptorsDebtDataTable())
        End Sub

        Public ReadOnly Property DeptorsDebt As DeptorsDebtDataTable
            Get
                ' Looks the table up by name on every call. If the name given to the table's base
                ' constructor ever stops matching "DeptorsDebt", the indexer yields Nothing, and
                ' so does this property, so the failure only shows up later at the caller.
                Return CType(Tables("DeptorsDebt"), DeptorsDebtDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Typed table for debt records. Its constructor fixes the order and type of every column,
        ''' and the row class below reads each column back through the same name strings.
        ''' </summary>
        Public Class DeptorsDebtDataTable
            Inherits TypedTable(Of DeptorsDebtRow)

            Public Sub New()
                MyBase.New("DeptorsDebt", "DeptorsDebt")
                ' ID alone gets the extra True argument. FindByID passes one Guid to Rows.Find,
                ' which works only when the table has a one-column primary key of a matching type.
                AddColumn("ID", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                ' DebtNumber is a Long here, while the property table numbers its rows with an
                ' Integer, so values moved between them need a range check in one direction.
                AddColumn("DebtNumber", GetType(Long))
                AddColumn("DebitorName", GetType(String))
                AddColumn("DebitorAddress", GetType(String))
                AddColumn("inn", GetType(String))
                AddColumn("debitor_ogrn", GetType(String))
                AddColumn("debitor_contact_id", GetType(Guid))
                ' Summ and the other amount columns are Double, so sums and comparisons carry
                ' binary floating-point rounding; for example, 0.1 + 0.2 is not exactly 0.3.
                ' Compare amounts with a tolerance or round them before testing equality.
                AddColumn("Summ", GetType(Double))
                AddColumn("DebtDate", GetType(DateTime))
                AddColumn("DebtValue", GetType(Double))
                AddColumn("ExactSumm", GetType(Double))
                AddColumn("ExactDate", GetType(DateTime))
                AddColumn("WriteBase", GetType(String))
                AddColumn("WriteDate", GetType(DateTime))
                ' DebtStatus is a Byte, so only 0 to 255 fit. Converting a larger Integer such as
                ' 256 into the Byte property raises an overflow error in Visual Basic rather than
                ' wrapping to 0.
                AddColumn("DebtStatus", GetType(Byte))
                AddColumn("comment", GetType(String))
                AddColumn("author", GetType(Guid))
                AddColumn("item_sold", GetType(Boolean))
                AddColumn("price_sold", GetType(Double))
                AddColumn("date_sold", GetType(DateTime))
                AddColumn("sold_contract_number", GetType(String))
                AddColumn("item_exclude", GetType(Boolean))
                AddColumn("has_request", GetType(Boolean))
                AddColumn("debt_document_reason", GetType(String))
                AddColumn("debt_date_reason", GetType(DateTime))
                AddColumn("debt_number_reason", GetType(String))
                AddColumn("debt_pretenzion", GetType(String))
                AddColumn("debt_court", GetType(String))
                AddColumn("debt_executive_documents", GetType(String))
                AddColumn("debt_sale", GetType(String))
                AddColumn("debtor_bankruptcy", GetType(String))
                ' The three sum columns are separate Doubles. Nothing in this table keeps them
                ' consistent with Summ or with each other, so any relation between them must be
                ' kept by the code that fills them.
                AddColumn("sum_debited", GetType(Double))
                AddColumn("sum_exacted", GetType(Double))
                AddColumn("sum_repaid_debtor", GetType(Double))
                ' deduct_json and recepient_pro_json are plain String columns. The table stores
                ' whatever text it is given and does not parse it.
                AddColumn("deduct_json", GetType(String))
                AddColumn("has_pinned_file", GetType(Boolean))
                AddColumn("analyse_request_hash", GetType(String))
                AddColumn("analyse_data", GetType(String))
                ' analyse_revision is an Integer, unlike the String columns around it, so a
                ' revision held as text must be converted before it is stored.
                AddColumn("analyse_revision", GetType(Integer))
                AddColumn("analyse_price", GetType(String))
                AddColumn("analyse_url", GetType(String))
                AddColumn("allow_send_to_probili", GetType(Boolean))
                AddColumn("recepients_to_all", GetType(Boolean))
                AddColumn("recepients_to_pro", GetType(Boolean))
                AddColumn("recepient_pro_json", GetType(String))
                ' IsExact and IsWriteOff are added straight to Columns rather than through
                ' AddColumn, so whatever AddColumn does beyond creating the column does not apply
                ' to them. They are the last two columns in the table.
                Columns.Add("IsExact", GetType(Boolean))
                Columns.Add("IsWriteOff", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' Returns a row built for this table. Fill it through its properties, then hand it to
            ''' AddDeptorsDebtRow so it joins Rows.
            ''' </summary>
            Public Function NewDeptorsDebtRow() As DeptorsDebtRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add rejects a row that already belongs to a table, this one included, and
            ''' raises a constraint error if the row breaks a key or uniqueness rule the table
            ''' defines.
            ''' </summary>
            Public Sub AddDeptorsDebtRow(ByVal row As DeptorsDebtRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' CType of a missing match gives Nothing, so callers must test the result before using
            ''' it. Rows.Find throws when the table has no primary key.
            ''' </summary>
            Public Function FindByID(ByVal ID As Guid) As DeptorsDebtRow
                Return CType(Rows.Find(ID), DeptorsDebtRow)
            End Function
        End Class

        ''' <summary>
        ''' Typed view over one debt record. Each property forwards to GetValue or SetValue with its
        ''' column's name, so renaming a column in the table constructor without changing the
        ''' matching string here breaks that property at run time, not at compile time.
        ''' </summary>
        Public Class DeptorsDebtRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so only code in this assembly can construct a row. The DataRowBuilder ties
            ''' the new row to the schema of the table that asks for it.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' ID has no Is...Null check, unlike every other column from the AddColumn list.
            ''' Callers read it directly.
            ''' </summary>
            Public Property ID As Guid
                Get
                    Return GetValue(Of Guid)("ID")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ID", value)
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
            ''' Each Is...Null check lets a caller test a field before using its typed getter, which
            ''' is the only way to tell a stored null from a real value.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Property DebtNumber As Long
                Get
                    Return GetValue(Of Long)("DebtNumber")
                End Get
                Set(ByVal value As Long)
                    SetValue("DebtNumber", value)
                End Set
            End Property
            ''' <summary>
            ''' DebtNumber is a Long, so test IsDebtNumberNull before reading it: a null cannot be
            ''' shown as a number, and 0 could be a real value.
            ''' </summary>
            Public Function IsDebtNumberNull() As Boolean
                Return IsNull("DebtNumber")
            End Function
            Public Property DebitorName As String
                Get
                    Return GetValue(Of String)("DebitorName")
                End Get
                Set(ByVal value As String)
                    SetValue("DebitorName", value)
                End Set
            End Property
            Public Function IsDebitorNameNull() As Boolean
                Return IsNull("DebitorName")
            End Function
            Public Property DebitorAddress As String
                Get
                    Return GetValue(Of String)("DebitorAddress")
                End Get
                Set(ByVal value As String)
                    SetValue("DebitorAddress", value)
                End Set
            End Property
            Public Function IsDebitorAddressNull() As Boolean
                Return IsNull("DebitorAddress")
            End Function
            Public Property inn As String
                Get
                    Return GetValue(Of String)("inn")
                End Get
                Set(ByVal value As String)
                    SetValue("inn", value)
                End Set
            End Property
            Public Function IsinnNull() As Boolean
                Return IsNull("inn")
            End Function
            Public Property debitor_ogrn As String
                Get
                    Return GetValue(Of String)("debitor_ogrn")
                End Get
                Set(ByVal value As String)
                    SetValue("debitor_ogrn", value)
                End Set
            End Property
            Public Function Isdebitor_ogrnNull() As Boolean
                Return IsNull("debitor_ogrn")
            End Function
            ''' <summary>
            ''' debitor_contact_id is a Guid column that may be null. Guid.Empty is an ordinary
            ''' value, distinct from null, so the null check is the test for absence.
            ''' </summary>
            Public Property debitor_contact_id As Guid
                Get
                    Return GetValue(Of Guid)("debitor_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("debitor_contact_id", value)
                End Set
            End Property
            Public Function Isdebitor_contact_idNull() As Boolean
                Return IsNull("debitor_contact_id")
            End Function
            Public Property Summ As Double
                Get
                    Return GetValue(Of Double)("Summ")
                End Get
                Set(ByVal value As Double)
                    SetValue("Summ", value)
                End Set
            End Property
            ''' <summary>
            ''' IsSummNull separates a missing amount from a stored amount of 0, which the Double
            ''' getter alone cannot do.
            ''' </summary>
            Public Function IsSummNull() As Boolean
                Return IsNull("Summ")
            End Function
            Public Property DebtDate As DateTime
                Get
                    Return GetValue(Of DateTime)("DebtDate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("DebtDate", value)
                End Set
            End Property
            Public Function IsDebtDateNull() As Boolean
                Return IsNull("DebtDate")
            End Function
            ''' <summary>
            ''' DebtValue, ExactSumm and Summ are independent Doubles. Setting one never changes the
            ''' others.
            ''' </summary>
            Public Property DebtValue As Double
                Get
                    Return GetValue(Of Double)("DebtValue")
                End Get
                Set(ByVal value As Double)
                    SetValue("DebtValue", value)
                End Set
            End Property
            Public Function IsDebtValueNull() As Boolean
                Return IsNull("DebtValue")
            End Function
            Public Property ExactSumm As Double
                Get
                    Return GetValue(Of Double)("ExactSumm")
                End Get
                Set(ByVal value As Double)
                    SetValue("ExactSumm", value)
                End Set
            End Property
            Public Function IsExactSummNull() As Boolean
                Return IsNull("ExactSumm")
            End Function
            Public Property ExactDate As DateTime
                Get
                    Return GetValue(Of DateTime)("ExactDate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("ExactDate", value)
                End Set
            End Property
            Public Function IsExactDateNull() As Boolean
                Return IsNull("ExactDate")
            End Function
            Public Property WriteBase As String
                Get
                    Return GetValue(Of String)("WriteBase")
                End Get
                Set(ByVal value As String)
                    SetValue("WriteBase", value)
                End Set
            End Property
            Public Function IsWriteBaseNull() As Boolean
                Return IsNull("WriteBase")
            End Function
            Public Property WriteDate As DateTime
                Get
                    Return GetValue(Of DateTime)("WriteDate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("WriteDate", value)
                End Set
            End Property
            Public Function IsWriteDateNull() As Boolean
                Return IsNull("WriteDate")
            End Function
            ''' <summary>
            ''' The setter takes a Byte, so any wider value a caller holds must be converted, with
            ''' the 0 to 255 limit enforced at that conversion.
            ''' </summary>
            Public Property DebtStatus As Byte
                Get
                    Return GetValue(Of Byte)("DebtStatus")
                End Get
                Set(ByVal value As Byte)
                    SetValue("DebtStatus", value)
                End Set
            End Property
            ''' <summary>
            ''' A null DebtStatus stays distinct from status 0, so check here before treating the
            ''' getter's result as a status.
            ''' </summary>
            Public Function IsDebtStatusNull() As Boolean
                Return IsNull("DebtStatus")
            End Function
            Public Property comment As String
                Get
                    Return GetValue(Of String)("comment")
                End Get
                Set(ByVal value As String)
                    SetValue("comment", value)
                End Set
            End Property
            Public Function IscommentNull() As Boolean
                Return IsNull("comment")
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
            ''' <summary>
            ''' Boolean columns hold three states: True, False or null. Isitem_soldNull tells the
            ''' null case apart before the getter is used.
            ''' </summary>
            Public Property item_sold As Boolean
                Get
                    Return GetValue(Of Boolean)("item_sold")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("item_sold", value)
                End Set
            End Property
            Public Function Isitem_soldNull() As Boolean
                Return IsNull("item_sold")
            End Function
            Public Property price_sold As Double
                Get
                    Return GetValue(Of Double)("price_sold")
                End Get
                Set(ByVal value As Double)
                    SetValue("price_sold", value)
                End Set
            End Property
            Public Function Isprice_soldNull() As Boolean
                Return IsNull("price_sold")
            End Function
            Public Property date_sold As DateTime
                Get
                    Return GetValue(Of DateTime)("date_sold")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_sold", value)
                End Set
            End Property
            Public Function Isdate_soldNull() As Boolean
                Return IsNull("date_sold")
            End Function
            Public Property sold_contract_number As String
                Get
                    Return GetValue(Of String)("sold_contract_number")
                End Get
                Set(ByVal value As String)
                    SetValue("sold_contract_number", value)
                End Set
            End Property
            Public Function Issold_contract_numberNull() As Boolean
                Return IsNull("sold_contract_number")
            End Function
            ''' <summary>
            ''' item_exclude is another three-state Boolean; a null is neither True nor False until
            ''' a caller decides how to treat it.
            ''' </summary>
            Public Property item_exclude As Boolean
                Get
                    Return GetValue(Of Boolean)("item_exclude")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("item_exclude", value)
                End Set
            End Property
            Public Function Isitem_excludeNull() As Boolean
                Return IsNull("item_exclude")
            End Function
            Public Property has_request As Boolean
                Get
                    Return GetValue(Of Boolean)("has_request")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("has_request", value)
                End Set
            End Property
            Public Function Ishas_requestNull() As Boolean
                Return IsNull("has_request")
            End Function
            Public Property debt_document_reason As String
                Get
                    Return GetValue(Of String)("debt_document_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_document_reason", value)
                End Set
            End Property
            Public Function Isdebt_document_reasonNull() As Boolean
                Return IsNull("debt_document_reason")
            End Function
            ''' <summary>
            ''' debt_date_reason is a DateTime. Check Isdebt_date_reasonNull first, since a null
            ''' date has no DateTime value to return.
            ''' </summary>
            Public Property debt_date_reason As DateTime
                Get
                    Return GetValue(Of DateTime)("debt_date_reason")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("debt_date_reason", value)
                End Set
            End Property
            Public Function Isdebt_date_reasonNull() As Boolean
                Return IsNull("debt_date_reason")
            End Function
            Public Property debt_number_reason As String
                Get
                    Return GetValue(Of String)("debt_number_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_number_reason", value)
                End Set
            End Property
            Public Function Isdebt_number_reasonNull() As Boolean
                Return IsNull("debt_number_reason")
            End Function
            Public Property debt_pretenzion As String
                Get
                    Return GetValue(Of String)("debt_pretenzion")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_pretenzion", value)
                End Set
            End Property
            Public Function Isdebt_pretenzionNull() As Boolean
                Return IsNull("debt_pretenzion")
            End Function
            Public Property debt_court As String
                Get
                    Return GetValue(Of String)("debt_court")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_court", value)
                End Set
            End Property
            Public Function Isdebt_courtNull() As Boolean
                Return IsNull("debt_court")
            End Function
            Public Property debt_executive_documents As String
                Get
                    Return GetValue(Of String)("debt_executive_documents")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_executive_documents", value)
                End Set
            End Property
            Public Function Isdebt_executive_documentsNull() As Boolean
                Return IsNull("debt_executive_documents")
            End Function
            Public Property debt_sale As String
                Get
                    Return GetValue(Of String)("debt_sale")
                End Get
                Set(ByVal value As String)
                    SetValue("debt_sale", value)
                End Set
            End Property
            Public Function Isdebt_saleNull() As Boolean
                Return IsNull("debt_sale")
            End Function
            Public Property debtor_bankruptcy As String
                Get
                    Return GetValue(Of String)("debtor_bankruptcy")
                End Get
                Set(ByVal value As String)
                    SetValue("debtor_bankruptcy", value)
                End Set
            End Property
            Public Function Isdebtor_bankruptcyNull() As Boolean
                Return IsNull("debtor_bankruptcy")
            End Function
            Public Property sum_debited As Double
                Get
                    Return GetValue(Of Double)("sum_debited")
                End Get
                Set(ByVal value As Double)
                    SetValue("sum_debited", value)
                End Set
            End Property
            Public Function Issum_debitedNull() As Boolean
                Return IsNull("sum_debited")
            End Function
            Public Property sum_exacted As Double
                Get
                    Return GetValue(Of Double)("sum_exacted")
                End Get
                Set(ByVal value As Double)
                    SetValue("sum_exacted", value)
                End Set
            End Property
            Public Function Issum_exactedNull() As Boolean
                Return IsNull("sum_exacted")
            End Function
            Public Property sum_repaid_debtor As Double
                Get
                    Return GetValue(Of Double)("sum_repaid_debtor")
                End Get
                Set(ByVal value As Double)
                    SetValue("sum_repaid_debtor", value)
                End Set
            End Property
            Public Function Issum_repaid_debtorNull() As Boolean
                Return IsNull("sum_repaid_debtor")
            End Function
            ''' <summary>
            ''' deduct_json goes in and comes out as plain text. This row neither parses nor checks
            ''' the JSON, so malformed text is accepted and only fails wherever it is later read as
            ''' JSON.
            ''' </summary>
            Public Property deduct_json As String
                Get
                    Return GetValue(Of String)("deduct_json")
                End Get
                Set(ByVal value As String)
                    SetValue("deduct_json", value)
                End Set
            End Property
            Public Function Isdeduct_jsonNull() As Boolean
                Return IsNull("deduct_json")
            End Function
            Public Property has_pinned_file As Boolean
                Get
                    Return GetValue(Of Boolean)("has_pinned_file")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("has_pinned_file", value)
                End Set
            End Property
            Public Function Ishas_pinned_fileNull() As Boolean
                Return IsNull("has_pinned_file")
            End Function
            ''' <summary>
            ''' analyse_request_hash is stored as given; nothing here computes or verifies it.
            ''' </summary>
            Public Property analyse_request_hash As String
                Get
                    Return GetValue(Of String)("analyse_request_hash")
                End Get
                Set(ByVal value As String)
                    SetValue("analyse_request_hash", value)
                End Set
            End Property
            Public Function Isanalyse_request_hashNull() As Boolean
                Return IsNull("analyse_request_hash")
            End Function
            Public Property analyse_data As String
                Get
                    Return GetValue(Of String)("analyse_data")
                End Get
                Set(ByVal value As String)
                    SetValue("analyse_data", value)
                End Set
            End Property
            Public Function Isanalyse_dataNull() As Boolean
                Return IsNull("analyse_data")
            End Function
            ''' <summary>
            ''' The property takes an Integer, so values outside the Integer range fail at the
            ''' caller's conversion, before SetValue is reached.
            ''' </summary>
            Public Property analyse_revision As Integer
                Get
                    Return GetValue(Of Integer)("analyse_revision")
                End Get
                Set(ByVal value As Integer)
                    SetValue("analyse_revision", value)
                End Set
            End Property
            Public Function Isanalyse_revisionNull() As Boolean
                Return IsNull("analyse_revision")
            End Function
            Public Property analyse_price As String
                Get
                    Return GetValue(Of String)("analyse_price")
                End Get
                Set(ByVal value As String)
                    SetValue("analyse_price", value)
                End Set
            End Property
            Public Function Isanalyse_priceNull() As Boolean
                Return IsNull("analyse_price")
            End Function
            Public Property analyse_url As String
                Get
                    Return GetValue(Of String)("analyse_url")
                End Get
                Set(ByVal value As String)
                    SetValue("analyse_url", value)
                End Set
            End Property
            Public Function Isanalyse_urlNull() As Boolean
                Return IsNull("analyse_url")
            End Function
            ''' <summary>
            ''' The three flags starting here are nullable Booleans, each with its own null check,
            ''' and nothing in the row links one to another.
            ''' </summary>
            Public Property allow_send_to_probili As Boolean
                Get
                    Return GetValue(Of Boolean)("allow_send_to_probili")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("allow_send_to_probili", value)
                End Set
            End Property
            Public Function Isallow_send_to_probiliNull() As Boolean
                Return IsNull("allow_send_to_probili")
            End Function
            Public Property recepients_to_all As Boolean
                Get
                    Return GetValue(Of Boolean)("recepients_to_all")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepients_to_all", value)
                End Set
            End Property
            Public Function Isrecepients_to_allNull() As Boolean
                Return IsNull("recepients_to_all")
            End Function
            Public Property recepients_to_pro As Boolean
                Get
                    Return GetValue(Of Boolean)("recepients_to_pro")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepients_to_pro", value)
                End Set
            End Property
            Public Function Isrecepients_to_proNull() As Boolean
                Return IsNull("recepients_to_pro")
            End Function
            ''' <summary>
            ''' recepient_pro_json is free text like deduct_json; the row only stores and returns
            ''' it.
            ''' </summary>
            Public Property recepient_pro_json As String
                Get
                    Return GetValue(Of String)("recepient_pro_json")
                End Get
                Set(ByVal value As String)
                    SetValue("recepient_pro_json", value)
                End Set
            End Property
            Public Function Isrecepient_pro_jsonNull() As Boolean
                Return IsNull("recepient_pro_json")
            End Function
            ''' <summary>
            ''' IsExact and IsWriteOff come with no Is...Null check, unlike the other nullable
            ''' columns, so this row gives no direct way to tell whether they hold a value.
            ''' </summary>
            Public Property IsExact As Boolean
                Get
                    Return GetValue(Of Boolean)("IsExact")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("IsExact", value)
                End Set
            End Property
            ''' <summary>
            ''' Last column of the table; it reads and writes the name added by Columns.Add in the
            ''' table constructor.
            ''' </summary>
            Public Property IsWriteOff As Boolean
                Get
                    Return GetValue(Of Boolean)("IsWriteOff")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("IsWriteOff", value)
                End Set
            End Property
        End Class

    End Class

End Namespace
