' Holds outgoing letters in an in-memory typed DataSet with one table, where each row is keyed by
' mail_id and carries procedure, addressee, date, registry, report and postal data for one letter.
' MailOutDS builds the table in its constructor and exposes it by name. MailOutDataTable declares
' every column and creates, adds and finds rows. MailOutRow wraps each column in a typed property
' plus a null test and a null setter. A row made with NewMailOutRow can be found by FindBymail_id
' only after AddMailOutRow has put it into Rows. Columns are read and written by their string
' names, so the names in the table constructor and in the row accessors must agree.
Namespace GALRIRIX.GARTARO.Data

    ' The outgoing letters of a procedure and their registries (MailOut). Pattern: ManagerDS.vb.
    Partial Public Class MailOutDS
        Inherits DataSet

        ''' <summary>
        ''' Builds the set with its single table already in place, so the MailOut property can be
        ''' used right after construction without any load or setup call.
        ''' </summary>
        Public Sub New()
            ' DataSetName becomes the root element name when the set is written to or read from
            ' XML, so changing it changes the shape of any stored XML.
            DataSetName = "MailOutDS"
            Tables.Add(New MailOutDataTable())
        End Sub

        ''' <summary>
        ''' Looks the table up by name on every call instead of keeping a field. The
        ''' DataTableCollection indexer returns Nothing for an unknown name, so this property gives
        ''' Nothing if the MailOut table were ever removed. The cast holds because the constructor
        ''' stores a MailOutDataTable under that name.
        ''' </summary>
        Public ReadOnly Property MailOut As MailOutDataTable
            Get
                Return CType(Tables("MailOut"), MailOutDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Defines the column layout for letters and the typed factory, add and lookup methods,
        ''' with its rows surfacing as MailOutRow through the TypedTable base.
        ''' </summary>
        Public Class MailOutDataTable
            Inherits TypedTable(Of MailOutRow)

            ''' <summary>
            ''' Column order here fixes each column's ordinal. mail_id is the only column given True
            ''' as a third argument. FindBymail_id looks rows up with a one-value key, which
            ''' requires the table's primary key to be that single column.
            ''' </summary>
            Public Sub New()
                ' The names handed to the base must stay MailOut, because MailOutDS.MailOut
                ' fetches the table with Tables("MailOut").
                MyBase.New("MailOut", "MailOut")
                AddColumn("mail_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("mail_number", GetType(String))
                AddColumn("sender", GetType(String))
                AddColumn("document_name", GetType(String))
                AddColumn("send_date", GetType(DateTime))
                AddColumn("receipt_date", GetType(DateTime))
                AddColumn("sender_address", GetType(String))
                AddColumn("original_document_id", GetType(Guid))
                AddColumn("is_list", GetType(Boolean))
                AddColumn("parent_id", GetType(Guid))
                AddColumn("author", GetType(Guid))
                ' AddColumn returns the column, so DefaultValue can be set inline. Rows created by
                ' the table after this start with is_return set to False rather than empty.
                AddColumn("is_return", GetType(Boolean)).DefaultValue = False
                AddColumn("notes", GetType(String))
                AddColumn("type_request", GetType(Integer))
                AddColumn("reply_id", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("contact_data", GetType(String))
                AddColumn("document_info", GetType(String))
                AddColumn("delivery_date", GetType(DateTime))
                AddColumn("reply_date", GetType(DateTime))
                AddColumn("remember_date", GetType(DateTime))
                AddColumn("mail_registry_id", GetType(Guid))
                AddColumn("post_track_number", GetType(String))
                AddColumn("transaction_id", GetType(Guid))
                AddColumn("include_report", GetType(Boolean))
                AddColumn("report_string", GetType(String))
                AddColumn("include_report_other_data", GetType(Boolean))
                AddColumn("has_pinned_file", GetType(Boolean))
                AddColumn("personList_json", GetType(String))
                AddColumn("measure_report_type", GetType(Integer))
                AddColumn("russian_post_id", GetType(String))
                ' The money columns use Decimal, which keeps amounts exact. This column, weight
                ' and declared_amount are the numeric columns given a zero default, so new rows
                ' read 0 from them instead of an empty value.
                AddColumn("russian_post_shipment_amount", GetType(Decimal)).DefaultValue = 0D
                AddColumn("weight", GetType(Integer)).DefaultValue = 0
                AddColumn("declared_amount", GetType(Decimal)).DefaultValue = 0D
                AddColumn("type_envelope", GetType(String))
                AddColumn("russian_post_comment", GetType(String))
                AddColumn("comment", GetType(String))
                ' The last three columns go straight into Columns rather than through AddColumn.
                ' Each is a plain DataColumn with no default set here, so it starts as DBNull on
                ' every new row.
                Columns.Add("_mail_no", GetType(Long))
                Columns.Add("_reply", GetType(String))
                Columns.Add("_include_in_registry", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' Returns a row shaped to this table's columns. FindBymail_id searches Rows, so a row
            ''' obtained here is found only after it has been passed to AddMailOutRow.
            ''' </summary>
            Public Function NewMailOutRow() As MailOutRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add raises an exception if the row already belongs to a table or breaks a table
            ''' constraint, such as a repeated key value. When it succeeds, the row becomes part of
            ''' the table.
            ''' </summary>
            Public Sub AddMailOutRow(ByVal row As MailOutRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find matches the one-element array against the primary key and returns Nothing
            ''' when no row has that mail_id, so callers must test the result. It raises an
            ''' exception if the table has no primary key.
            ''' </summary>
            Public Function FindBymail_id(ByVal mail_id As Guid) As MailOutRow
                Return CType(Rows.Find(New Object() {mail_id}), MailOutRow)
            End Function
        End Class

        ''' <summary>
        ''' Gives each MailOut column a typed property that reads and writes by column name through
        ''' the TypedRow base. Each property is paired with an Is...Null test and a Set...Null clear
        ''' for the same column.
        ''' </summary>
        Public Class MailOutRow
            Inherits TypedRow

            ''' <summary>
            ''' Declared Friend, so code outside this assembly cannot build rows itself and must get
            ''' them from MailOutDataTable.NewMailOutRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' A Guid return value cannot express an empty column, so call Ismail_idNull first when
            ''' the key may be unset. This value is the key that FindBymail_id compares against.
            ''' </summary>
            Public Property mail_id As Guid
                Get
                    Return GetValue(Of Guid)("mail_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("mail_id", value)
                End Set
            End Property
            Public Function Ismail_idNull() As Boolean
                Return IsNull("mail_id")
            End Function
            Public Sub Setmail_idNull()
                SetNull("mail_id")
            End Sub
            ''' <summary>
            ''' manproc_id is an ordinary Guid column with no constraint in this set, so nothing
            ''' here checks that the value it holds exists anywhere.
            ''' </summary>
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
            ''' <summary>
            ''' Ismail_numberNull is what separates an empty column from stored text, including an
            ''' empty string.
            ''' </summary>
            Public Property mail_number As String
                Get
                    Return GetValue(Of String)("mail_number")
                End Get
                Set(ByVal value As String)
                    SetValue("mail_number", value)
                End Set
            End Property
            Public Function Ismail_numberNull() As Boolean
                Return IsNull("mail_number")
            End Function
            Public Sub Setmail_numberNull()
                SetNull("mail_number")
            End Sub
            Public Property sender As String
                Get
                    Return GetValue(Of String)("sender")
                End Get
                Set(ByVal value As String)
                    SetValue("sender", value)
                End Set
            End Property
            Public Function IssenderNull() As Boolean
                Return IsNull("sender")
            End Function
            Public Sub SetsenderNull()
                SetNull("sender")
            End Sub
            Public Property document_name As String
                Get
                    Return GetValue(Of String)("document_name")
                End Get
                Set(ByVal value As String)
                    SetValue("document_name", value)
                End Set
            End Property
            Public Function Isdocument_nameNull() As Boolean
                Return IsNull("document_name")
            End Function
            Public Sub Setdocument_nameNull()
                SetNull("document_name")
            End Sub
            ''' <summary>
            ''' send_date, receipt_date, delivery_date, reply_date and remember_date are separate
            ''' columns. DateTime has no empty value, so an unset date can only be detected through
            ''' its Is...Null method, not through a special date value.
            ''' </summary>
            Public Property send_date As DateTime
                Get
                    Return GetValue(Of DateTime)("send_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("send_date", value)
                End Set
            End Property
            Public Function Issend_dateNull() As Boolean
                Return IsNull("send_date")
            End Function
            Public Sub Setsend_dateNull()
                SetNull("send_date")
            End Sub
            Public Property receipt_date As DateTime
                Get
                    Return GetValue(Of DateTime)("receipt_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("receipt_date", value)
                End Set
            End Property
            Public Function Isreceipt_dateNull() As Boolean
                Return IsNull("receipt_date")
            End Function
            Public Sub Setreceipt_dateNull()
                SetNull("receipt_date")
            End Sub
            Public Property sender_address As String
                Get
                    Return GetValue(Of String)("sender_address")
                End Get
                Set(ByVal value As String)
                    SetValue("sender_address", value)
                End Set
            End Property
            Public Function Issender_addressNull() As Boolean
                Return IsNull("sender_address")
            End Function
            Public Sub Setsender_addressNull()
                SetNull("sender_address")
            End Sub
            ''' <summary>
            ''' original_document_id and parent_id are plain Guid columns. The table declares no
            ''' relation on them, so a value that points at no row is not rejected when the row is
            ''' added.
            ''' </summary>
            Public Property original_document_id As Guid
                Get
                    Return GetValue(Of Guid)("original_document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("original_document_id", value)
                End Set
            End Property
            Public Function Isoriginal_document_idNull() As Boolean
                Return IsNull("original_document_id")
            End Function
            Public Sub Setoriginal_document_idNull()
                SetNull("original_document_id")
            End Sub
            ''' <summary>
            ''' Unlike is_return, is_list gets no default in the table constructor. Isis_listNull is
            ''' therefore the way to tell an unset flag from False.
            ''' </summary>
            Public Property is_list As Boolean
                Get
                    Return GetValue(Of Boolean)("is_list")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_list", value)
                End Set
            End Property
            Public Function Isis_listNull() As Boolean
                Return IsNull("is_list")
            End Function
            Public Sub Setis_listNull()
                SetNull("is_list")
            End Sub
            Public Property parent_id As Guid
                Get
                    Return GetValue(Of Guid)("parent_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("parent_id", value)
                End Set
            End Property
            Public Function Isparent_idNull() As Boolean
                Return IsNull("parent_id")
            End Function
            Public Sub Setparent_idNull()
                SetNull("parent_id")
            End Sub
            ''' <summary>
            ''' author holds a Guid value, not text, so it cannot be filled from a display name.
            ''' </summary>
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
            Public Sub SetauthorNull()
                SetNull("author")
            End Sub
            ''' <summary>
            ''' Reads False on new rows because of the DefaultValue set in the table constructor.
            ''' Setis_returnNull still clears it to an empty column, after which Isis_returnNull
            ''' returns True.
            ''' </summary>
            Public Property is_return As Boolean
                Get
                    Return GetValue(Of Boolean)("is_return")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_return", value)
                End Set
            End Property
            Public Function Isis_returnNull() As Boolean
                Return IsNull("is_return")
            End Function
            Public Sub Setis_returnNull()
                SetNull("is_return")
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
            ''' <summary>
            ''' Stored as a plain Integer. The table puts no range or allowed set on it, so any
            ''' whole number is accepted.
            ''' </summary>
            Public Property type_request As Integer
                Get
                    Return GetValue(Of Integer)("type_request")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type_request", value)
                End Set
            End Property
            Public Function Istype_requestNull() As Boolean
                Return IsNull("type_request")
            End Function
            Public Sub Settype_requestNull()
                SetNull("type_request")
            End Sub
            Public Property reply_id As Guid
                Get
                    Return GetValue(Of Guid)("reply_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("reply_id", value)
                End Set
            End Property
            Public Function Isreply_idNull() As Boolean
                Return IsNull("reply_id")
            End Function
            Public Sub Setreply_idNull()
                SetNull("reply_id")
            End Sub
            Public Property contact_id As Guid
                Get
                    Return GetValue(Of Guid)("contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("contact_id", value)
                End Set
            End Property
            Public Function Iscontact_idNull() As Boolean
                Return IsNull("contact_id")
            End Function
            Public Sub Setcontact_idNull()
                SetNull("contact_id")
            End Sub
            Public Property contact_data As String
                Get
                    Return GetValue(Of String)("contact_data")
                End Get
                Set(ByVal value As String)
                    SetValue("contact_data", value)
                End Set
            End Property
            Public Function Iscontact_dataNull() As Boolean
                Return IsNull("contact_data")
            End Function
            Public Sub Setcontact_dataNull()
                SetNull("contact_data")
            End Sub
            Public Property document_info As String
                Get
                    Return GetValue(Of String)("document_info")
                End Get
                Set(ByVal value As String)
                    SetValue("document_info", value)
                End Set
            End Property
            Public Function Isdocument_infoNull() As Boolean
                Return IsNull("document_info")
            End Function
            Public Sub Setdocument_infoNull()
                SetNull("document_info")
            End Sub
            Public Property delivery_date As DateTime
                Get
                    Return GetValue(Of DateTime)("delivery_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("delivery_date", value)
                End Set
            End Property
            Public Function Isdelivery_dateNull() As Boolean
                Return IsNull("delivery_date")
            End Function
            Public Sub Setdelivery_dateNull()
                SetNull("delivery_date")
            End Sub
            Public Property reply_date As DateTime
                Get
                    Return GetValue(Of DateTime)("reply_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("reply_date", value)
                End Set
            End Property
            Public Function Isreply_dateNull() As Boolean
                Return IsNull("reply_date")
            End Function
            Public Sub Setreply_dateNull()
                SetNull("reply_date")
            End Sub
            Public Property remember_date As DateTime
                Get
                    Return GetValue(Of DateTime)("remember_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("remember_date", value)
                End Set
            End Property
            Public Function Isremember_dateNull() As Boolean
                Return IsNull("remember_date")
            End Function
            Public Sub Setremember_dateNull()
                SetNull("remember_date")
            End Sub
            ''' <summary>
            ''' Kept as a plain Guid. Nothing in this set links it to the MailRegistry table, so the
            ''' value is not checked against any registry when a row is added.
            ''' </summary>
            Public Property mail_registry_id As Guid
                Get
                    Return GetValue(Of Guid)("mail_registry_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("mail_registry_id", value)
                End Set
            End Property
            Public Function Ismail_registry_idNull() As Boolean
                Return IsNull("mail_registry_id")
            End Function
            Public Sub Setmail_registry_idNull()
                SetNull("mail_registry_id")
            End Sub
            Public Property post_track_number As String
                Get
                    Return GetValue(Of String)("post_track_number")
                End Get
                Set(ByVal value As String)
                    SetValue("post_track_number", value)
                End Set
            End Property
            Public Function Ispost_track_numberNull() As Boolean
                Return IsNull("post_track_number")
            End Function
            Public Sub Setpost_track_numberNull()
                SetNull("post_track_number")
            End Sub
            ''' <summary>
            ''' transaction_id also appears as a column of the same name and type in MailRegistryDS,
            ''' but the two sets share no relation or constraint.
            ''' </summary>
            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Function Istransaction_idNull() As Boolean
                Return IsNull("transaction_id")
            End Function
            Public Sub Settransaction_idNull()
                SetNull("transaction_id")
            End Sub
            ''' <summary>
            ''' include_report, include_report_other_data and has_pinned_file have no default here.
            ''' Each one stays empty until set, and its Is...Null method tells empty apart from
            ''' False.
            ''' </summary>
            Public Property include_report As Boolean
                Get
                    Return GetValue(Of Boolean)("include_report")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("include_report", value)
                End Set
            End Property
            Public Function Isinclude_reportNull() As Boolean
                Return IsNull("include_report")
            End Function
            Public Sub Setinclude_reportNull()
                SetNull("include_report")
            End Sub
            ''' <summary>
            ''' report_string is free text with no length or format rule in the table.
            ''' </summary>
            Public Property report_string As String
                Get
                    Return GetValue(Of String)("report_string")
                End Get
                Set(ByVal value As String)
                    SetValue("report_string", value)
                End Set
            End Property
            Public Function Isreport_stringNull() As Boolean
                Return IsNull("report_string")
            End Function
            Public Sub Setreport_stringNull()
                SetNull("report_string")
            End Sub
            Public Property include_report_other_data As Boolean
                Get
                    Return GetValue(Of Boolean)("include_report_other_data")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("include_report_other_data", value)
                End Set
            End Property
            Public Function Isinclude_report_other_dataNull() As Boolean
                Return IsNull("include_report_other_data")
            End Function
            Public Sub Setinclude_report_other_dataNull()
                SetNull("include_report_other_data")
            End Sub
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
            Public Sub Sethas_pinned_fileNull()
                SetNull("has_pinned_file")
            End Sub
            ''' <summary>
            ''' Held as a single string. The set neither parses nor validates it, so whatever
            ''' structure it holds is written and read entirely by outside code.
            ''' </summary>
            Public Property personList_json As String
                Get
                    Return GetValue(Of String)("personList_json")
                End Get
                Set(ByVal value As String)
                    SetValue("personList_json", value)
                End Set
            End Property
            Public Function IspersonList_jsonNull() As Boolean
                Return IsNull("personList_json")
            End Function
            Public Sub SetpersonList_jsonNull()
                SetNull("personList_json")
            End Sub
            Public Property measure_report_type As Integer
                Get
                    Return GetValue(Of Integer)("measure_report_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("measure_report_type", value)
                End Set
            End Property
            Public Function Ismeasure_report_typeNull() As Boolean
                Return IsNull("measure_report_type")
            End Function
            Public Sub Setmeasure_report_typeNull()
                SetNull("measure_report_type")
            End Sub
            ''' <summary>
            ''' russian_post_id is text, not a Guid, so any string the post service returns can be
            ''' stored as given.
            ''' </summary>
            Public Property russian_post_id As String
                Get
                    Return GetValue(Of String)("russian_post_id")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_id", value)
                End Set
            End Property
            Public Function Isrussian_post_idNull() As Boolean
                Return IsNull("russian_post_id")
            End Function
            Public Sub Setrussian_post_idNull()
                SetNull("russian_post_id")
            End Sub
            ''' <summary>
            ''' Starts at 0D on new rows because of the table default, so
            ''' Isrussian_post_shipment_amountNull is False for them unless the value is cleared.
            ''' </summary>
            Public Property russian_post_shipment_amount As Decimal
                Get
                    Return GetValue(Of Decimal)("russian_post_shipment_amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("russian_post_shipment_amount", value)
                End Set
            End Property
            Public Function Isrussian_post_shipment_amountNull() As Boolean
                Return IsNull("russian_post_shipment_amount")
            End Function
            Public Sub Setrussian_post_shipment_amountNull()
                SetNull("russian_post_shipment_amount")
            End Sub
            ''' <summary>
            ''' Defaults to 0, so reading weight on a freshly created row returns 0 rather than
            ''' meeting an empty column.
            ''' </summary>
            Public Property weight As Integer
                Get
                    Return GetValue(Of Integer)("weight")
                End Get
                Set(ByVal value As Integer)
                    SetValue("weight", value)
                End Set
            End Property
            Public Function IsweightNull() As Boolean
                Return IsNull("weight")
            End Function
            Public Sub SetweightNull()
                SetNull("weight")
            End Sub
            ''' <summary>
            ''' Defaults to 0D like the shipment amount. A declared amount of zero and a value that
            ''' was never set cannot be told apart unless the column is cleared explicitly.
            ''' </summary>
            Public Property declared_amount As Decimal
                Get
                    Return GetValue(Of Decimal)("declared_amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("declared_amount", value)
                End Set
            End Property
            Public Function Isdeclared_amountNull() As Boolean
                Return IsNull("declared_amount")
            End Function
            Public Sub Setdeclared_amountNull()
                SetNull("declared_amount")
            End Sub
            ''' <summary>
            ''' type_envelope is text here, as it is in MailRegistryDS. No list of allowed values is
            ''' enforced.
            ''' </summary>
            Public Property type_envelope As String
                Get
                    Return GetValue(Of String)("type_envelope")
                End Get
                Set(ByVal value As String)
                    SetValue("type_envelope", value)
                End Set
            End Property
            Public Function Istype_envelopeNull() As Boolean
                Return IsNull("type_envelope")
            End Function
            Public Sub Settype_envelopeNull()
                SetNull("type_envelope")
            End Sub
            Public Property russian_post_comment As String
                Get
                    Return GetValue(Of String)("russian_post_comment")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_comment", value)
                End Set
            End Property
            Public Function Isrussian_post_commentNull() As Boolean
                Return IsNull("russian_post_comment")
            End Function
            Public Sub Setrussian_post_commentNull()
                SetNull("russian_post_comment")
            End Sub
            ''' <summary>
            ''' comment and notes are two separate text columns, and russian_post_comment is a
            ''' third. Writing one leaves the others unchanged.
            ''' </summary>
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
            Public Sub SetcommentNull()
                SetNull("comment")
            End Sub
            ''' <summary>
            ''' Backs one of the three columns added with Columns.Add. It starts empty on every new
            ''' row, so check Is_mail_noNull before reading it into a Long.
            ''' </summary>
            Public Property _mail_no As Long
                Get
                    Return GetValue(Of Long)("_mail_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_mail_no", value)
                End Set
            End Property
            Public Function Is_mail_noNull() As Boolean
                Return IsNull("_mail_no")
            End Function
            Public Sub Set_mail_noNull()
                SetNull("_mail_no")
            End Sub
            ''' <summary>
            ''' _reply starts empty on new rows because its column has no default. Is_replyNull
            ''' tells that apart from stored text.
            ''' </summary>
            Public Property _reply As String
                Get
                    Return GetValue(Of String)("_reply")
                End Get
                Set(ByVal value As String)
                    SetValue("_reply", value)
                End Set
            End Property
            Public Function Is_replyNull() As Boolean
                Return IsNull("_reply")
            End Function
            Public Sub Set_replyNull()
                SetNull("_reply")
            End Sub
            ''' <summary>
            ''' Unlike is_return, this flag has no default and starts empty. Check
            ''' Is_include_in_registryNull before reading it as a Boolean.
            ''' </summary>
            Public Property _include_in_registry As Boolean
                Get
                    Return GetValue(Of Boolean)("_include_in_registry")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_include_in_registry", value)
                End Set
            End Property
            Public Function Is_include_in_registryNull() As Boolean
                Return IsNull("_include_in_registry")
            End Function
            Public Sub Set_include_in_registryNull()
                SetNull("_include_in_registry")
            End Sub
        End Class

    End Class

End Namespace
