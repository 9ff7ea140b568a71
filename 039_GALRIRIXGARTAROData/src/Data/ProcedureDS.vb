' Holds procedures in one table keyed by procedure_id, each with a parent_id, a name, a short
' name, a readable name, a manager title, padezh forms of the name and title, and a custom flag.
' The constructor adds the table, and the Procedure property finds it by the name Procedure. The
' table also passes the second string ProcedureList to its base constructor. NewProcedureRow,
' AddProcedureRow and FindByprocedure_id create, add and look up rows, and ProcedureRow reads each
' column by name, with id as a read-only alias for procedure_id.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ProcedureDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ProcedureDS"
            Tables.Add(New ProcedureDataTable())
        End Sub

        Public ReadOnly Property Procedure As ProcedureDataTable
            Get
                ' Looks up the name Procedure, the first of the two strings the table passes to
                ' its base constructor. If no table by that name is in the set, the indexer gives
                ' Nothing and so does this property.
                Return CType(Tables("Procedure"), ProcedureDataTable)
            End Get
        End Property

        Public Class ProcedureDataTable
            Inherits TypedTable(Of ProcedureRow)

            Public Sub New()
                MyBase.New("Procedure", "ProcedureList")
                ' procedure_id is the only column added with True, and it is what
                ' FindByprocedure_id searches through Rows.Find.
                AddColumn("procedure_id", GetType(Guid), True)
                AddColumn("parent_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("shortname", GetType(String))
                AddColumn("readablename", GetType(String))
                AddColumn("managertitle", GetType(String))
                AddColumn("padezh_name", GetType(String))
                AddColumn("padezh_managertitle", GetType(String))
                ' AddColumn returns the column, so its DefaultValue is set here. A new row holds
                ' False in custom until a caller sets it, so reading custom on a fresh row gives
                ' False rather than a null.
                AddColumn("custom", GetType(Boolean)).DefaultValue = False
            End Sub

            ''' <summary>
            ''' Gives a row with this table's columns, custom already False. Fill it and pass it to
            ''' AddProcedureRow, after which FindByprocedure_id can return it.
            ''' </summary>
            Public Function NewProcedureRow() As ProcedureRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add refuses a row that already belongs to this or another table.
            ''' </summary>
            Public Sub AddProcedureRow(ByVal row As ProcedureRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has this procedure_id, so check the result before use.
            ''' </summary>
            Public Function FindByprocedure_id(ByVal procedure_id As Guid) As ProcedureRow
                Return CType(Rows.Find(procedure_id), ProcedureRow)
            End Function
        End Class

        Public Class ProcedureRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so rows are built by the table through NewProcedureRow and not by code
            ''' outside this assembly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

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
            Public Sub Setprocedure_idNull()
                SetNull("procedure_id")
            End Sub
            ''' <summary>
            ''' parent_id may be null, so test Isparent_idNull before reading, since the Guid getter
            ''' has no null value to give.
            ''' </summary>
            Public Property parent_id As Guid
                Get
                    Return GetValue(Of Guid)("parent_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("parent_id", value)
                End Set
            End Property
            Public Function Isparent_idNull() As Boolean
                Return IsNull("parent_id")
            End Function
            Public Sub Setparent_idNull()
                SetNull("parent_id")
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
            Public Property shortname As String
                Get
                    Return GetValue(Of String)("shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("shortname", value)
                End Set
            End Property
            Public Function IsshortnameNull() As Boolean
                Return IsNull("shortname")
            End Function
            Public Sub SetshortnameNull()
                SetNull("shortname")
            End Sub
            Public Property readablename As String
                Get
                    Return GetValue(Of String)("readablename")
                End Get
                Set(ByVal value As String)
                    SetValue("readablename", value)
                End Set
            End Property
            Public Function IsreadablenameNull() As Boolean
                Return IsNull("readablename")
            End Function
            Public Sub SetreadablenameNull()
                SetNull("readablename")
            End Sub
            Public Property managertitle As String
                Get
                    Return GetValue(Of String)("managertitle")
                End Get
                Set(ByVal value As String)
                    SetValue("managertitle", value)
                End Set
            End Property
            Public Function IsmanagertitleNull() As Boolean
                Return IsNull("managertitle")
            End Function
            Public Sub SetmanagertitleNull()
                SetNull("managertitle")
            End Sub
            ''' <summary>
            ''' padezh_name and padezh_managertitle are columns separate from name and managertitle.
            ''' Setting one pair does not change the other, and each may be null on its own.
            ''' </summary>
            Public Property padezh_name As String
                Get
                    Return GetValue(Of String)("padezh_name")
                End Get
                Set(ByVal value As String)
                    SetValue("padezh_name", value)
                End Set
            End Property
            Public Function Ispadezh_nameNull() As Boolean
                Return IsNull("padezh_name")
            End Function
            Public Sub Setpadezh_nameNull()
                SetNull("padezh_name")
            End Sub
            Public Property padezh_managertitle As String
                Get
                    Return GetValue(Of String)("padezh_managertitle")
                End Get
                Set(ByVal value As String)
                    SetValue("padezh_managertitle", value)
                End Set
            End Property
            Public Function Ispadezh_managertitleNull() As Boolean
                Return IsNull("padezh_managertitle")
            End Function
            Public Sub Setpadezh_managertitleNull()
                SetNull("padezh_managertitle")
            End Sub
            ''' <summary>
            ''' custom has no null helpers in this row. Given the default set in the table
            ''' constructor, a row from NewProcedureRow reads False here unless it has been set
            ''' otherwise.
            ''' </summary>
            Public Property custom As Boolean
                Get
                    Return GetValue(Of Boolean)("custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("custom", value)
                End Set
            End Property
            ''' <summary>The type's id (procedure_id), as the type checks name it.</summary>
            Public ReadOnly Property id As Guid
                Get
                    ' Reads through procedure_id, so it always matches that column. Having no
                    ' setter, writes must go through procedure_id.
                    Return procedure_id
                End Get
            End Property
        End Class

    End Class

End Namespace
