' Holds agreements, orders and other letters of a procedure in one MailOther table, told apart by
' the Short document_type column whose values document_enum names. The constructor adds the table,
' the MailOther property fetches it by name, the table creates, adds and finds rows by mail_id,
' and each row property reads or writes one column by name. MailAgreementDS and MailOrderDS rows
' inherit MailOtherRow, so the properties here also run against those tables. A change to a column
' name or type here has to match the columns those tables declare.
Namespace GALRIRIX.GARTARO.Data

    ' The other letters, orders and agreements of a procedure (MailOther). Pattern: ManagerDS.vb.
    Partial Public Class MailOtherDS
        Inherits DataSet

        ' What a row of MailOther holds (document_type): agreements, orders and other letters share the table.
        Public Enum document_enum As Short
            ''' <summary>
            ''' These are the Short numbers stored in document_type: 3 for an agreement, 4 for an
            ''' order and 5 for other. Because the enum is As Short, a member converts to the
            ''' column's type without a cast, so row.document_type = document_enum.order stores 4.
            ''' </summary>
            agreement = 3
            order = 4
            ''' <summary>
            ''' document_type is a plain Short column, so values other than 3, 4 and 5 can be
            ''' stored; converting one of those, such as 6, to document_enum gives a value that
            ''' matches no member.
            ''' </summary>
            other = 5
        End Enum

        Public Sub New()
            DataSetName = "MailOtherDS"
            ' Without this table in Tables, the MailOther property below gets Nothing from the
            ' lookup by name and returns Nothing.
            Tables.Add(New MailOtherDataTable())
        End Sub

        Public ReadOnly Property MailOther As MailOtherDataTable
            Get
                Return CType(Tables("MailOther"), MailOtherDataTable)
            End Get
        End Property

        Public Class MailOtherDataTable
            Inherits TypedTable(Of MailOtherRow)

            Public Sub New()
                ' The MailOther property looks the table up by "MailOther", so that must stay the
                ' name passed first here.
                MyBase.New("MailOther", "MailOther")
                ' mail_id is the only column added with the True flag, and FindBymail_id passes it
                ' as the single value Rows.Find matches.
                AddColumn("mail_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("mail_number", GetType(String))
                AddColumn("document_name", GetType(String))
                AddColumn("send_date", GetType(DateTime))
                AddColumn("receipt_date", GetType(DateTime))
                AddColumn("sender", GetType(String))
                AddColumn("contact_name", GetType(String))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("original_document_id", GetType(Guid))
                ' document_type is declared Short here and in the agreement and order tables, so
                ' document_enum values fit every one of them.
                AddColumn("document_type", GetType(Short))
                AddColumn("notes", GetType(String))
                AddColumn("author", GetType(Guid))
                AddColumn("has_pinned_file", GetType(Boolean))
                ' _mail_no is added through Columns.Add rather than AddColumn, so nothing
                ' AddColumn does applies to it, and it keeps the default of DBNull.
                Columns.Add("_mail_no", GetType(Long))
            End Sub

            Public Function NewMailOtherRow() As MailOtherRow
                ' Rows.Find searches only rows already in Rows, so a created row must be passed to
                ' AddMailOtherRow before FindBymail_id can return it.
                Return NewTypedRow()
            End Function

            Public Sub AddMailOtherRow(ByVal row As MailOtherRow)
                ' Rows.Add throws for a row already in a table and for a row that breaks the
                ' table's constraints, such as a repeated key value.
                Rows.Add(row)
            End Sub

            Public Function FindBymail_id(ByVal mail_id As Guid) As MailOtherRow
                ' Returns Nothing when no row holds this mail_id. Rows.Find throws if the table
                ' has no primary key.
                Return CType(Rows.Find(New Object() {mail_id}), MailOtherRow)
            End Function
        End Class

        ''' <summary>
        ''' MailAgreementRow and MailOrderRow derive from this class, so each property here reads by
        ''' column name from whichever table owns the row. That works because all three tables
        ''' declare these names with the same types.
        ''' </summary>
        Public Class MailOtherRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps construction inside the assembly; the derived agreement and order rows
            ''' chain to it with the builder their own table supplies.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Guid, DateTime, Short, Long and Boolean properties cannot hold DBNull, so for each
            ''' of them the Is…Null and Set…Null pair is the only way to see or store a null column.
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
            ''' Ismail_numberNull and stored by Setmail_numberNull, as for the value-typed columns.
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
            ''' send_date and receipt_date are separate DateTime columns, and nothing here orders
            ''' them, so each is stored as given.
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
            ''' <summary>
            ''' contact_name and contact_id are separate columns; setting one never changes the
            ''' other.
            ''' </summary>
            Public Property contact_name As String
                Get
                    Return GetValue(Of String)("contact_name")
                End Get
                Set(ByVal value As String)
                    SetValue("contact_name", value)
                End Set
            End Property
            Public Function Iscontact_nameNull() As Boolean
                Return IsNull("contact_name")
            End Function
            Public Sub Setcontact_nameNull()
                SetNull("contact_name")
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
            ''' Returns the raw Short. CType(row.document_type, document_enum) gives the member, so
            ''' a stored 3 yields agreement.
            ''' </summary>
            Public Property document_type As Short
                Get
                    Return GetValue(Of Short)("document_type")
                End Get
                Set(ByVal value As Short)
                    SetValue("document_type", value)
                End Set
            End Property
            ''' <summary>
            ''' A null document_type matches none of the document_enum members, so a row in that
            ''' state is neither an agreement, an order nor other.
            ''' </summary>
            Public Function Isdocument_typeNull() As Boolean
                Return IsNull("document_type")
            End Function
            ''' <summary>
            ''' Clearing the type leaves the row in the table; only the document_type column
            ''' changes.
            ''' </summary>
            Public Sub Setdocument_typeNull()
                SetNull("document_type")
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
            ''' has_pinned_file has no default, so on a new row it holds DBNull until it is set.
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
            ''' _mail_no is a Long made with Columns.Add. On a new row it holds DBNull, so
            ''' Is_mail_noNull reports True until a number is stored.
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
