' Holds one typed table keyed by the single Guid column appointment_id: the constructor registers
' it, the Appointments property fetches it by name, and FindByappointment_id looks a row up by
' that value. The other Guid columns, manproc_id, debtor_id, ref_id, author_id and assignee_id,
' are ordinary cells outside the key, so finding rows by them takes a scan or a filter rather than
' Find. Rows are created detached with NewAppointmentsRow, filled through properties that go
' through GetValue and SetValue, and then added with AddAppointmentsRow. Each setter passes only
' its own column name to SetValue, so fields that belong together must be set together by the
' caller.
Namespace GALRIRIX.GARTARO.Data

    ' The scheduler's appointments and tasks (Appointments). Pattern: ManagerDS.vb.
    Partial Public Class AppointmentDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "AppointmentDS"
            ' Registering the table here means the Appointments property only has to look it up.
            Tables.Add(New AppointmentsDataTable())
        End Sub

        Public ReadOnly Property Appointments As AppointmentsDataTable
            Get
                ' Lookup is by name on each call; with no table named Appointments present the
                ' collection returns Nothing, and so does this property.
                Return CType(Tables("Appointments"), AppointmentsDataTable)
            End Get
        End Property

        Public Class AppointmentsDataTable
            Inherits TypedTable(Of AppointmentsRow)

            Public Sub New()
                MyBase.New("Appointments", "Appointments")
                ' appointment_id alone gets the True flag, matching the single value
                ' FindByappointment_id passes to Rows.Find.
                AddColumn("appointment_id", GetType(Guid), True)
                ' manproc_id, debtor_id and ref_id are added without the flag and so play no part
                ' in FindByappointment_id.
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("debtor_id", GetType(Guid))
                AddColumn("ref_id", GetType(Guid))
                AddColumn("type", GetType(Integer))
                AddColumn("short_description", GetType(String))
                AddColumn("description", GetType(String))
                AddColumn("appointment_date", GetType(DateTime))
                AddColumn("appointment_end_date", GetType(DateTime))
                AddColumn("done", GetType(Boolean))
                AddColumn("is_unread", GetType(Boolean))
                AddColumn("updated_date", GetType(DateTime))
                AddColumn("google_event_id", GetType(String))
                AddColumn("send_to_google_calendar", GetType(Boolean))
                AddColumn("author_id", GetType(Guid))
                AddColumn("assignee_id", GetType(Guid))
                AddColumn("histories", GetType(String))
                AddColumn("task_status", GetType(Integer))
                ' address is the last column added, so ordinal access sees it after task_status.
                AddColumn("address", GetType(String))
            End Sub

            Public Function NewAppointmentsRow() As AppointmentsRow
                ' Returns a detached row with this table's columns; FindByappointment_id cannot
                ' see it until AddAppointmentsRow adds it.
                Return NewTypedRow()
            End Function

            Public Sub AddAppointmentsRow(ByVal row As AppointmentsRow)
                ' Rows.Add checks the table's constraints here, so a rejected row raises on this
                ' call, and a row made by another table is refused with an ArgumentException.
                Rows.Add(row)
            End Sub

            Public Function FindByappointment_id(ByVal appointment_id As Guid) As AppointmentsRow
                ' Returns Nothing when no row has this appointment_id, so callers must test the
                ' result.
                Return CType(Rows.Find(New Object() {appointment_id}), AppointmentsRow)
            End Function
        End Class

        Public Class AppointmentsRow
            Inherits TypedRow

            ''' <summary>
            ''' The DataRowBuilder can only come from a DataTable, so rows are made by the table
            ''' rather than by callers with New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property appointment_id As Guid
                Get
                    Return GetValue(Of Guid)("appointment_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("appointment_id", value)
                End Set
            End Property
            Public Function Isappointment_idNull() As Boolean
                Return IsNull("appointment_id")
            End Function
            Public Sub Setappointment_idNull()
                SetNull("appointment_id")
            End Sub
            ''' <summary>
            ''' manproc_id = Nothing passes the Guid default, not an empty cell; to leave the link
            ''' unset use Setmanproc_idNull, and read it only after Ismanproc_idNull returns False.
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
            ''' debtor_id follows the same null rule as manproc_id and is written by its own setter.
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
            ''' <summary>
            ''' ref_id has its own null state, so a row can carry it with either or both of the
            ''' other links empty.
            ''' </summary>
            Public Property ref_id As Guid
                Get
                    Return GetValue(Of Guid)("ref_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ref_id", value)
                End Set
            End Property
            Public Function Isref_idNull() As Boolean
                Return IsNull("ref_id")
            End Function
            Public Sub Setref_idNull()
                SetNull("ref_id")
            End Sub
            ''' <summary>
            ''' type is an Integer here: type = Nothing passes 0, and IstypeNull separates an empty
            ''' cell from 0.
            ''' </summary>
            Public Property type As Integer
                Get
                    Return GetValue(Of Integer)("type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type", value)
                End Set
            End Property
            Public Function IstypeNull() As Boolean
                Return IsNull("type")
            End Function
            Public Sub SettypeNull()
                SetNull("type")
            End Sub
            ''' <summary>
            ''' short_description and description are separate String cells, each written only by
            ''' its own setter.
            ''' </summary>
            Public Property short_description As String
                Get
                    Return GetValue(Of String)("short_description")
                End Get
                Set(ByVal value As String)
                    SetValue("short_description", value)
                End Set
            End Property
            Public Function Isshort_descriptionNull() As Boolean
                Return IsNull("short_description")
            End Function
            Public Sub Setshort_descriptionNull()
                SetNull("short_description")
            End Sub
            Public Property description As String
                Get
                    Return GetValue(Of String)("description")
                End Get
                Set(ByVal value As String)
                    SetValue("description", value)
                End Set
            End Property
            Public Function IsdescriptionNull() As Boolean
                Return IsNull("description")
            End Function
            Public Sub SetdescriptionNull()
                SetNull("description")
            End Sub
            ''' <summary>
            ''' appointment_date = Nothing passes DateTime.MinValue rather than emptying the cell;
            ''' Isappointment_dateNull is the check for an unset date.
            ''' </summary>
            Public Property appointment_date As DateTime
                Get
                    Return GetValue(Of DateTime)("appointment_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("appointment_date", value)
                End Set
            End Property
            Public Function Isappointment_dateNull() As Boolean
                Return IsNull("appointment_date")
            End Function
            Public Sub Setappointment_dateNull()
                SetNull("appointment_date")
            End Sub
            ''' <summary>
            ''' Stored independently of appointment_date; any ordering between the two is left to
            ''' the caller.
            ''' </summary>
            Public Property appointment_end_date As DateTime
                Get
                    Return GetValue(Of DateTime)("appointment_end_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("appointment_end_date", value)
                End Set
            End Property
            Public Function Isappointment_end_dateNull() As Boolean
                Return IsNull("appointment_end_date")
            End Function
            Public Sub Setappointment_end_dateNull()
                SetNull("appointment_end_date")
            End Sub
            ''' <summary>
            ''' done = Nothing passes False; IsdoneNull tells an empty cell from False.
            ''' </summary>
            Public Property done As Boolean
                Get
                    Return GetValue(Of Boolean)("done")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("done", value)
                End Set
            End Property
            Public Function IsdoneNull() As Boolean
                Return IsNull("done")
            End Function
            Public Sub SetdoneNull()
                SetNull("done")
            End Sub
            ''' <summary>
            ''' is_unread is its own Boolean cell; setting done passes nothing to this column.
            ''' </summary>
            Public Property is_unread As Boolean
                Get
                    Return GetValue(Of Boolean)("is_unread")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_unread", value)
                End Set
            End Property
            Public Function Isis_unreadNull() As Boolean
                Return IsNull("is_unread")
            End Function
            Public Sub Setis_unreadNull()
                SetNull("is_unread")
            End Sub
            ''' <summary>
            ''' updated_date is written only when this setter is called; no other setter in this
            ''' class passes it to SetValue.
            ''' </summary>
            Public Property updated_date As DateTime
                Get
                    Return GetValue(Of DateTime)("updated_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("updated_date", value)
                End Set
            End Property
            Public Function Isupdated_dateNull() As Boolean
                Return IsNull("updated_date")
            End Function
            Public Sub Setupdated_dateNull()
                SetNull("updated_date")
            End Sub
            ''' <summary>
            ''' google_event_id is plain String data; an empty cell is told apart through
            ''' Isgoogle_event_idNull.
            ''' </summary>
            Public Property google_event_id As String
                Get
                    Return GetValue(Of String)("google_event_id")
                End Get
                Set(ByVal value As String)
                    SetValue("google_event_id", value)
                End Set
            End Property
            Public Function Isgoogle_event_idNull() As Boolean
                Return IsNull("google_event_id")
            End Function
            Public Sub Setgoogle_event_idNull()
                SetNull("google_event_id")
            End Sub
            ''' <summary>
            ''' Setting send_to_google_calendar passes nothing to google_event_id; the two cells are
            ''' written separately.
            ''' </summary>
            Public Property send_to_google_calendar As Boolean
                Get
                    Return GetValue(Of Boolean)("send_to_google_calendar")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("send_to_google_calendar", value)
                End Set
            End Property
            Public Function Issend_to_google_calendarNull() As Boolean
                Return IsNull("send_to_google_calendar")
            End Function
            Public Sub Setsend_to_google_calendarNull()
                SetNull("send_to_google_calendar")
            End Sub
            ''' <summary>
            ''' author_id and assignee_id are separate Guid cells, so an appointment can carry one
            ''' and leave the other empty with its Set...Null method.
            ''' </summary>
            Public Property author_id As Guid
                Get
                    Return GetValue(Of Guid)("author_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("author_id", value)
                End Set
            End Property
            Public Function Isauthor_idNull() As Boolean
                Return IsNull("author_id")
            End Function
            Public Sub Setauthor_idNull()
                SetNull("author_id")
            End Sub
            Public Property assignee_id As Guid
                Get
                    Return GetValue(Of Guid)("assignee_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("assignee_id", value)
                End Set
            End Property
            Public Function Isassignee_idNull() As Boolean
                Return IsNull("assignee_id")
            End Function
            Public Sub Setassignee_idNull()
                SetNull("assignee_id")
            End Sub
            ''' <summary>
            ''' histories is one String cell; this class neither appends to it nor splits it.
            ''' </summary>
            Public Property histories As String
                Get
                    Return GetValue(Of String)("histories")
                End Get
                Set(ByVal value As String)
                    SetValue("histories", value)
                End Set
            End Property
            Public Function IshistoriesNull() As Boolean
                Return IsNull("histories")
            End Function
            Public Sub SethistoriesNull()
                SetNull("histories")
            End Sub
            ''' <summary>
            ''' task_status = Nothing passes 0, and it is kept apart from done; Istask_statusNull
            ''' marks the empty case.
            ''' </summary>
            Public Property task_status As Integer
                Get
                    Return GetValue(Of Integer)("task_status")
                End Get
                Set(ByVal value As Integer)
                    SetValue("task_status", value)
                End Set
            End Property
            Public Function Istask_statusNull() As Boolean
                Return IsNull("task_status")
            End Function
            Public Sub Settask_statusNull()
                SetNull("task_status")
            End Sub
        End Class

    End Class

End Namespace
