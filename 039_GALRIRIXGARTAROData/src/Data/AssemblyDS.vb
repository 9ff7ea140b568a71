' A meeting of a procedure (creditors, committee, workers, builders): its dates and flags in
' columns, everything else (agenda, participants, address) in the json column.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class AssemblyDS
        Inherits DataSet

        ''' <summary>
        ''' Each new dataset holds one table, added here. The Assembly property finds it again by
        ''' its name rather than through a stored field, so the name the table gets must stay
        ''' "Assembly" for that lookup to work.
        ''' </summary>
        Public Sub New()
            DataSetName = "AssemblyDS"
            Tables.Add(New AssemblyTable())
        End Sub

        ''' <summary>
        ''' The table is looked up by name on every call. The Tables indexer returns Nothing for an
        ''' unknown name, so this property returns Nothing if the table was removed. The cast throws
        ''' only if some other kind of table sits under that name.
        ''' </summary>
        Public ReadOnly Property Assembly As AssemblyTable
            Get
                Return CType(Tables("Assembly"), AssemblyTable)
            End Get
        End Property

        ''' <summary>
        ''' Holds one row per meeting. Each column is declared once in the constructor, and the
        ''' typed properties of AssemblyRow read and write those cells by the same column names.
        ''' </summary>
        Public Class AssemblyTable
            Inherits TypedTable(Of AssemblyRow)

            Public Sub New()
                MyBase.New("Assembly", "Assembly")
                ' assembly_id is the only column added with the extra True argument. It is the
                ' single Guid that FindByassembly_id passes to Rows.Find, so it acts as the row
                ' key.
                AddColumn("assembly_id", GetType(Guid), True)
                ' The other Guid columns, manproc_id and author, are plain values. No relation to
                ' another table is declared here, so nothing checks that those ids exist.
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("type", GetType(Integer))
                ' The meeting date and the doc and reg begin/end pairs are independent DateTime
                ' columns. Nothing in this table checks that a begin falls before its end or
                ' before assembly_date.
                AddColumn("assembly_date", GetType(DateTime))
                AddColumn("assembly_doc_begin", GetType(DateTime))
                AddColumn("assembly_doc_end", GetType(DateTime))
                AddColumn("assembly_reg_begin", GetType(DateTime))
                AddColumn("assembly_reg_end", GetType(DateTime))
                ' done, incomplete and inspection_address are separate Boolean columns. The table
                ' does not keep them consistent with one another, so done and incomplete can both
                ' be True.
                AddColumn("done", GetType(Boolean))
                AddColumn("incomplete", GetType(Boolean))
                AddColumn("inspection_address", GetType(Boolean))
                AddColumn("author", GetType(Guid))
                ' The date and the number of the Fedresurs message are separate columns that can
                ' each be null on their own. A number without a date is accepted.
                AddColumn("msgInFedresursDate", GetType(DateTime))
                AddColumn("msgInFedresursNumber", GetType(String))
                ' json is stored as plain text and this class never parses it, so malformed text
                ' is accepted here as readily as valid text.
                AddColumn("json", GetType(String))
                ' is_absentee is a flag column, and absentee_json is a second text column kept
                ' apart from json. Like json, it is not parsed here.
                AddColumn("is_absentee", GetType(Boolean))
                AddColumn("absentee_json", GetType(String))
            End Sub

            ''' <summary>
            ''' Create rows through this method so they carry this table's schema. Fill assembly_id
            ''' before AddAssemblyRow, because the table's constraints are checked when the row is
            ''' added.
            ''' </summary>
            Public Function NewAssemblyRow() As AssemblyRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table or if it breaks a constraint,
            ''' such as a second row with the same assembly_id.
            ''' </summary>
            Public Sub AddAssemblyRow(ByVal row As AssemblyRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Remove acts like Delete followed by AcceptChanges. The row leaves at once and
            ''' no pending deletion is left for a later update to send.
            ''' </summary>
            Public Sub RemoveAssemblyRow(ByVal row As AssemblyRow)
                Rows.Remove(row)
            End Sub

            ''' <summary>
            ''' Rows.Find searches the table's primary key and returns Nothing when no row has this
            ''' id. The CType passes that Nothing through, so callers must test the result before
            ''' using it.
            ''' </summary>
            Public Function FindByassembly_id(ByVal assembly_id As Guid) As AssemblyRow
                Return CType(Rows.Find(assembly_id), AssemblyRow)
            End Function
        End Class

        ''' <summary>
        ''' A single meeting row. Each column has a typed property and an IsXNull test, and most
        ''' also have a SetXNull. Test IsXNull first wherever a cell may be DBNull, since such a
        ''' cell has no Guid, DateTime or Boolean value to give.
        ''' </summary>
        Public Class AssemblyRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps code outside this assembly from calling the constructor. Rows are meant
            ''' to come from NewAssemblyRow, which supplies the DataRowBuilder that binds a row to
            ''' its table.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' This is the value FindByassembly_id looks up. Changing it on a row already in the
            ''' table re-keys the row, and reusing another row's id breaks the key's uniqueness.
            ''' </summary>
            Public Property assembly_id As Guid
                Get
                    Return GetValue(Of Guid)("assembly_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("assembly_id", value)
                End Set
            End Property
            Public Function Isassembly_idNull() As Boolean
                Return IsNull("assembly_id")
            End Function
            ''' <summary>
            ''' On an attached row the table refuses null here, because a primary key column does
            ''' not allow DBNull.
            ''' </summary>
            Public Sub Setassembly_idNull()
                SetNull("assembly_id")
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
            ''' The name is bracketed because Type is a Visual Basic keyword. The integer is stored
            ''' as given, with no range check.
            ''' </summary>
            Public Property [type] As Integer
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
            Public Property assembly_date As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_date", value)
                End Set
            End Property
            ''' <summary>
            ''' Use this before reading assembly_date, so that an unset date is not mistaken for a
            ''' real one.
            ''' </summary>
            Public Function Isassembly_dateNull() As Boolean
                Return IsNull("assembly_date")
            End Function
            Public Sub Setassembly_dateNull()
                SetNull("assembly_date")
            End Sub
            Public Property assembly_doc_begin As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_doc_begin")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_doc_begin", value)
                End Set
            End Property
            Public Function Isassembly_doc_beginNull() As Boolean
                Return IsNull("assembly_doc_begin")
            End Function
            Public Sub Setassembly_doc_beginNull()
                SetNull("assembly_doc_begin")
            End Sub
            Public Property assembly_doc_end As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_doc_end")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_doc_end", value)
                End Set
            End Property
            Public Function Isassembly_doc_endNull() As Boolean
                Return IsNull("assembly_doc_end")
            End Function
            Public Sub Setassembly_doc_endNull()
                SetNull("assembly_doc_end")
            End Sub
            Public Property assembly_reg_begin As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_reg_begin")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_reg_begin", value)
                End Set
            End Property
            Public Function Isassembly_reg_beginNull() As Boolean
                Return IsNull("assembly_reg_begin")
            End Function
            Public Sub Setassembly_reg_beginNull()
                SetNull("assembly_reg_begin")
            End Sub
            Public Property assembly_reg_end As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_reg_end")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_reg_end", value)
                End Set
            End Property
            Public Function Isassembly_reg_endNull() As Boolean
                Return IsNull("assembly_reg_end")
            End Function
            Public Sub Setassembly_reg_endNull()
                SetNull("assembly_reg_end")
            End Sub
            Public Property done As Boolean
                Get
                    Return GetValue(Of Boolean)("done")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("done", value)
                End Set
            End Property
            ''' <summary>
            ''' Null here is a third state next to True and False. Read done only after this returns
            ''' False.
            ''' </summary>
            Public Function IsdoneNull() As Boolean
                Return IsNull("done")
            End Function
            Public Sub SetdoneNull()
                SetNull("done")
            End Sub
            Public Property incomplete As Boolean
                Get
                    Return GetValue(Of Boolean)("incomplete")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("incomplete", value)
                End Set
            End Property
            Public Function IsincompleteNull() As Boolean
                Return IsNull("incomplete")
            End Function
            Public Sub SetincompleteNull()
                SetNull("incomplete")
            End Sub
            Public Property inspection_address As Boolean
                Get
                    Return GetValue(Of Boolean)("inspection_address")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("inspection_address", value)
                End Set
            End Property
            Public Function Isinspection_addressNull() As Boolean
                Return IsNull("inspection_address")
            End Function
            Public Sub Setinspection_addressNull()
                SetNull("inspection_address")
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
            Public Property msgInFedresursDate As DateTime
                Get
                    Return GetValue(Of DateTime)("msgInFedresursDate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("msgInFedresursDate", value)
                End Set
            End Property
            Public Function IsmsgInFedresursDateNull() As Boolean
                Return IsNull("msgInFedresursDate")
            End Function
            Public Sub SetmsgInFedresursDateNull()
                SetNull("msgInFedresursDate")
            End Sub
            Public Property msgInFedresursNumber As String
                Get
                    Return GetValue(Of String)("msgInFedresursNumber")
                End Get
                Set(ByVal value As String)
                    SetValue("msgInFedresursNumber", value)
                End Set
            End Property
            Public Function IsmsgInFedresursNumberNull() As Boolean
                Return IsNull("msgInFedresursNumber")
            End Function
            Public Sub SetmsgInFedresursNumberNull()
                SetNull("msgInFedresursNumber")
            End Sub
            ''' <summary>
            ''' The getter returns the raw text, which callers must deserialize themselves to reach
            ''' the agenda, the participants or the address.
            ''' </summary>
            Public Property json As String
                Get
                    Return GetValue(Of String)("json")
                End Get
                Set(ByVal value As String)
                    SetValue("json", value)
                End Set
            End Property
            Public Function IsjsonNull() As Boolean
                Return IsNull("json")
            End Function
            Public Sub SetjsonNull()
                SetNull("json")
            End Sub
            Public Property is_absentee As Boolean
                Get
                    Return GetValue(Of Boolean)("is_absentee")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_absentee", value)
                End Set
            End Property
            ''' <summary>
            ''' This test lets callers tell an unset absentee flag from False before they read
            ''' is_absentee.
            ''' </summary>
            Public Function Isis_absenteeNull() As Boolean
                Return IsNull("is_absentee")
            End Function
            Public Property absentee_json As String
                Get
                    Return GetValue(Of String)("absentee_json")
                End Get
                Set(ByVal value As String)
                    SetValue("absentee_json", value)
                End Set
            End Property
            ''' <summary>
            ''' Test this before reading absentee_json, so that an empty cell is not read as text.
            ''' </summary>
            Public Function Isabsentee_jsonNull() As Boolean
                Return IsNull("absentee_json")
            End Function
        End Class

    End Class

    Namespace AssemblyDSTableAdapters

        ''' <summary>Reads the meetings of the database into an AssemblyDS table.</summary>
        Public Class AssemblyTableAdapter

            ''' <summary>
            ''' Returns only the Assembly table of the dataset produced by AssemblyBO.GetAll. The
            ''' table keeps its DataSet reference, so the whole AssemblyDS stays reachable from the
            ''' result.
            ''' </summary>
            Public Function GetData() As AssemblyDS.AssemblyTable
                Return BO.AssemblyBO.GetAll().Assembly
            End Function

        End Class

    End Namespace

End Namespace
