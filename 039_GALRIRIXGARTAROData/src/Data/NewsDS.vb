' Holds news items in a data set with one News table whose rows are keyed by news_id and carry a
' title, a text and a date. The NewsDS constructor adds the table, and the News property finds it
' again by name. NewsRow reads and writes each column by name through the TypedRow helpers.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The news of the program (News) that the messages point at. Pattern: ManagerDS.vb.</summary>
    Partial Public Class NewsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "NewsDS"
            Tables.Add(New NewsDataTable())
        End Sub

        Public ReadOnly Property News As NewsDataTable
            Get
                ' Returns Nothing if no table named News is in the set, so this name must match
                ' the one given to the table's base constructor.
                Return CType(Tables("News"), NewsDataTable)
            End Get
        End Property

        Public Class NewsDataTable
            Inherits TypedTable(Of NewsRow)

            Public Sub New()
                MyBase.New("News", "News")
                ' news_id is the only column added with True, the flag the key columns of the
                ' other tables here carry.
                AddColumn("news_id", GetType(Guid), True)
                AddColumn("title", GetType(String))
                AddColumn("text", GetType(String))
                AddColumn("news_date", GetType(DateTime))
            End Sub
        End Class

        Public Class NewsRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so rows are built by the table and not by code outside this assembly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property news_id As Guid
                Get
                    Return GetValue(Of Guid)("news_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("news_id", value)
                End Set
            End Property
            Public Property title As String
                Get
                    Return GetValue(Of String)("title")
                End Get
                Set(ByVal value As String)
                    SetValue("title", value)
                End Set
            End Property
            Public Function IstitleNull() As Boolean
                Return IsNull("title")
            End Function
            Public Property text As String
                Get
                    Return GetValue(Of String)("text")
                End Get
                Set(ByVal value As String)
                    SetValue("text", value)
                End Set
            End Property
            Public Function IstextNull() As Boolean
                Return IsNull("text")
            End Function
            Public Property news_date As DateTime
                Get
                    Return GetValue(Of DateTime)("news_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("news_date", value)
                End Set
            End Property
            ''' <summary>
            ''' news_date may be null, so check Isnews_dateNull before reading the DateTime
            ''' property, which cannot itself stand for a missing date.
            ''' </summary>
            Public Function Isnews_dateNull() As Boolean
                Return IsNull("news_date")
            End Function
        End Class

    End Class

End Namespace
