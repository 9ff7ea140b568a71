' Holds mail registries in an in-memory typed DataSet with one table, where each row is keyed by
' registry_id and carries number, name, send date, post office, envelope, payment and notification
' types, a count and postal batch data. MailRegistryDS creates the table in its constructor and
' exposes it by name. MailRegistryDataTable declares the columns and creates, adds and finds rows.
' MailRegistryRow offers typed properties with null helpers over the columns. A row from
' NewMailRegistryRow becomes visible to FindByregistry_id only after AddMailRegistryRow.
Namespace GALRIRIX.GARTARO.Data

    ' The registries of outgoing letters handed to the post (MailRegistry). Pattern: ManagerDS.vb.
    Partial Public Class MailRegistryDS
        Inherits DataSet

        ''' <summary>
        ''' Creates the set with its single table already added, so MailRegistry can be read at
        ''' once.
        ''' </summary>
        Public Sub New()
            ' DataSetName serves as the root element name in XML written or read by the set.
            DataSetName = "MailRegistryDS"
            Tables.Add(New MailRegistryDataTable())
        End Sub

        ''' <summary>
        ''' Finds the table by name on each call and returns Nothing if no table named MailRegistry
        ''' is present. The cast holds because the constructor adds a MailRegistryDataTable under
        ''' that name.
        ''' </summary>
        Public ReadOnly Property MailRegistry As MailRegistryDataTable
            Get
                Return CType(Tables("MailRegistry"), MailRegistryDataTable)
            End Get
        End Property

        Public Class MailRegistryDataTable
            Inherits TypedTable(Of MailRegistryRow)

            ''' <summary>
            ''' registry_id is the only column given True as the third argument. FindByregistry_id
            ''' relies on the table's primary key being that single column.
            ''' </summary>
            Public Sub New()
                ' The names given to the base must stay MailRegistry, since the MailRegistry
                ' property looks the table up by that string.
                MyBase.New("MailRegistry", "MailRegistry")
                AddColumn("registry_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("registry_number", GetType(String))
                AddColumn("registry_name", GetType(String))
                AddColumn("send_date", GetType(DateTime))
                AddColumn("postoffice_code", GetType(String))
                AddColumn("postoffice_address", GetType(String))
                AddColumn("type_envelope", GetType(String))
                AddColumn("type_payment", GetType(String))
                AddColumn("type_notification", GetType(String))
                ' no_return is an Integer, not a Boolean, and the table places no range on it.
                AddColumn("no_return", GetType(Integer))
                AddColumn("notes", GetType(String))
                ' mail_count is declared as an Integer column with no default.
                AddColumn("mail_count", GetType(Integer))
                AddColumn("transaction_id", GetType(Guid))
                AddColumn("russian_post_id", GetType(String))
                ' Unlike the amount columns in MailOutDS, this batch amount gets no zero default,
                ' so it starts empty on new rows.
                AddColumn("russian_post_batch_amount", GetType(Decimal))
                AddColumn("russian_post_batch_name", GetType(String))
                ' Added directly to Columns as a plain DataColumn with no default, so it is DBNull
                ' on every new row.
                Columns.Add("_mail_no", GetType(Long))
            End Sub

            ''' <summary>
            ''' Returns a row shaped to this table. FindByregistry_id only sees it once it has been
            ''' passed to AddMailRegistryRow.
            ''' </summary>
            Public Function NewMailRegistryRow() As MailRegistryRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add raises an exception if the row already belongs to a table or breaks a
            ''' constraint such as a repeated key.
            ''' </summary>
            Public Sub AddMailRegistryRow(ByVal row As MailRegistryRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find returns Nothing when no row has this registry_id, so test the result
            ''' before use. It raises an exception if the table has no primary key.
            ''' </summary>
            Public Function FindByregistry_id(ByVal registry_id As Guid) As MailRegistryRow
                Return CType(Rows.Find(New Object() {registry_id}), MailRegistryRow)
            End Function
        End Class

        ''' <summary>
        ''' Typed view of one registry row. Properties read and write columns by name through
        ''' TypedRow, each paired with an Is...Null test and a Set...Null clear.
        ''' </summary>
        Public Class MailRegistryRow
            Inherits TypedRow

            ''' <summary>
            ''' Declared Friend, so outside code obtains rows through NewMailRegistryRow rather than
            ''' constructing them.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' A Guid cannot express an empty column, so use Isregistry_idNull when the key may be
            ''' unset. FindByregistry_id matches on this value.
            ''' </summary>
            Public Property registry_id As Guid
                Get
                    Return GetValue(Of Guid)("registry_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("registry_id", value)
                End Set
            End Property
            Public Function Isregistry_idNull() As Boolean
                Return IsNull("registry_id")
            End Function
            Public Sub Setregistry_idNull()
                SetNull("registry_id")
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
            ''' Isregistry_numberNull separates an empty column from stored text, including an empty
            ''' string.
            ''' </summary>
            Public Property registry_number As String
                Get
                    Return GetValue(Of String)("registry_number")
                End Get
                Set(ByVal value As String)
                    SetValue("registry_number", value)
                End Set
            End Property
            Public Function Isregistry_numberNull() As Boolean
                Return IsNull("registry_number")
            End Function
            Public Sub Setregistry_numberNull()
                SetNull("registry_number")
            End Sub
            Public Property registry_name As String
                Get
                    Return GetValue(Of String)("registry_name")
                End Get
                Set(ByVal value As String)
                    SetValue("registry_name", value)
                End Set
            End Property
            Public Function Isregistry_nameNull() As Boolean
                Return IsNull("registry_name")
            End Function
            Public Sub Setregistry_nameNull()
                SetNull("registry_name")
            End Sub
            ''' <summary>
            ''' DateTime has no empty value, so an unset send date is detected through
            ''' Issend_dateNull.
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
            Public Property postoffice_code As String
                Get
                    Return GetValue(Of String)("postoffice_code")
                End Get
                Set(ByVal value As String)
                    SetValue("postoffice_code", value)
                End Set
            End Property
            Public Function Ispostoffice_codeNull() As Boolean
                Return IsNull("postoffice_code")
            End Function
            Public Sub Setpostoffice_codeNull()
                SetNull("postoffice_code")
            End Sub
            Public Property postoffice_address As String
                Get
                    Return GetValue(Of String)("postoffice_address")
                End Get
                Set(ByVal value As String)
                    SetValue("postoffice_address", value)
                End Set
            End Property
            Public Function Ispostoffice_addressNull() As Boolean
                Return IsNull("postoffice_address")
            End Function
            Public Sub Setpostoffice_addressNull()
                SetNull("postoffice_address")
            End Sub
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
            Public Property type_payment As String
                Get
                    Return GetValue(Of String)("type_payment")
                End Get
                Set(ByVal value As String)
                    SetValue("type_payment", value)
                End Set
            End Property
            Public Function Istype_paymentNull() As Boolean
                Return IsNull("type_payment")
            End Function
            Public Sub Settype_paymentNull()
                SetNull("type_payment")
            End Sub
            Public Property type_notification As String
                Get
                    Return GetValue(Of String)("type_notification")
                End Get
                Set(ByVal value As String)
                    SetValue("type_notification", value)
                End Set
            End Property
            Public Function Istype_notificationNull() As Boolean
                Return IsNull("type_notification")
            End Function
            Public Sub Settype_notificationNull()
                SetNull("type_notification")
            End Sub
            ''' <summary>
            ''' Returned as an Integer with no default. Check Isno_returnNull before reading on rows
            ''' where it may never have been set.
            ''' </summary>
            Public Property no_return As Integer
                Get
                    Return GetValue(Of Integer)("no_return")
                End Get
                Set(ByVal value As Integer)
                    SetValue("no_return", value)
                End Set
            End Property
            Public Function Isno_returnNull() As Boolean
                Return IsNull("no_return")
            End Function
            Public Sub Setno_returnNull()
                SetNull("no_return")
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
            ''' Starts empty because the column has no default. Check
            ''' Isrussian_post_batch_amountNull before reading it as a Decimal.
            ''' </summary>
            Public Property russian_post_batch_amount As Decimal
                Get
                    Return GetValue(Of Decimal)("russian_post_batch_amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("russian_post_batch_amount", value)
                End Set
            End Property
            Public Function Isrussian_post_batch_amountNull() As Boolean
                Return IsNull("russian_post_batch_amount")
            End Function
            Public Sub Setrussian_post_batch_amountNull()
                SetNull("russian_post_batch_amount")
            End Sub
            Public Property russian_post_batch_name As String
                Get
                    Return GetValue(Of String)("russian_post_batch_name")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_batch_name", value)
                End Set
            End Property
            Public Function Isrussian_post_batch_nameNull() As Boolean
                Return IsNull("russian_post_batch_name")
            End Function
            Public Sub Setrussian_post_batch_nameNull()
                SetNull("russian_post_batch_name")
            End Sub
            ''' <summary>
            ''' Shares its name and Long type with the _mail_no column in MailOutDS, but the two
            ''' tables are not linked by any relation.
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
