' Stores items as JSON text in one PersonalItem table, each row keyed by item_id and carrying a
' manproc_id and an author id. The constructor adds the table, NewPersonalItemRow makes a row, and
' AddPersonalItemRow puts it into Rows. The json property reads a null column as an empty string.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The citizen debtor's personal property, kept as JSON. Pattern: ManagerDS.vb.</summary>
    Partial Public Class PersonalItemDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "PersonalItemDS"
            Tables.Add(New PersonalItemDataTable())
        End Sub

        Public ReadOnly Property PersonalItem As PersonalItemDataTable
            Get
                Return CType(Tables("PersonalItem"), PersonalItemDataTable)
            End Get
        End Property

        Public Class PersonalItemDataTable
            Inherits TypedTable(Of PersonalItemRow)

            Public Sub New()
                MyBase.New("PersonalItem", "PersonalItem")
                ' item_id is the only column added with True, the flag that the other tables here
                ' give the id their Find methods search.
                AddColumn("item_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("json", GetType(String))
                AddColumn("author", GetType(Guid))
            End Sub

            Public Function NewPersonalItemRow() As PersonalItemRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add refuses a row that already belongs to this or another table, so pass a
            ''' fresh row from NewPersonalItemRow.
            ''' </summary>
            Public Sub AddPersonalItemRow(ByVal row As PersonalItemRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class PersonalItemRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property item_id As Guid
                Get
                    Return GetValue(Of Guid)("item_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("item_id", value)
                End Set
            End Property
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
            Public Property json As String
                Get
                    ' Checks IsjsonNull first, so a null column reads as String.Empty and callers
                    ' can parse or compare it without a DBNull case. As a result, an empty string
                    ' and a null read the same, and only IsjsonNull tells them apart.
                    Return If(IsjsonNull(), String.Empty, GetValue(Of String)("json"))
                End Get
                Set(ByVal value As String)
                    SetValue("json", value)
                End Set
            End Property
            Public Function IsjsonNull() As Boolean
                Return IsNull("json")
            End Function
            Public Property author As Guid
                Get
                    Return GetValue(Of Guid)("author")
                End Get
                Set(ByVal value As Guid)
                    SetValue("author", value)
                End Set
            End Property
            ''' <summary>
            ''' author is the only column in this row with both a null test and a Set...Null method,
            ''' so it is the one a caller can clear back to null here.
            ''' </summary>
            Public Function IsauthorNull() As Boolean
                Return IsNull("author")
            End Function
            Public Sub SetauthorNull()
                SetNull("author")
            End Sub
        End Class

    End Class

End Namespace
