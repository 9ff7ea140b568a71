' Holds one typed table keyed by the single Guid column analytics_query_id: the constructor
' registers it, the AnalyticsQuery property fetches it by name, and FindByanalytics_query_id looks
' a row up by that one value. Every column here is built through AddColumn, and each row property
' reads and writes its cell through GetValue and SetValue, with an Is...Null test beside it. Rows
' are created detached by NewAnalyticsQueryRow, filled, then added with AddAnalyticsQueryRow,
' after which the Find method can see them.
Namespace GALRIRIX.GARTARO.Data

    ' The requests a user sent to the analytics service and their cached results (AnalyticsQuery). Pattern: ManagerDS.vb.
    Partial Public Class AnalyticsQueryDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "AnalyticsQueryDS"
            Tables.Add(New AnalyticsQueryDataTable())
        End Sub

        Public ReadOnly Property AnalyticsQuery As AnalyticsQueryDataTable
            Get
                ' Resolves the table by name on each call; with no table named AnalyticsQuery
                ' present it returns Nothing.
                Return CType(Tables("AnalyticsQuery"), AnalyticsQueryDataTable)
            End Get
        End Property

        Public Class AnalyticsQueryDataTable
            Inherits TypedTable(Of AnalyticsQueryRow)

            Public Sub New()
                MyBase.New("AnalyticsQuery", "AnalyticsQuery")
                ' Only analytics_query_id carries the True flag, matching the single value
                ' FindByanalytics_query_id hands to Rows.Find.
                AddColumn("analytics_query_id", GetType(Guid), True)
                AddColumn("user_email", GetType(String))
                ' access and status are Integer cells: assigning Nothing through their properties
                ' passes 0, so IsaccessNull and IsstatusNull are what separate an empty cell from
                ' 0.
                AddColumn("access", GetType(Integer))
                ' type is a String here, unlike the Integer type column of the Appointments table,
                ' so its values are compared as text.
                AddColumn("type", GetType(String))
                AddColumn("name", GetType(String))
                AddColumn("inn", GetType(String))
                AddColumn("ogrn", GetType(String))
                AddColumn("status", GetType(Integer))
                ' date_start and date_complete are separate DateTime cells; each setter passes
                ' only its own column to SetValue, and neither is tied to status.
                AddColumn("date_start", GetType(DateTime))
                AddColumn("date_complete", GetType(DateTime))
                AddColumn("cache_file", GetType(String))
                AddColumn("query_json", GetType(String))
                ' Column positions follow the order of these calls, so code sits after query_json
                ' at the end even though its property is declared among the ogrn members.
                AddColumn("code", GetType(String))
            End Sub

            Public Function NewAnalyticsQueryRow() As AnalyticsQueryRow
                ' The row comes back detached from Rows, so FindByanalytics_query_id will not
                ' return it until AddAnalyticsQueryRow has run.
                Return NewTypedRow()
            End Function

            Public Sub AddAnalyticsQueryRow(ByVal row As AnalyticsQueryRow)
                ' Rows.Add is where the table's constraints are checked, so a failing row raises
                ' here and is not added.
                Rows.Add(row)
            End Sub

            Public Function FindByanalytics_query_id(ByVal analytics_query_id As Guid) As AnalyticsQueryRow
                ' Returns Nothing when no row carries this id, so callers must test the result
                ' before using it.
                Return CType(Rows.Find(New Object() {analytics_query_id}), AnalyticsQueryRow)
            End Function
        End Class

        Public Class AnalyticsQueryRow
            Inherits TypedRow

            ''' <summary>
            ''' Only a DataTable can supply the DataRowBuilder, so rows are made by the table rather
            ''' than by callers with New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property analytics_query_id As Guid
                Get
                    Return GetValue(Of Guid)("analytics_query_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("analytics_query_id", value)
                End Set
            End Property
            Public Function Isanalytics_query_idNull() As Boolean
                Return IsNull("analytics_query_id")
            End Function
            Public Sub Setanalytics_query_idNull()
                SetNull("analytics_query_id")
            End Sub
            ''' <summary>
            ''' user_email is plain String data; nothing in this class checks or normalises its
            ''' form.
            ''' </summary>
            Public Property user_email As String
                Get
                    Return GetValue(Of String)("user_email")
                End Get
                Set(ByVal value As String)
                    SetValue("user_email", value)
                End Set
            End Property
            Public Function Isuser_emailNull() As Boolean
                Return IsNull("user_email")
            End Function
            Public Sub Setuser_emailNull()
                SetNull("user_email")
            End Sub
            Public Property access As Integer
                Get
                    Return GetValue(Of Integer)("access")
                End Get
                Set(ByVal value As Integer)
                    SetValue("access", value)
                End Set
            End Property
            Public Function IsaccessNull() As Boolean
                Return IsNull("access")
            End Function
            Public Sub SetaccessNull()
                SetNull("access")
            End Sub
            Public Property type As String
                Get
                    Return GetValue(Of String)("type")
                End Get
                Set(ByVal value As String)
                    SetValue("type", value)
                End Set
            End Property
            Public Function IstypeNull() As Boolean
                Return IsNull("type")
            End Function
            Public Sub SettypeNull()
                SetNull("type")
            End Sub
            Public Property name As String
                Get
                    Return GetValue(Of String)("name")
                End Get
                Set(ByVal value As String)
                    SetValue("name", value)
                End Set
            End Property
            Public Function IsnameNull() As Boolean
                Return IsNull("name")
            End Function
            Public Sub SetnameNull()
                SetNull("name")
            End Sub
            ''' <summary>
            ''' inn and ogrn are independent String cells, each written only by its own setter.
            ''' </summary>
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
            Public Sub SetinnNull()
                SetNull("inn")
            End Sub
            Public Property ogrn As String
                Get
                    Return GetValue(Of String)("ogrn")
                End Get
                Set(ByVal value As String)
                    SetValue("ogrn", value)
                End Set
            End Property
            Public Function IsogrnNull() As Boolean
                Return IsNull("ogrn")
            End Function
            ''' <summary>The request's code at the analytics service (its result is asked for by it).</summary>
            Public Property code As String
                Get
                    Return GetValue(Of String)("code")
                End Get
                Set(ByVal value As String)
                    SetValue("code", value)
                End Set
            End Property
            ''' <summary>
            ''' Check IscodeNull before reading code, since an empty cell means no code has been
            ''' stored for the request.
            ''' </summary>
            Public Function IscodeNull() As Boolean
                Return IsNull("code")
            End Function
            Public Sub SetogrnNull()
                SetNull("ogrn")
            End Sub
            Public Property status As Integer
                Get
                    Return GetValue(Of Integer)("status")
                End Get
                Set(ByVal value As Integer)
                    SetValue("status", value)
                End Set
            End Property
            Public Function IsstatusNull() As Boolean
                Return IsNull("status")
            End Function
            Public Sub SetstatusNull()
                SetNull("status")
            End Sub
            ''' <summary>
            ''' date_start = Nothing passes DateTime.MinValue instead of emptying the cell; only
            ''' Setdate_startNull empties it, and Isdate_startNull detects that.
            ''' </summary>
            Public Property date_start As DateTime
                Get
                    Return GetValue(Of DateTime)("date_start")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_start", value)
                End Set
            End Property
            Public Function Isdate_startNull() As Boolean
                Return IsNull("date_start")
            End Function
            Public Sub Setdate_startNull()
                SetNull("date_start")
            End Sub
            ''' <summary>
            ''' Same rule as date_start: check Isdate_completeNull before treating the value as a
            ''' real time.
            ''' </summary>
            Public Property date_complete As DateTime
                Get
                    Return GetValue(Of DateTime)("date_complete")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_complete", value)
                End Set
            End Property
            Public Function Isdate_completeNull() As Boolean
                Return IsNull("date_complete")
            End Function
            Public Sub Setdate_completeNull()
                SetNull("date_complete")
            End Sub
            ''' <summary>
            ''' cache_file holds only a String; this class does no file access with it.
            ''' </summary>
            Public Property cache_file As String
                Get
                    Return GetValue(Of String)("cache_file")
                End Get
                Set(ByVal value As String)
                    SetValue("cache_file", value)
                End Set
            End Property
            Public Function Iscache_fileNull() As Boolean
                Return IsNull("cache_file")
            End Function
            Public Sub Setcache_fileNull()
                SetNull("cache_file")
            End Sub
            ''' <summary>
            ''' query_json is kept as raw text; nothing here parses or validates it as JSON.
            ''' </summary>
            Public Property query_json As String
                Get
                    Return GetValue(Of String)("query_json")
                End Get
                Set(ByVal value As String)
                    SetValue("query_json", value)
                End Set
            End Property
            Public Function Isquery_jsonNull() As Boolean
                Return IsNull("query_json")
            End Function
            Public Sub Setquery_jsonNull()
                SetNull("query_json")
            End Sub
        End Class

    End Class

End Namespace
