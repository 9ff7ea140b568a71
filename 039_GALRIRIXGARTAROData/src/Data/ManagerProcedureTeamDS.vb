' Defines a typed DataSet with one table of rows keyed by team_id and linked to other records
' through manproc_id, contact_id and category_id, plus a row class whose properties read and write
' those columns by name. The dataset constructor builds and registers the table, and the
' ManagerProcedureTeam property fetches it back by name, so both depend on the same table name.
' Callers get a new row from NewManagerProcedureTeamRow, set its properties, and add it with
' AddManagerProcedureTeamRow; FindByteam_id looks a row up again by its team_id. Twenty-two
' columns go through the base table's AddColumn helper and four name columns through the plain
' DataColumnCollection.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ManagerProcedureTeamDS
        Inherits DataSet

        ''' <summary>
        ''' The table is created and added here, so every instance of the dataset starts with
        ''' exactly this one table and the typed property below always has something to find.
        ''' </summary>
        Public Sub New()
            DataSetName = "ManagerProcedureTeamDS"
            ' Registering the table in the constructor is what makes the name lookup in
            ' ManagerProcedureTeam work; without it Tables would be empty.
            Tables.Add(New ManagerProcedureTeamDataTable())
        End Sub

        Public ReadOnly Property ManagerProcedureTeam As ManagerProcedureTeamDataTable
            Get
                ' Tables is indexed by name, and DataTableCollection returns Nothing for an
                ' unknown name, so renaming the table in its constructor without changing this
                ' string makes the property return Nothing rather than throw.
                Return CType(Tables("ManagerProcedureTeam"), ManagerProcedureTeamDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Holds the column layout for team rows; the base TypedTable is given the row type so
        ''' NewTypedRow and the row properties share one schema.
        ''' </summary>
        Public Class ManagerProcedureTeamDataTable
            Inherits TypedTable(Of ManagerProcedureTeamRow)

            Public Sub New()
                ' The same string is looked up by the dataset's ManagerProcedureTeam property, so
                ' both places must change together.
                MyBase.New("ManagerProcedureTeam", "ManagerProcedureTeam")
                ' Only team_id passes the extra True argument to AddColumn; FindByteam_id relies
                ' on team_id being the column that Rows.Find searches.
                AddColumn("team_id", GetType(Guid), True)
                ' Each column name here must match, character for character, the string used by
                ' the matching row property, because the row reads and writes columns by name and
                ' a typo only shows up at run time.
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("queue", GetType(Integer))
                AddColumn("is_create_cur_claim", GetType(Boolean))
                AddColumn("accreditation", GetType(String))
                AddColumn("additional_contract", GetType(String))
                AddColumn("amount", GetType(Decimal))
                AddColumn("description", GetType(String))
                AddColumn("expiration_date", GetType(DateTime))
                AddColumn("expiration_desc", GetType(String))
                AddColumn("founding_source", GetType(String))
                AddColumn("payment_type", GetType(String))
                AddColumn("starting_date", GetType(DateTime))
                AddColumn("is_organization", GetType(Boolean))
                AddColumn("regularity", GetType(Integer))
                AddColumn("contract", GetType(String))
                AddColumn("doc_kind", GetType(String))
                AddColumn("doc_number", GetType(String))
                AddColumn("doc_date", GetType(DateTime))
                AddColumn("expiration_type", GetType(Integer))
                AddColumn("category_id", GetType(Guid))
                ' These four name columns are added with DataColumnCollection.Add directly, so
                ' they get the default DataColumn settings rather than whatever AddColumn applies
                ' to the columns above.
                Columns.Add("firstname", GetType(String))
                Columns.Add("lastname", GetType(String))
                Columns.Add("middlename", GetType(String))
                Columns.Add("fullname", GetType(String))
            End Sub

            ''' <summary>
            ''' Rows made here use this table's schema but are not part of Rows until
            ''' AddManagerProcedureTeamRow is called, so FindByteam_id cannot see them before then.
            ''' </summary>
            Public Function NewManagerProcedureTeamRow() As ManagerProcedureTeamRow
                Return NewTypedRow()
            End Function

            Public Sub AddManagerProcedureTeamRow(ByVal row As ManagerProcedureTeamRow)
                ' DataRowCollection.Add throws if the row already belongs to a table, and it
                ' enforces the table's constraints, so adding two rows with the same key value
                ' fails here rather than later.
                Rows.Add(row)
            End Sub

            Public Function FindByteam_id(ByVal team_id As Guid) As ManagerProcedureTeamRow
                ' Rows.Find searches the table's primary key and returns Nothing when no row
                ' matches, and CType of Nothing stays Nothing; for example, asking for a Guid that
                ' no row holds gives Nothing, so callers must test the result before using it.
                Return CType(Rows.Find(team_id), ManagerProcedureTeamRow)
            End Function
        End Class

        ''' <summary>
        ''' Each property maps to one column by name; value-type columns pair a typed getter and
        ''' setter with Is...Null and Set...Null methods, because a Guid, Integer, Boolean, Decimal
        ''' or DateTime property cannot itself carry a database null.
        ''' </summary>
        Public Class ManagerProcedureTeamRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps construction inside this assembly; rows are built by the table from a
            ''' DataRowBuilder, which is why callers go through NewManagerProcedureTeamRow instead.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Key column; the value written here is what FindByteam_id matches against once the
            ''' row is in the table.
            ''' </summary>
            Public Property team_id As Guid
                Get
                    Return GetValue(Of Guid)("team_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("team_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Testing this before reading team_id is the way to tell an unset key apart from a
            ''' real Guid value.
            ''' </summary>
            Public Function Isteam_idNull() As Boolean
                Return IsNull("team_id")
            End Function
            Public Sub Setteam_idNull()
                SetNull("team_id")
            End Sub
            ''' <summary>
            ''' Link column to the owning record; it is a separate column from team_id, so many rows
            ''' can share one manproc_id.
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
            ''' Link column for the contact; like manproc_id it has its own null test below, so an
            ''' empty link can be told apart from a real Guid value.
            ''' </summary>
            Public Property contact_id As Guid
                Get
                    Return GetValue(Of Guid)("contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("contact_id", value)
                End Set
            End Property
            Public Function Iscontact_idNull() As Boolean
                Return IsNull("contact_id")
            End Function
            Public Sub Setcontact_idNull()
                SetNull("contact_id")
            End Sub
            ''' <summary>
            ''' An Integer property cannot return Nothing as a distinct value, so IsqueueNull is the
            ''' only way to see that the column holds no value.
            ''' </summary>
            Public Property queue As Integer
                Get
                    Return GetValue(Of Integer)("queue")
                End Get
                Set(ByVal value As Integer)
                    SetValue("queue", value)
                End Set
            End Property
            Public Function IsqueueNull() As Boolean
                Return IsNull("queue")
            End Function
            Public Sub SetqueueNull()
                SetNull("queue")
            End Sub
            ''' <summary>
            ''' A Boolean has only two values, so an unset column can only be found through
            ''' Isis_create_cur_claimNull, not by reading this property.
            ''' </summary>
            Public Property is_create_cur_claim As Boolean
                Get
                    Return GetValue(Of Boolean)("is_create_cur_claim")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_create_cur_claim", value)
                End Set
            End Property
            Public Function Isis_create_cur_claimNull() As Boolean
                Return IsNull("is_create_cur_claim")
            End Function
            Public Sub Setis_create_cur_claimNull()
                SetNull("is_create_cur_claim")
            End Sub
            ''' <summary>
            ''' String properties also get null helpers, since an empty string and a database null
            ''' are different column states.
            ''' </summary>
            Public Property accreditation As String
                Get
                    Return GetValue(Of String)("accreditation")
                End Get
                Set(ByVal value As String)
                    SetValue("accreditation", value)
                End Set
            End Property
            Public Function IsaccreditationNull() As Boolean
                Return IsNull("accreditation")
            End Function
            Public Sub SetaccreditationNull()
                SetNull("accreditation")
            End Sub
            Public Property additional_contract As String
                Get
                    Return GetValue(Of String)("additional_contract")
                End Get
                Set(ByVal value As String)
                    SetValue("additional_contract", value)
                End Set
            End Property
            Public Function Isadditional_contractNull() As Boolean
                Return IsNull("additional_contract")
            End Function
            Public Sub Setadditional_contractNull()
                SetNull("additional_contract")
            End Sub
            ''' <summary>
            ''' Stored as Decimal, so amounts keep exact decimal digits instead of binary
            ''' floating-point rounding.
            ''' </summary>
            Public Property amount As Decimal
                Get
                    Return GetValue(Of Decimal)("amount")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("amount", value)
                End Set
            End Property
            Public Function IsamountNull() As Boolean
                Return IsNull("amount")
            End Function
            Public Sub SetamountNull()
                SetNull("amount")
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
            ''' Read with the DateTime type of the column; use Isexpiration_dateNull first, since an
            ''' unset date has no DateTime value of its own.
            ''' </summary>
            Public Property expiration_date As DateTime
                Get
                    Return GetValue(Of DateTime)("expiration_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("expiration_date", value)
                End Set
            End Property
            Public Function Isexpiration_dateNull() As Boolean
                Return IsNull("expiration_date")
            End Function
            Public Sub Setexpiration_dateNull()
                SetNull("expiration_date")
            End Sub
            Public Property expiration_desc As String
                Get
                    Return GetValue(Of String)("expiration_desc")
                End Get
                Set(ByVal value As String)
                    SetValue("expiration_desc", value)
                End Set
            End Property
            Public Function Isexpiration_descNull() As Boolean
                Return IsNull("expiration_desc")
            End Function
            Public Sub Setexpiration_descNull()
                SetNull("expiration_desc")
            End Sub
            Public Property founding_source As String
                Get
                    Return GetValue(Of String)("founding_source")
                End Get
                Set(ByVal value As String)
                    SetValue("founding_source", value)
                End Set
            End Property
            Public Function Isfounding_sourceNull() As Boolean
                Return IsNull("founding_source")
            End Function
            Public Sub Setfounding_sourceNull()
                SetNull("founding_source")
            End Sub
            Public Property payment_type As String
                Get
                    Return GetValue(Of String)("payment_type")
                End Get
                Set(ByVal value As String)
                    SetValue("payment_type", value)
                End Set
            End Property
            Public Function Ispayment_typeNull() As Boolean
                Return IsNull("payment_type")
            End Function
            Public Sub Setpayment_typeNull()
                SetNull("payment_type")
            End Sub
            ''' <summary>
            ''' Paired with expiration_date in the column list; both are separate nullable DateTime
            ''' columns with their own null helpers.
            ''' </summary>
            Public Property starting_date As DateTime
                Get
                    Return GetValue(Of DateTime)("starting_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("starting_date", value)
                End Set
            End Property
            Public Function Isstarting_dateNull() As Boolean
                Return IsNull("starting_date")
            End Function
            Public Sub Setstarting_dateNull()
                SetNull("starting_date")
            End Sub
            ''' <summary>
            ''' The four name properties below read the columns added with plain Columns.Add, and
            ''' they follow the same by-name access as the rest.
            ''' </summary>
            Public Property firstname As String
                Get
                    Return GetValue(Of String)("firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("firstname", value)
                End Set
            End Property
            Public Function IsfirstnameNull() As Boolean
                Return IsNull("firstname")
            End Function
            Public Sub SetfirstnameNull()
                SetNull("firstname")
            End Sub
            Public Property lastname As String
                Get
                    Return GetValue(Of String)("lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("lastname", value)
                End Set
            End Property
            Public Function IslastnameNull() As Boolean
                Return IsNull("lastname")
            End Function
            Public Sub SetlastnameNull()
                SetNull("lastname")
            End Sub
            Public Property middlename As String
                Get
                    Return GetValue(Of String)("middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("middlename", value)
                End Set
            End Property
            Public Function IsmiddlenameNull() As Boolean
                Return IsNull("middlename")
            End Function
            Public Sub SetmiddlenameNull()
                SetNull("middlename")
            End Sub
            ''' <summary>
            ''' fullname is its own stored column; nothing in this class builds it from firstname,
            ''' middlename and lastname, so whoever fills the row must set it.
            ''' </summary>
            Public Property fullname As String
                Get
                    Return GetValue(Of String)("fullname")
                End Get
                Set(ByVal value As String)
                    SetValue("fullname", value)
                End Set
            End Property
            Public Function IsfullnameNull() As Boolean
                Return IsNull("fullname")
            End Function
            Public Sub SetfullnameNull()
                SetNull("fullname")
            End Sub
            ''' <summary>
            ''' The property order in this class differs from the column order in the table
            ''' constructor; only the name strings link the two, so reordering either side is
            ''' harmless.
            ''' </summary>
            Public Property is_organization As Boolean
                Get
                    Return GetValue(Of Boolean)("is_organization")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_organization", value)
                End Set
            End Property
            Public Function Isis_organizationNull() As Boolean
                Return IsNull("is_organization")
            End Function
            Public Sub Setis_organizationNull()
                SetNull("is_organization")
            End Sub
            ''' <summary>
            ''' Integer column with its own null pair; a stored value of zero and a null column are
            ''' different states.
            ''' </summary>
            Public Property regularity As Integer
                Get
                    Return GetValue(Of Integer)("regularity")
                End Get
                Set(ByVal value As Integer)
                    SetValue("regularity", value)
                End Set
            End Property
            Public Function IsregularityNull() As Boolean
                Return IsNull("regularity")
            End Function
            Public Sub SetregularityNull()
                SetNull("regularity")
            End Sub
            Public Property contract As String
                Get
                    Return GetValue(Of String)("contract")
                End Get
                Set(ByVal value As String)
                    SetValue("contract", value)
                End Set
            End Property
            Public Function IscontractNull() As Boolean
                Return IsNull("contract")
            End Function
            Public Sub SetcontractNull()
                SetNull("contract")
            End Sub
            Public Property doc_kind As String
                Get
                    Return GetValue(Of String)("doc_kind")
                End Get
                Set(ByVal value As String)
                    SetValue("doc_kind", value)
                End Set
            End Property
            Public Function Isdoc_kindNull() As Boolean
                Return IsNull("doc_kind")
            End Function
            Public Sub Setdoc_kindNull()
                SetNull("doc_kind")
            End Sub
            Public Property doc_number As String
                Get
                    Return GetValue(Of String)("doc_number")
                End Get
                Set(ByVal value As String)
                    SetValue("doc_number", value)
                End Set
            End Property
            Public Function Isdoc_numberNull() As Boolean
                Return IsNull("doc_number")
            End Function
            Public Sub Setdoc_numberNull()
                SetNull("doc_number")
            End Sub
            ''' <summary>
            ''' DateTime column for the document date; reading it as a DateTime needs a non-null
            ''' column, so check Isdoc_dateNull first.
            ''' </summary>
            Public Property doc_date As DateTime
                Get
                    Return GetValue(Of DateTime)("doc_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("doc_date", value)
                End Set
            End Property
            Public Function Isdoc_dateNull() As Boolean
                Return IsNull("doc_date")
            End Function
            Public Sub Setdoc_dateNull()
                SetNull("doc_date")
            End Sub
            ''' <summary>
            ''' Stored as a plain Integer; this class gives the number no further meaning or range
            ''' check, so any Integer value is accepted.
            ''' </summary>
            Public Property expiration_type As Integer
                Get
                    Return GetValue(Of Integer)("expiration_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("expiration_type", value)
                End Set
            End Property
            Public Function Isexpiration_typeNull() As Boolean
                Return IsNull("expiration_type")
            End Function
            Public Sub Setexpiration_typeNull()
                SetNull("expiration_type")
            End Sub
            ''' <summary>
            ''' Last column in the table constructor; its property, like the rest, must keep the
            ''' same name string as the AddColumn call.
            ''' </summary>
            Public Property category_id As Guid
                Get
                    Return GetValue(Of Guid)("category_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("category_id", value)
                End Set
            End Property
            Public Function Iscategory_idNull() As Boolean
                Return IsNull("category_id")
            End Function
            ''' <summary>
            ''' Clears the link by storing a database null, which Iscategory_idNull then reports as
            ''' True.
            ''' </summary>
            Public Sub Setcategory_idNull()
                SetNull("category_id")
            End Sub
        End Class

    End Class

End Namespace
