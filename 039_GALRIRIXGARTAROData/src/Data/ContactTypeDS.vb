' Keeps contact types in a one-table DataSet whose rows carry a Guid type_id, a name and two
' Boolean flags, bank and tax. The DataSet's constructor creates the table and the ContactType
' property fetches it back by name. Rows are made with NewContactTypeRow, put in the table with
' AddContactTypeRow and found by type_id with FindBytype_id. Each column has a typed property, an
' Is...Null test and a Set...Null setter, all going through the row's GetValue, SetValue, IsNull
' and SetNull.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ContactTypeDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ContactTypeDS"
            Tables.Add(New ContactTypeDataTable())
        End Sub

        Public ReadOnly Property ContactType As ContactTypeDataTable
            Get
                ' The lookup is by name on every call, so this string must match the name the
                ' table's constructor passes to its base. A name that matches no table gives
                ' Nothing, which CType passes through.
                Return CType(Tables("ContactType"), ContactTypeDataTable)
            End Get
        End Property

        Public Class ContactTypeDataTable
            Inherits TypedTable(Of ContactTypeRow)

            Public Sub New()
                MyBase.New("ContactType", "ContactType")
                ' type_id is the only column added with True. FindBytype_id relies on Rows.Find,
                ' which searches the primary key and throws MissingPrimaryKeyException on a table
                ' that has none.
                AddColumn("type_id", GetType(Guid), True)
                AddColumn("name", GetType(String))
                AddColumn("bank", GetType(Boolean))
                AddColumn("tax", GetType(Boolean))
            End Sub

            Public Function NewContactTypeRow() As ContactTypeRow
                Return NewTypedRow()
            End Function

            Public Sub AddContactTypeRow(ByVal row As ContactTypeRow)
                Rows.Add(row)
            End Sub

            Public Function FindBytype_id(ByVal type_id As Guid) As ContactTypeRow
                ' Gives Nothing when no row holds this type_id.
                Return CType(Rows.Find(type_id), ContactTypeRow)
            End Function
        End Class

        Public Class ContactTypeRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property type_id As Guid
                Get
                    Return GetValue(Of Guid)("type_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("type_id", value)
                End Set
            End Property
            Public Function Istype_idNull() As Boolean
                Return IsNull("type_id")
            End Function
            Public Sub Settype_idNull()
                SetNull("type_id")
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
            Public Property bank As Boolean
                Get
                    Return GetValue(Of Boolean)("bank")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("bank", value)
                End Set
            End Property
            ''' <summary>
            ''' bank and tax are Booleans, so IsbankNull and IstaxNull are the only way to tell an
            ''' unset flag from False.
            ''' </summary>
            Public Function IsbankNull() As Boolean
                Return IsNull("bank")
            End Function
            Public Sub SetbankNull()
                SetNull("bank")
            End Sub
            Public Property tax As Boolean
                Get
                    Return GetValue(Of Boolean)("tax")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("tax", value)
                End Set
            End Property
            Public Function IstaxNull() As Boolean
                Return IsNull("tax")
            End Function
            Public Sub SettaxNull()
                SetNull("tax")
            End Sub
        End Class

    End Class

End Namespace
