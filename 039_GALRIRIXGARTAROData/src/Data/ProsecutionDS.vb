' Keeps prosecution rows in one table keyed by an Integer prosecution_id, where the other data
' sets here key their rows by Guid. Each row links a manproc_id Guid with a control_person_id
' Integer. The constructor adds the table, NewProsecutionRow and AddProsecutionRow create and add
' rows, and FindByprosecution_id looks one up by its number.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ProsecutionDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ProsecutionDS"
            Tables.Add(New ProsecutionDataTable())
        End Sub

        Public ReadOnly Property Prosecution As ProsecutionDataTable
            Get
                ' Gives Nothing if no table named Prosecution is in the set.
                Return CType(Tables("Prosecution"), ProsecutionDataTable)
            End Get
        End Property

        Public Class ProsecutionDataTable
            Inherits TypedTable(Of ProsecutionRow)

            Public Sub New()
                MyBase.New("Prosecution", "Prosecution")
                ' prosecution_id, an Integer, is the only column added with True, and it is what
                ' FindByprosecution_id searches.
                AddColumn("prosecution_id", GetType(Integer), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("control_person_id", GetType(Integer))
            End Sub

            Public Function NewProsecutionRow() As ProsecutionRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add refuses a row already in this or another table. If prosecution_id repeats
            ''' an existing key, the add throws.
            ''' </summary>
            Public Sub AddProsecutionRow(ByVal row As ProsecutionRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has this number, so check the result before use.
            ''' </summary>
            Public Function FindByprosecution_id(ByVal prosecution_id As Integer) As ProsecutionRow
                Return CType(Rows.Find(prosecution_id), ProsecutionRow)
            End Function
        End Class

        Public Class ProsecutionRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so rows come from the table through NewProsecutionRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property prosecution_id As Integer
                Get
                    Return GetValue(Of Integer)("prosecution_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("prosecution_id", value)
                End Set
            End Property
            Public Function Isprosecution_idNull() As Boolean
                Return IsNull("prosecution_id")
            End Function
            Public Sub Setprosecution_idNull()
                SetNull("prosecution_id")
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
            ''' control_person_id is an Integer rather than a Guid and may be null, so check
            ''' Iscontrol_person_idNull before reading it.
            ''' </summary>
            Public Property control_person_id As Integer
                Get
                    Return GetValue(Of Integer)("control_person_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("control_person_id", value)
                End Set
            End Property
            Public Function Iscontrol_person_idNull() As Boolean
                Return IsNull("control_person_id")
            End Function
            Public Sub Setcontrol_person_idNull()
                SetNull("control_person_id")
            End Sub
        End Class

    End Class

End Namespace
