' Holds incoming letters of a procedure in a one-table DataSet, with a typed table and a row class
' that expose each MailIn column. The constructor adds the table, the MailIn property fetches it
' by name, the table creates, adds and finds rows by mail_id, and each row property reads or
' writes one column through TypedRow by its name. Every column has an Is…Null and a Set…Null
' helper, which are how DBNull is seen or stored for properties typed as Guid, DateTime, Integer,
' Long or Boolean, since those types cannot hold it. Unlike the MailOther tables, two columns here
' start as False.
Namespace GALRIRIX.GARTARO.Data

    ' The incoming letters of a procedure (MailIn). Pattern: ManagerDS.vb.
    Partial Public Class MailDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "MailDS"
            ' The MailIn property depends on this table being in Tables; without it the lookup by
            ' name gives Nothing.
            Tables.Add(New MailInDataTable())
        End Sub

        Public ReadOnly Property MailIn As MailInDataTable
            Get
                ' The cast expects the table registered as "MailIn" to be the MailInDataTable
                ' added in the constructor.
                Return CType(Tables("MailIn"), MailInDataTable)
            End Get
        End Property

        Public Class MailInDataTable
            Inherits TypedTable(Of MailInRow)

            Public Sub New()
                ' The MailIn property looks the table up by the string "MailIn", so it must stay
                ' the name this table is registered under.
                MyBase.New("MailIn", "MailIn")
                ' mail_id is the only column added with the True flag, and FindBymail_id passes it
                ' as the single value Rows.Find matches.
                AddColumn("mail_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("mail_number", GetType(String))
                AddColumn("sender", GetType(String))
                AddColumn("sender_address", GetType(String))
                AddColumn("document_name", GetType(String))
                AddColumn("send_date", GetType(DateTime))
                AddColumn("receipt_date", GetType(DateTime))
                AddColumn("author", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("reply_id", GetType(Guid))
                AddColumn("type_request", GetType(Integer))
                AddColumn("type_reply", GetType(Integer))
                AddColumn("number_reply", GetType(String))
                AddColumn("notes", GetType(String))
                ' AddColumn returns the column, so its DefaultValue can be set in place. With
                ' False as the default, a row the table creates reads include_report as False, and
                ' Isinclude_reportNull reports False, until another value or Setinclude_reportNull
                ' is stored.
                AddColumn("include_report", GetType(Boolean)).DefaultValue = False
                ' The default is set separately from include_report, so setting one of the two
                ' leaves the other at False.
                AddColumn("include_report_other_data", GetType(Boolean)).DefaultValue = False
                AddColumn("report_string", GetType(String))
                AddColumn("has_pinned_file", GetType(Boolean))
                AddColumn("claim_id", GetType(Guid))
                AddColumn("original_document_id", GetType(Guid))
                ' _reply and _mail_no go through Columns.Add instead of AddColumn, so nothing
                ' AddColumn does applies to them, and they keep the DataColumn default of DBNull.
                Columns.Add("_reply", GetType(String))
                Columns.Add("_mail_no", GetType(Long))
            End Sub

            Public Function NewMailInRow() As MailInRow
                ' Rows.Find searches only rows already in Rows, so a created row must be passed to
                ' AddMailInRow before FindBymail_id can return it.
                Return NewTypedRow()
            End Function

            Public Sub AddMailInRow(ByVal row As MailInRow)
                ' Rows.Add throws for a row already in a table and for a row that breaks the
                ' table's constraints, such as a repeated key value.
                Rows.Add(row)
            End Sub

            Public Function FindBymail_id(ByVal mail_id As Guid) As MailInRow
                ' Returns Nothing when no row holds this mail_id. Rows.Find throws if the table
                ' has no primary key.
                Return CType(Rows.Find(New Object() {mail_id}), MailInRow)
            End Function
        End Class

        Public Class MailInRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps construction inside this assembly; the table supplies the builder when
            ''' it makes a row.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Each property reads and writes by column name through TypedRow, so the strings here
            ''' must match the names given in MailInDataTable's constructor.
            ''' </summary>
            Public Property mail_id As Guid
                Get
                    Return GetValue(Of Guid)("mail_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("mail_id", value)
                End Set
            End Property
            ''' <summary>
            ''' A Guid cannot hold DBNull, so this check is the only way to tell an empty mail_id
            ''' from a stored one.
            ''' </summary>
            Public Function Ismail_idNull() As Boolean
                Return IsNull("mail_id")
            End Function
            Public Sub Setmail_idNull()
                SetNull("mail_id")
            End Sub
            ''' <summary>
            ''' As with every Guid property here, a null manproc_id is seen only through
            ''' Ismanproc_idNull and cleared only through Setmanproc_idNull.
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
            ''' A String property can hold Nothing, but a DBNull column is reported by
            ''' Ismail_numberNull and stored by Setmail_numberNull, the same as for the value-typed
            ''' columns.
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
            ''' send_date and receipt_date are separate DateTime columns, and nothing in this class
            ''' orders them, so each is stored exactly as given.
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
            ''' <summary>
            ''' author, contact_id and reply_id are plain Guid columns; this class checks none of
            ''' them against any other table.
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
            ''' <summary>
            ''' type_request and type_reply are Integer columns, whereas document_type in MailOther
            ''' is Short; nothing here limits which numbers they hold.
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
            ''' <summary>
            ''' type_reply is independent of type_request; setting one never changes the other.
            ''' </summary>
            Public Property type_reply As Integer
                Get
                    Return GetValue(Of Integer)("type_reply")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type_reply", value)
                End Set
            End Property
            Public Function Istype_replyNull() As Boolean
                Return IsNull("type_reply")
            End Function
            Public Sub Settype_replyNull()
                SetNull("type_reply")
            End Sub
            Public Property number_reply As String
                Get
                    Return GetValue(Of String)("number_reply")
                End Get
                Set(ByVal value As String)
                    SetValue("number_reply", value)
                End Set
            End Property
            Public Function Isnumber_replyNull() As Boolean
                Return IsNull("number_reply")
            End Function
            Public Sub Setnumber_replyNull()
                SetNull("number_reply")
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
            ''' The column defaults to False. After Setinclude_reportNull, Isinclude_reportNull
            ''' reports True until a Boolean is stored again.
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
            ''' This column has its own False default, so a new row reads False here even when
            ''' include_report is set to True.
            ''' </summary>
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
            ''' <summary>
            ''' report_string is a separate String column; nothing in this class ties its value to
            ''' include_report or include_report_other_data.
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
            ''' <summary>
            ''' has_pinned_file has no default, unlike the two include_report columns, so on a new
            ''' row it holds DBNull until it is set.
            ''' </summary>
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
            ''' claim_id and original_document_id are Guid columns with the same null handling as
            ''' the others; neither has a default.
            ''' </summary>
            Public Property claim_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_id", value)
                End Set
            End Property
            Public Function Isclaim_idNull() As Boolean
                Return IsNull("claim_id")
            End Function
            Public Sub Setclaim_idNull()
                SetNull("claim_id")
            End Sub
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
            ''' _reply and _mail_no are the two columns made with Columns.Add, yet they get the same
            ''' by-name accessors and null helpers as the rest.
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
            ''' _mail_no is a Long. On a new row it holds DBNull, so Is_mail_noNull reports True
            ''' until a number is stored.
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
        End Class

    End Class

End Namespace
