' The messages shown to a user: reminders about meetings, tasks, news, each naming its object.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class MessagesDS
        Inherits DataSet

        ''' <summary>
        ''' Adds the one table at construction, so every MessagesDS starts with an empty Messages
        ''' table and the Messages property has something to find.
        ''' </summary>
        Public Sub New()
            DataSetName = "MessagesDS"
            Tables.Add(New MessagesDataTable())
        End Sub

        Public ReadOnly Property Messages As MessagesDataTable
            Get
                ' Looks the table up by name on each call and casts it; if no table named Messages
                ' is in the set, the indexer returns Nothing and so does this property.
                Return CType(Tables("Messages"), MessagesDataTable)
            End Get
        End Property

        Public Class MessagesDataTable
            Inherits TypedTable(Of MessagesRow)

            Public Sub New()
                MyBase.New("Messages", "Messages")
                ' message_id is the only column added with True, and it is the id that
                ' FindBymessage_id searches through Rows.Find, which works on the table's primary
                ' key.
                AddColumn("message_id", GetType(Guid), True)
                AddColumn("user_id", GetType(Guid))
                AddColumn("object_id", GetType(Guid))
                AddColumn("object_type", GetType(Integer))
                AddColumn("title", GetType(String))
                AddColumn("date_created", GetType(DateTime))
                AddColumn("is_readed", GetType(Boolean))
                AddColumn("reference_id", GetType(String))
            End Sub

            ''' <summary>
            ''' Gives a row with this table's columns. Fill it, then pass it to AddMessagesRow to
            ''' put it in Rows. FindBymessage_id can return it only after that.
            ''' </summary>
            Public Function NewMessagesRow() As MessagesRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add refuses a row that already belongs to this or another table, so pass only
            ''' rows made by NewMessagesRow and not yet added.
            ''' </summary>
            Public Sub AddMessagesRow(ByVal row As MessagesRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Remove takes the row out of the table at once rather than marking it deleted,
            ''' so no pending delete is left for a later update to send.
            ''' </summary>
            Public Sub RemoveMessagesRow(ByVal row As MessagesRow)
                Rows.Remove(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has that id, so callers must check the result before
            ''' using it.
            ''' </summary>
            Public Function FindBymessage_id(ByVal message_id As Guid) As MessagesRow
                Return CType(Rows.Find(message_id), MessagesRow)
            End Function
        End Class

        ''' <summary>
        ''' Each property reads and writes its column by name through GetValue and SetValue. Each
        ''' Is...Null and Set...Null pair lets callers test for a null or store one instead of a
        ''' value.
        ''' </summary>
        Public Class MessagesRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend and taking the ADO.NET DataRowBuilder, so rows come from the table through
            ''' NewMessagesRow rather than from a New call outside this assembly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property message_id As Guid
                Get
                    Return GetValue(Of Guid)("message_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("message_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Test this before reading message_id, since a Guid property has no null value of its
            ''' own to return.
            ''' </summary>
            Public Function Ismessage_idNull() As Boolean
                Return IsNull("message_id")
            End Function
            Public Sub Setmessage_idNull()
                SetNull("message_id")
            End Sub
            Public Property user_id As Guid
                Get
                    Return GetValue(Of Guid)("user_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("user_id", value)
                End Set
            End Property
            Public Function Isuser_idNull() As Boolean
                Return IsNull("user_id")
            End Function
            Public Sub Setuser_idNull()
                SetNull("user_id")
            End Sub
            Public Property object_id As Guid
                Get
                    Return GetValue(Of Guid)("object_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("object_id", value)
                End Set
            End Property
            Public Function Isobject_idNull() As Boolean
                Return IsNull("object_id")
            End Function
            Public Sub Setobject_idNull()
                SetNull("object_id")
            End Sub
            Public Property object_type As Integer
                Get
                    Return GetValue(Of Integer)("object_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("object_type", value)
                End Set
            End Property
            Public Function Isobject_typeNull() As Boolean
                Return IsNull("object_type")
            End Function
            Public Sub Setobject_typeNull()
                SetNull("object_type")
            End Sub
            ''' <summary>The ids the message points to besides object_id, joined by ";" (for a task: procedure, step and task).</summary>
            Public Property reference_id As String
                Get
                    Return GetValue(Of String)("reference_id")
                End Get
                Set(ByVal value As String)
                    SetValue("reference_id", value)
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
            Public Sub SettitleNull()
                SetNull("title")
            End Sub
            Public Property date_created As DateTime
                Get
                    Return GetValue(Of DateTime)("date_created")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_created", value)
                End Set
            End Property
            Public Function Isdate_createdNull() As Boolean
                Return IsNull("date_created")
            End Function
            Public Sub Setdate_createdNull()
                SetNull("date_created")
            End Sub
            ''' <summary>
            ''' is_readed may hold True, False or null. Isis_readedNull tells the unset case apart
            ''' from an unread message.
            ''' </summary>
            Public Property is_readed As Boolean
                Get
                    Return GetValue(Of Boolean)("is_readed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_readed", value)
                End Set
            End Property
            Public Function Isis_readedNull() As Boolean
                Return IsNull("is_readed")
            End Function
            Public Sub Setis_readedNull()
                SetNull("is_readed")
            End Sub
        End Class

    End Class

End Namespace
