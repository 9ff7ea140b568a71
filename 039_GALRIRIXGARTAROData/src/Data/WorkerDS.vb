' Defines a DataSet with one typed table of 18 columns. Its rows are keyed by a worker_id Guid and
' carry further Guid columns (deptor_id, contact_id, author), Boolean flags, DateTime values and
' text fields. The data set constructor builds and registers the table, and the Worker property
' finds it again by a name string that must match the one the table gives its base constructor.
' Callers get a row from NewWorkerRow, set columns through the typed properties, and put it into
' Rows with AddWorkerRow, where FindByworker_id searches. Each column has a getter and setter, an
' Is...Null test and a Set...Null call, so a null cell is handled explicitly.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class WorkerDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "WorkerDS"
            ' The table must be registered at construction because the Worker property only looks
            ' it up by name and never creates it.
            Tables.Add(New WorkerDataTable())
        End Sub

        Public ReadOnly Property Worker As WorkerDataTable
            Get
                ' The indexer returns Nothing when no table is named "Worker", and CType passes
                ' that Nothing on. A table of another class under that name raises
                ' InvalidCastException.
                Return CType(Tables("Worker"), WorkerDataTable)
            End Get
        End Property

        Public Class WorkerDataTable
            Inherits TypedTable(Of WorkerRow)

            ''' <summary>
            ''' Column order here sets each column's ordinal. The True argument is given only to
            ''' worker_id, the column FindByworker_id searches, and Rows.Find works only when the
            ''' table has a primary key, so the lookup depends on that setup.
            ''' </summary>
            Public Sub New()
                MyBase.New("Worker", "Worker")
                AddColumn("worker_id", GetType(Guid), True)
                AddColumn("deptor_id", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("fired", GetType(Boolean))
                AddColumn("date_fired", GetType(DateTime))
                AddColumn("author", GetType(Guid))
                ' The three name columns go straight into the column collection instead of through
                ' AddColumn, so anything AddColumn does to its columns is not applied to them.
                ' Columns.Add with a name and a type gives a column that allows DBNull.
                Columns.Add("firstname", GetType(String))
                Columns.Add("lastname", GetType(String))
                Columns.Add("middlename", GetType(String))
                ' snils through date_notification go back through AddColumn. When adding or moving
                ' fields, keep each column's choice between the helper and Columns.Add, because
                ' the two paths may not set a column up the same way.
                AddColumn("snils", GetType(String))
                AddColumn("position", GetType(String))
                AddColumn("sex", GetType(Boolean))
                AddColumn("order_date", GetType(DateTime))
                AddColumn("date_notification", GetType(DateTime))
                ' The address group of post_index, region1, city and a_address uses plain
                ' Columns.Add, like the name group above.
                Columns.Add("post_index", GetType(String))
                Columns.Add("region1", GetType(String))
                Columns.Add("city", GetType(String))
                Columns.Add("a_address", GetType(String))
            End Sub

            Public Function NewWorkerRow() As WorkerRow
                Return NewTypedRow()
            End Function

            Public Sub AddWorkerRow(ByVal row As WorkerRow)
                ' DataRowCollection.Add raises ArgumentException for a row that already belongs to
                ' this or another table. It raises ConstraintException when the row breaks a
                ' constraint such as a unique key.
                Rows.Add(row)
            End Sub

            Public Function FindByworker_id(ByVal worker_id As Guid) As WorkerRow
                ' Returns Nothing when no row holds the given worker_id. Rows.Find raises
                ' MissingPrimaryKeyException if the table has no primary key.
                Return CType(Rows.Find(worker_id), WorkerRow)
            End Function
        End Class

        Public Class WorkerRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps construction inside this assembly. DataTable builds rows through a
            ''' DataRowBuilder, so outside code creates rows with NewWorkerRow instead of New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Every accessor below reads and writes by the column's name string, so each string
            ''' must equal the name used in the table constructor. Renaming a column means changing
            ''' both places.
            ''' </summary>
            Public Property worker_id As Guid
                Get
                    Return GetValue(Of Guid)("worker_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("worker_id", value)
                End Set
            End Property
            ''' <summary>
            ''' A Guid cannot hold a null, so test Isworker_idNull before relying on the getter, and
            ''' use Setworker_idNull, not an assignment, to clear the cell.
            ''' </summary>
            Public Function Isworker_idNull() As Boolean
                Return IsNull("worker_id")
            End Function
            Public Sub Setworker_idNull()
                SetNull("worker_id")
            End Sub
            Public Property deptor_id As Guid
                Get
                    Return GetValue(Of Guid)("deptor_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("deptor_id", value)
                End Set
            End Property
            ''' <summary>
            ''' deptor_id, contact_id and author are Guid columns as well, so each is cleared only
            ''' through its own Set...Null call.
            ''' </summary>
            Public Function Isdeptor_idNull() As Boolean
                Return IsNull("deptor_id")
            End Function
            Public Sub Setdeptor_idNull()
                SetNull("deptor_id")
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
            ''' <summary>
            ''' Assigning Nothing to a Boolean property passes False, not a null. To leave the cell
            ''' null, call SetfiredNull.
            ''' </summary>
            Public Property fired As Boolean
                Get
                    Return GetValue(Of Boolean)("fired")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("fired", value)
                End Set
            End Property
            Public Function IsfiredNull() As Boolean
                Return IsNull("fired")
            End Function
            Public Sub SetfiredNull()
                SetNull("fired")
            End Sub
            ''' <summary>
            ''' date_fired is a separate column from fired, and nothing here ties the two together,
            ''' so setting one leaves the other unchanged.
            ''' </summary>
            Public Property date_fired As DateTime
                Get
                    Return GetValue(Of DateTime)("date_fired")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_fired", value)
                End Set
            End Property
            ''' <summary>
            ''' Nothing assigned to a DateTime property becomes DateTime.MinValue rather than a
            ''' null, so test with Isdate_firedNull and clear with Setdate_firedNull.
            ''' </summary>
            Public Function Isdate_firedNull() As Boolean
                Return IsNull("date_fired")
            End Function
            Public Sub Setdate_firedNull()
                SetNull("date_fired")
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
            ''' A null cell and a stored empty string are different cell states. IsfirstnameNull
            ''' tells them apart, and the same holds for every String column below.
            ''' </summary>
            Public Property firstname As String
                Get
                    Return GetValue(Of String)("firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("firstname", value)
                End Set
            End Property
            Public Function IsfirstnameNull() As Boolean
                Return IsNull("firstname")
            End Function
            Public Sub SetfirstnameNull()
                SetNull("firstname")
            End Sub
            Public Property lastname As String
                Get
                    Return GetValue(Of String)("lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("lastname", value)
                End Set
            End Property
            Public Function IslastnameNull() As Boolean
                Return IsNull("lastname")
            End Function
            Public Sub SetlastnameNull()
                SetNull("lastname")
            End Sub
            Public Property middlename As String
                Get
                    Return GetValue(Of String)("middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("middlename", value)
                End Set
            End Property
            Public Function IsmiddlenameNull() As Boolean
                Return IsNull("middlename")
            End Function
            Public Sub SetmiddlenameNull()
                SetNull("middlename")
            End Sub
            Public Property snils As String
                Get
                    Return GetValue(Of String)("snils")
                End Get
                Set(ByVal value As String)
                    SetValue("snils", value)
                End Set
            End Property
            Public Function IssnilsNull() As Boolean
                Return IsNull("snils")
            End Function
            Public Sub SetsnilsNull()
                SetNull("snils")
            End Sub
            Public Property position As String
                Get
                    Return GetValue(Of String)("position")
                End Get
                Set(ByVal value As String)
                    SetValue("position", value)
                End Set
            End Property
            Public Function IspositionNull() As Boolean
                Return IsNull("position")
            End Function
            Public Sub SetpositionNull()
                SetNull("position")
            End Sub
            ''' <summary>
            ''' sex is a Boolean column, so it has two values plus the null state that IssexNull
            ''' reports. Of the members here, only SetsexNull reaches that third state, because
            ''' assigning Nothing stores False.
            ''' </summary>
            Public Property sex As Boolean
                Get
                    Return GetValue(Of Boolean)("sex")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("sex", value)
                End Set
            End Property
            Public Function IssexNull() As Boolean
                Return IsNull("sex")
            End Function
            Public Sub SetsexNull()
                SetNull("sex")
            End Sub
            ''' <summary>
            ''' order_date and date_notification are independent DateTime columns. No order between
            ''' them, or against date_fired, is enforced in these accessors.
            ''' </summary>
            Public Property order_date As DateTime
                Get
                    Return GetValue(Of DateTime)("order_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("order_date", value)
                End Set
            End Property
            Public Function Isorder_dateNull() As Boolean
                Return IsNull("order_date")
            End Function
            Public Sub Setorder_dateNull()
                SetNull("order_date")
            End Sub
            Public Property date_notification As DateTime
                Get
                    Return GetValue(Of DateTime)("date_notification")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_notification", value)
                End Set
            End Property
            Public Function Isdate_notificationNull() As Boolean
                Return IsNull("date_notification")
            End Function
            Public Sub Setdate_notificationNull()
                SetNull("date_notification")
            End Sub
            ''' <summary>
            ''' post_index is a String column, so no numeric range or format is checked in these
            ''' accessors.
            ''' </summary>
            Public Property post_index As String
                Get
                    Return GetValue(Of String)("post_index")
                End Get
                Set(ByVal value As String)
                    SetValue("post_index", value)
                End Set
            End Property
            Public Function Ispost_indexNull() As Boolean
                Return IsNull("post_index")
            End Function
            Public Sub Setpost_indexNull()
                SetNull("post_index")
            End Sub
            Public Property region1 As String
                Get
                    Return GetValue(Of String)("region1")
                End Get
                Set(ByVal value As String)
                    SetValue("region1", value)
                End Set
            End Property
            Public Function Isregion1Null() As Boolean
                Return IsNull("region1")
            End Function
            Public Sub Setregion1Null()
                SetNull("region1")
            End Sub
            Public Property city As String
                Get
                    Return GetValue(Of String)("city")
                End Get
                Set(ByVal value As String)
                    SetValue("city", value)
                End Set
            End Property
            Public Function IscityNull() As Boolean
                Return IsNull("city")
            End Function
            Public Sub SetcityNull()
                SetNull("city")
            End Sub
            ''' <summary>
            ''' a_address closes the address group. Seta_addressNull clears only this cell and
            ''' leaves post_index, region1 and city as they were.
            ''' </summary>
            Public Property a_address As String
                Get
                    Return GetValue(Of String)("a_address")
                End Get
                Set(ByVal value As String)
                    SetValue("a_address", value)
                End Set
            End Property
            Public Function Isa_addressNull() As Boolean
                Return IsNull("a_address")
            End Function
            Public Sub Seta_addressNull()
                SetNull("a_address")
            End Sub
        End Class

    End Class

End Namespace
