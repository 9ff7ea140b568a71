' The participants and representatives registered at the meetings of a procedure.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class AssemblyRepresentativeDS
        Inherits DataSet

        ''' <summary>
        ''' The constructor adds the one table this dataset holds. The AssemblyRepresentative
        ''' property reaches it again by that name on every call.
        ''' </summary>
        Public Sub New()
            DataSetName = "AssemblyRepresentativeDS"
            Tables.Add(New AssemblyRepresentativeDataTable())
        End Sub

        ''' <summary>
        ''' The Tables indexer returns Nothing for a name it does not hold. The property then
        ''' returns Nothing, and the cast throws only if a different kind of table has that name.
        ''' </summary>
        Public ReadOnly Property AssemblyRepresentative As AssemblyRepresentativeDataTable
            Get
                Return CType(Tables("AssemblyRepresentative"), AssemblyRepresentativeDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Holds one row per participant or representative, keyed by repr_id. manproc_id groups the
        ''' rows of one procedure, so one table can hold people of several procedures side by side.
        ''' </summary>
        Public Class AssemblyRepresentativeDataTable
            Inherits TypedTable(Of AssemblyRepresentativeRow)

            Public Sub New()
                MyBase.New("AssemblyRepresentative", "AssemblyRepresentative")
                ' repr_id is the only column added with the extra True argument. It is the Guid
                ' that FindByrepr_id hands to Rows.Find.
                AddColumn("repr_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("party_name", GetType(String))
                AddColumn("address", GetType(String))
                AddColumn("passport", GetType(String))
                AddColumn("document", GetType(String))
                ' status is a Byte and so holds 0 to 255, while custom_status is a separate text
                ' column. Neither is checked against the other.
                AddColumn("status", GetType(Byte))
                AddColumn("custom_status", GetType(String))
                ' Filled by the queries of the business object, not stored.
                Columns.Add("_canvote", GetType(Boolean))
                ' Both columns are added with Columns.Add instead of AddColumn, so they take the
                ' DataColumn defaults: they allow DBNull, have no default value and are not part
                ' of the key.
                Columns.Add("_is_hist", GetType(Boolean))
            End Sub

            ''' <summary>
            ''' Fill repr_id on the new row before adding it, since the table's constraints are
            ''' checked at AddAssemblyRepresentativeRow.
            ''' </summary>
            Public Function NewAssemblyRepresentativeRow() As AssemblyRepresentativeRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row is already attached to a table or repeats an existing
            ''' repr_id.
            ''' </summary>
            Public Sub AddAssemblyRepresentativeRow(ByVal row As AssemblyRepresentativeRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' The row is dropped at once, as Delete plus AcceptChanges, so no deletion stays
            ''' pending for a later save.
            ''' </summary>
            Public Sub RemoveAssemblyRepresentativeRow(ByVal row As AssemblyRepresentativeRow)
                Rows.Remove(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has this repr_id. Find throws if the table has no
            ''' primary key.
            ''' </summary>
            Public Function FindByrepr_id(ByVal repr_id As Guid) As AssemblyRepresentativeRow
                Return CType(Rows.Find(repr_id), AssemblyRepresentativeRow)
            End Function
        End Class

        ''' <summary>
        ''' A single participant row. The stored columns and the two computed underscore columns all
        ''' use the same typed getter, IsXNull and SetXNull pattern.
        ''' </summary>
        Public Class AssemblyRepresentativeRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps code outside this assembly from calling the constructor. Rows come from
            ''' NewAssemblyRepresentativeRow, which passes the table's DataRowBuilder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' repr_id is the key, so a value already used by another attached row is refused and
            ''' null is not allowed.
            ''' </summary>
            Public Property repr_id As Guid
                Get
                    Return GetValue(Of Guid)("repr_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("repr_id", value)
                End Set
            End Property
            Public Function Isrepr_idNull() As Boolean
                Return IsNull("repr_id")
            End Function
            Public Sub Setrepr_idNull()
                SetNull("repr_id")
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
            Public Property party_name As String
                Get
                    Return GetValue(Of String)("party_name")
                End Get
                Set(ByVal value As String)
                    SetValue("party_name", value)
                End Set
            End Property
            Public Function Isparty_nameNull() As Boolean
                Return IsNull("party_name")
            End Function
            Public Sub Setparty_nameNull()
                SetNull("party_name")
            End Sub
            Public Property address As String
                Get
                    Return GetValue(Of String)("address")
                End Get
                Set(ByVal value As String)
                    SetValue("address", value)
                End Set
            End Property
            Public Function IsaddressNull() As Boolean
                Return IsNull("address")
            End Function
            Public Sub SetaddressNull()
                SetNull("address")
            End Sub
            Public Property passport As String
                Get
                    Return GetValue(Of String)("passport")
                End Get
                Set(ByVal value As String)
                    SetValue("passport", value)
                End Set
            End Property
            Public Function IspassportNull() As Boolean
                Return IsNull("passport")
            End Function
            Public Sub SetpassportNull()
                SetNull("passport")
            End Sub
            Public Property document As String
                Get
                    Return GetValue(Of String)("document")
                End Get
                Set(ByVal value As String)
                    SetValue("document", value)
                End Set
            End Property
            Public Function IsdocumentNull() As Boolean
                Return IsNull("document")
            End Function
            Public Sub SetdocumentNull()
                SetNull("document")
            End Sub
            ''' <summary>
            ''' The setter takes a Byte. An Integer above 255 must be narrowed by the caller, and
            ''' Visual Basic's checked conversion throws OverflowException there.
            ''' </summary>
            Public Property status As Byte
                Get
                    Return GetValue(Of Byte)("status")
                End Get
                Set(ByVal value As Byte)
                    SetValue("status", value)
                End Set
            End Property
            Public Function IsstatusNull() As Boolean
                Return IsNull("status")
            End Function
            Public Sub SetstatusNull()
                SetNull("status")
            End Sub
            Public Property custom_status As String
                Get
                    Return GetValue(Of String)("custom_status")
                End Get
                Set(ByVal value As String)
                    SetValue("custom_status", value)
                End Set
            End Property
            Public Function Iscustom_statusNull() As Boolean
                Return IsNull("custom_status")
            End Function
            Public Sub Setcustom_statusNull()
                SetNull("custom_status")
            End Sub
            ''' <summary>
            ''' Rows that those queries did not fill, including rows made with
            ''' NewAssemblyRepresentativeRow, hold DBNull here. Test Is_canvoteNull before reading.
            ''' </summary>
            Public Property _canvote As Boolean
                Get
                    Return GetValue(Of Boolean)("_canvote")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_canvote", value)
                End Set
            End Property
            Public Function Is_canvoteNull() As Boolean
                Return IsNull("_canvote")
            End Function
            Public Sub Set_canvoteNull()
                SetNull("_canvote")
            End Sub
            ''' <summary>
            ''' Same rule as _canvote: the cell is DBNull unless the loading query set it, so check
            ''' Is_is_histNull first.
            ''' </summary>
            Public Property _is_hist As Boolean
                Get
                    Return GetValue(Of Boolean)("_is_hist")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_is_hist", value)
                End Set
            End Property
            Public Function Is_is_histNull() As Boolean
                Return IsNull("_is_hist")
            End Function
            Public Sub Set_is_histNull()
                SetNull("_is_hist")
            End Sub
        End Class

    End Class

End Namespace
