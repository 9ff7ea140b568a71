' Presents the ViewDocuments query as a typed DataSet with one table built in code and read
' through typed properties. The table adds its columns with Columns.Add instead of AddColumn, so
' no column carries the database-column mark and the table has no primary key. There are no Find,
' NewRow or Add helpers. Each row property reads through TypedRow.GetValue: NULL text reads as "",
' while a NULL Guid, Integer, DateTime or Boolean throws StrongTypingException, since no column
' has a default. Each property has an IsXxxNull companion.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' The actions of a procedure with their documents as the action grid lists them (one row per
    ''' action and document): the action (a_*: name, priority, deadline, done, hidden, added by
    ''' the user), the debtor and procedure type, and the document (dd_*, template). Read-only.
    ''' Pattern: ManagerDS.vb.
    ''' </summary>
    Public Class ViewDocumentsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ViewDocumentsDS"
            Tables.Add(New ViewDocumentsDataTable())
        End Sub

        Public ReadOnly Property ViewDocuments As ViewDocumentsDataTable
            Get
                Return CType(Tables("ViewDocuments"), ViewDocumentsDataTable)
            End Get
        End Property

        Public Class ViewDocumentsDataTable
            Inherits TypedTable(Of ViewDocumentsRow)

            Public Sub New()
                ' The DataTable name and DbTableName are both ViewDocuments, the name the property
                ' above looks up.
                MyBase.New("ViewDocuments", "ViewDocuments")
                ' Without a primary key, Rows.Find on this table throws
                ' MissingPrimaryKeyException, and rows with equal values are all kept.
                Columns.Add("manager_id", GetType(Guid))
                Columns.Add("procedure_id", GetType(Guid))
                Columns.Add("deptor_id", GetType(Guid))
                Columns.Add("action_id", GetType(Guid))
                Columns.Add("a_name", GetType(String))
                Columns.Add("a_priority", GetType(Integer))
                ' a_deadline is text here, beside the DateTime a_deadline_date, while
                ' ViewMngProcActionDS has an Integer column of the same name, so values cannot be
                ' copied between the two sets unchanged.
                Columns.Add("a_deadline", GetType(String))
                Columns.Add("a_deadline_date", GetType(DateTime))
                Columns.Add("a_done", GetType(Boolean))
                Columns.Add("a_is_hided", GetType(Boolean))
                Columns.Add("a_custom", GetType(Boolean))
                Columns.Add("d_name", GetType(String))
                Columns.Add("p_shortname", GetType(String))
                ' dd_document_id and dd_document_custom are value types, so when they are NULL
                ' their reads throw unless Isdd_document_idNull or Isdd_document_customNull is
                ' checked first.
                Columns.Add("dd_document_id", GetType(Guid))
                Columns.Add("dd_document_custom", GetType(Boolean))
                Columns.Add("template", GetType(String))
                Columns.Add("dd_document_name", GetType(String))
                Columns.Add("g_groupname", GetType(String))
            End Sub
        End Class

        Public Class ViewDocumentsRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend limits direct construction to this assembly; NewRowFromBuilder still reaches
            ''' it by reflection because it binds NonPublic constructors.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property manager_id As Guid
                Get
                    ' A NULL here throws with a message naming the column and table, e.g. "The
                    ' value for column 'manager_id' in table 'ViewDocuments' is DBNull."
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    ' The boxed Guid is stored as given, and the change touches only the in-memory
                    ' row.
                    SetValue("manager_id", value)
                End Set
            End Property
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            Public Property procedure_id As Guid
                Get
                    Return GetValue(Of Guid)("procedure_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("procedure_id", value)
                End Set
            End Property
            Public Function Isprocedure_idNull() As Boolean
                Return IsNull("procedure_id")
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
            Public Property action_id As Guid
                Get
                    Return GetValue(Of Guid)("action_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("action_id", value)
                End Set
            End Property
            Public Function Isaction_idNull() As Boolean
                Return IsNull("action_id")
            End Function
            Public Property a_name As String
                Get
                    ' A NULL name reads as "", so Isa_nameNull is the only way to tell NULL apart
                    ' from an empty name.
                    Return GetValue(Of String)("a_name")
                End Get
                Set(ByVal value As String)
                    SetValue("a_name", value)
                End Set
            End Property
            Public Function Isa_nameNull() As Boolean
                Return IsNull("a_name")
            End Function
            Public Property a_priority As Integer
                Get
                    ' a_priority has no default, so a NULL priority throws here instead of reading
                    ' 0.
                    Return GetValue(Of Integer)("a_priority")
                End Get
                Set(ByVal value As Integer)
                    SetValue("a_priority", value)
                End Set
            End Property
            Public Function Isa_priorityNull() As Boolean
                Return IsNull("a_priority")
            End Function
            Public Property a_deadline As String
                Get
                    Return GetValue(Of String)("a_deadline")
                End Get
                Set(ByVal value As String)
                    SetValue("a_deadline", value)
                End Set
            End Property
            Public Function Isa_deadlineNull() As Boolean
                Return IsNull("a_deadline")
            End Function
            Public Property a_deadline_date As DateTime
                Get
                    ' Unlike the text a_deadline, which reads "" on NULL, this DateTime throws on
                    ' NULL, so test Isa_deadline_dateNull first.
                    Return GetValue(Of DateTime)("a_deadline_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("a_deadline_date", value)
                End Set
            End Property
            Public Function Isa_deadline_dateNull() As Boolean
                Return IsNull("a_deadline_date")
            End Function
            Public Property a_done As Boolean
                Get
                    ' The flags a_done, a_is_hided and a_custom have no default, so a NULL flag
                    ' throws rather than reading False.
                    Return GetValue(Of Boolean)("a_done")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("a_done", value)
                End Set
            End Property
            Public Function Isa_doneNull() As Boolean
                Return IsNull("a_done")
            End Function
            Public Property a_is_hided As Boolean
                Get
                    Return GetValue(Of Boolean)("a_is_hided")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("a_is_hided", value)
                End Set
            End Property
            Public Function Isa_is_hidedNull() As Boolean
                Return IsNull("a_is_hided")
            End Function
            Public Property a_custom As Boolean
                Get
                    Return GetValue(Of Boolean)("a_custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("a_custom", value)
                End Set
            End Property
            Public Function Isa_customNull() As Boolean
                Return IsNull("a_custom")
            End Function
            Public Property d_name As String
                Get
                    Return GetValue(Of String)("d_name")
                End Get
                Set(ByVal value As String)
                    SetValue("d_name", value)
                End Set
            End Property
            Public Function Isd_nameNull() As Boolean
                Return IsNull("d_name")
            End Function
            Public Property p_shortname As String
                Get
                    Return GetValue(Of String)("p_shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("p_shortname", value)
                End Set
            End Property
            Public Function Isp_shortnameNull() As Boolean
                Return IsNull("p_shortname")
            End Function
            Public Property dd_document_id As Guid
                Get
                    ' Call Isdd_document_idNull before this read whenever the row may carry no
                    ' document id.
                    Return GetValue(Of Guid)("dd_document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("dd_document_id", value)
                End Set
            End Property
            Public Function Isdd_document_idNull() As Boolean
                Return IsNull("dd_document_id")
            End Function
            Public Property dd_document_custom As Boolean
                Get
                    Return GetValue(Of Boolean)("dd_document_custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("dd_document_custom", value)
                End Set
            End Property
            Public Function Isdd_document_customNull() As Boolean
                Return IsNull("dd_document_custom")
            End Function
            Public Property template As String
                Get
                    ' A NULL template reads as "".
                    Return GetValue(Of String)("template")
                End Get
                Set(ByVal value As String)
                    SetValue("template", value)
                End Set
            End Property
            Public Function IstemplateNull() As Boolean
                Return IsNull("template")
            End Function
            Public Property dd_document_name As String
                Get
                    Return GetValue(Of String)("dd_document_name")
                End Get
                Set(ByVal value As String)
                    SetValue("dd_document_name", value)
                End Set
            End Property
            Public Function Isdd_document_nameNull() As Boolean
                Return IsNull("dd_document_name")
            End Function
            Public Property g_groupname As String
                Get
                    Return GetValue(Of String)("g_groupname")
                End Get
                Set(ByVal value As String)
                    SetValue("g_groupname", value)
                End Set
            End Property
            Public Function Isg_groupnameNull() As Boolean
                ' IsNull is True only for DBNull; a stored "" counts as not NULL even though
                ' GetValue returns "" in both cases.
                Return IsNull("g_groupname")
            End Function
        End Class

    End Class

End Namespace
