' The registry of creditors' claims of a procedure: the creditors (CreditorRegistry: one line per
' creditor, queue and part), their claims (CreditorClaim), the payments and changes of each claim
' (CreditorClaimHistory) and the pledges securing it (CreditorClaimPawn). Rows are versioned:
' root_id names the first version, prev_id/next_id the neighbours, is_archive the old ones.
' The columns that start with _ (and name_grid) are worked out by the queries of the business
' objects (CreditorClaimBO, CreditorRegistryBO, ...) from the registry, the contacts and the history.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class CreditorRegistryDS
        Inherits DataSet

        ''' <summary>
        ''' Adds the four tables in this order: CreditorRegistry, CreditorClaim,
        ''' CreditorClaimHistory, CreditorClaimPawn. No DataRelation or foreign-key constraint is
        ''' created here. A claim's registry_id and the claim_id of history and pledge rows are
        ''' therefore matched only by value, and nothing in this constructor makes the DataSet check
        ''' or cascade them.
        ''' </summary>
        Public Sub New()
            DataSetName = "CreditorRegistryDS"
            Tables.Add(New CreditorRegistryDataTable())
            Tables.Add(New CreditorClaimDataTable())
            Tables.Add(New CreditorClaimHistoryDataTable())
            ' Tables.Add throws DuplicateNameException for a name already present, so each of the
            ' four table classes must keep a name of its own.
            Tables.Add(New CreditorClaimPawnDataTable())
        End Sub

        ''' <summary>
        ''' Each of the four properties below casts Tables(name) on every call. The string must
        ''' equal the name the table's constructor passes to its base; otherwise the lookup finds no
        ''' table and the property returns Nothing.
        ''' </summary>
        Public ReadOnly Property CreditorRegistry As CreditorRegistryDataTable
            Get
                Return CType(Tables("CreditorRegistry"), CreditorRegistryDataTable)
            End Get
        End Property

        Public ReadOnly Property CreditorClaim As CreditorClaimDataTable
            Get
                Return CType(Tables("CreditorClaim"), CreditorClaimDataTable)
            End Get
        End Property

        Public ReadOnly Property CreditorClaimHistory As CreditorClaimHistoryDataTable
            Get
                Return CType(Tables("CreditorClaimHistory"), CreditorClaimHistoryDataTable)
            End Get
        End Property

        Public ReadOnly Property CreditorClaimPawn As CreditorClaimPawnDataTable
            Get
                Return CType(Tables("CreditorClaimPawn"), CreditorClaimPawnDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Holds one row per registry line. Stored columns run from registry_id to address,
        ''' computed ones from _name to _passport_given. Several values come twice, once stored and
        ''' once computed: contact_id and _contact_id, creditor_no and _creditor_no, queue and
        ''' _queue, part and _part. Each pair is two independent columns, so writing one leaves the
        ''' other as it was.
        ''' </summary>
        Public Class CreditorRegistryDataTable
            Inherits TypedTable(Of CreditorRegistryRow)

            Public Sub New()
                MyBase.New("CreditorRegistry", "CreditorRegistry")
                ' registry_id is the only column added with True, and it is what FindByregistry_id
                ' matches through Rows.Find on the primary key. A key value can appear only once
                ' in the table, so versions of one line each need their own registry_id and share
                ' only root_id.
                AddColumn("registry_id", GetType(Guid), True)
                ' manproc_id ties the line to a procedure. The claim, history and pledge tables
                ' carry the same column, so the rows of one procedure are picked out of each table
                ' by the same Guid.
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                ' creditor_no and number_line are Long. A value such as 3000000000 fits here but
                ' overflows if a caller narrows it to Integer, whose top is 2147483647.
                AddColumn("creditor_no", GetType(Long))
                AddColumn("number_line", GetType(Long))
                ' queue and part are Byte, so they hold 0 to 255 only. The claims table's computed
                ' _queue uses the same type, and CreditorClaimRow.state reads it.
                AddColumn("queue", GetType(Byte))
                AddColumn("part", GetType(Byte))
                AddColumn("date_in", GetType(DateTime))
                AddColumn("building_id", GetType(Guid))
                AddColumn("note", GetType(String))
                AddColumn("move_note", GetType(String))
                AddColumn("requisites", GetType(String))
                ' is_moved is a Boolean that can also be empty, and Isis_movedNull is how an unset
                ' flag is told from False.
                AddColumn("is_moved", GetType(Boolean))
                AddColumn("author", GetType(Guid))
                ' root_id, prev_id and next_id are plain Guid columns, and no constraint is added
                ' for them here. A chain may therefore point at a row not loaded in this DataSet,
                ' so walking it means looking each id up with FindByregistry_id and handling
                ' Nothing.
                AddColumn("root_id", GetType(Guid))
                AddColumn("prev_id", GetType(Guid))
                AddColumn("next_id", GetType(Guid))
                AddColumn("is_archive", GetType(Boolean))
                AddColumn("name", GetType(String))
                AddColumn("address", GetType(String))
                ' Filled by the queries of the business object, not stored.
                Columns.Add("_name", GetType(String))
                ' The computed columns are added with Columns.Add rather than AddColumn, so
                ' whatever AddColumn does for stored columns is not applied to them. They take the
                ' ordinals after address, _name first. Columns.Add throws DuplicateNameException
                ' if a name repeats.
                Columns.Add("name_grid", GetType(String))
                Columns.Add("_contact_id", GetType(Guid))
                Columns.Add("_creditor_no", GetType(Long))
                Columns.Add("_queue", GetType(Byte))
                Columns.Add("_part", GetType(Byte))
                ' _queueString is a String beside the Byte _queue. Nothing in this class keeps the
                ' two in step, so changing _queue leaves the text as it was.
                Columns.Add("_queueString", GetType(String))
                ' _registry_state is an Integer with no enum of its own in this file. It is a
                ' different column from the claims table's status.
                Columns.Add("_registry_state", GetType(Integer))
                ' The five columns from _claim_sum to _rest_percent are Decimal, so sums and
                ' shares keep exact decimal digits: 0.1 plus 0.2 is exactly 0.3. Nothing here
                ' derives one from another, so changing _claim_sum does not change _sum_rest or
                ' the percentages.
                Columns.Add("_claim_sum", GetType(Decimal))
                Columns.Add("_paid_sum", GetType(Decimal))
                Columns.Add("_paid_percent", GetType(Decimal))
                Columns.Add("_sum_rest", GetType(Decimal))
                Columns.Add("_rest_percent", GetType(Decimal))
                ' _is_hist and _isPercent are Booleans that can also be empty; Is_is_histNull and
                ' Is_isPercentNull tell an unset value from False.
                Columns.Add("_is_hist", GetType(Boolean))
                Columns.Add("_isPercent", GetType(Boolean))
                ' The address parts and passport fields are Strings. _a_address is a column of its
                ' own, not the stored address column above.
                Columns.Add("_city", GetType(String))
                Columns.Add("_a_address", GetType(String))
                Columns.Add("_post_index", GetType(String))
                Columns.Add("_region1", GetType(String))
                Columns.Add("_passport_series", GetType(String))
                Columns.Add("_passport_number", GetType(String))
                Columns.Add("_passport_given", GetType(String))
            End Sub

            ''' <summary>
            ''' The row returned is outside Rows; FindByregistry_id and anything reading the table
            ''' see it only after AddCreditorRegistryRow.
            ''' </summary>
            Public Function NewCreditorRegistryRow() As CreditorRegistryRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws ConstraintException when the row repeats a primary key value already
            ''' in the table, and ArgumentException when the row already belongs to a table.
            ''' </summary>
            Public Sub AddCreditorRegistryRow(ByVal row As CreditorRegistryRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Remove acts as Delete followed by AcceptChanges: the row leaves the table at
            ''' once and no deleted row is kept. GetChanges and a data adapter's update therefore
            ''' never see the removal. Nothing in this class removes the line's claims from
            ''' CreditorClaim.
            ''' </summary>
            Public Sub RemoveCreditorRegistryRow(ByVal row As CreditorRegistryRow)
                Rows.Remove(row)
            End Sub

            ''' <summary>
            ''' Rows.Find gives Nothing for a registry_id that no row has, and CType keeps Nothing,
            ''' so the caller must test the result before using it.
            ''' </summary>
            Public Function FindByregistry_id(ByVal registry_id As Guid) As CreditorRegistryRow
                Return CType(Rows.Find(registry_id), CreditorRegistryRow)
            End Function
        End Class

        ''' <summary>
        ''' Typed access to one registry line: each property reads or writes its column by name
        ''' through GetValue and SetValue, and each Is...Null function asks IsNull. The Guid, Long,
        ''' Byte, DateTime, Boolean, Integer and Decimal properties have no null of their own, so
        ''' check the matching Is...Null before reading an empty column.
        ''' </summary>
        Public Class CreditorRegistryRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so outside the assembly a row is obtained from NewCreditorRegistryRow
            ''' instead of being built directly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property registry_id As Guid
                Get
                    Return GetValue(Of Guid)("registry_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("registry_id", value)
                End Set
            End Property
            Public Function Isregistry_idNull() As Boolean
                Return IsNull("registry_id")
            End Function
            Public Sub Setregistry_idNull()
                ' A primary key column accepts no null. With registry_id as the key, emptying it
                ' on a row in the table raises NoNullAllowedException.
                SetNull("registry_id")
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
            Public Property creditor_no As Long
                Get
                    Return GetValue(Of Long)("creditor_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("creditor_no", value)
                End Set
            End Property
            Public Function Iscreditor_noNull() As Boolean
                Return IsNull("creditor_no")
            End Function
            Public Sub Setcreditor_noNull()
                SetNull("creditor_no")
            End Sub
            Public Property number_line As Long
                Get
                    Return GetValue(Of Long)("number_line")
                End Get
                Set(ByVal value As Long)
                    SetValue("number_line", value)
                End Set
            End Property
            Public Function Isnumber_lineNull() As Boolean
                Return IsNull("number_line")
            End Function
            Public Sub Setnumber_lineNull()
                SetNull("number_line")
            End Sub
            ''' <summary>
            ''' Assigning an Integer to this Byte property narrows it. A value above 255, such as
            ''' 256, either fails to compile or raises OverflowException, depending on Option
            ''' Strict.
            ''' </summary>
            Public Property queue As Byte
                Get
                    Return GetValue(Of Byte)("queue")
                End Get
                Set(ByVal value As Byte)
                    SetValue("queue", value)
                End Set
            End Property
            Public Function IsqueueNull() As Boolean
                Return IsNull("queue")
            End Function
            Public Sub SetqueueNull()
                SetNull("queue")
            End Sub
            Public Property part As Byte
                Get
                    Return GetValue(Of Byte)("part")
                End Get
                Set(ByVal value As Byte)
                    SetValue("part", value)
                End Set
            End Property
            Public Function IspartNull() As Boolean
                Return IsNull("part")
            End Function
            Public Sub SetpartNull()
                SetNull("part")
            End Sub
            ''' <summary>
            ''' A DateTime property cannot return null, so Isdate_inNull is the test for a line
            ''' without this date.
            ''' </summary>
            Public Property date_in As DateTime
                Get
                    Return GetValue(Of DateTime)("date_in")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_in", value)
                End Set
            End Property
            Public Function Isdate_inNull() As Boolean
                Return IsNull("date_in")
            End Function
            Public Sub Setdate_inNull()
                SetNull("date_in")
            End Sub
            Public Property building_id As Guid
                Get
                    Return GetValue(Of Guid)("building_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("building_id", value)
                End Set
            End Property
            Public Function Isbuilding_idNull() As Boolean
                Return IsNull("building_id")
            End Function
            Public Sub Setbuilding_idNull()
                SetNull("building_id")
            End Sub
            Public Property note As String
                Get
                    Return GetValue(Of String)("note")
                End Get
                Set(ByVal value As String)
                    SetValue("note", value)
                End Set
            End Property
            Public Function IsnoteNull() As Boolean
                Return IsNull("note")
            End Function
            Public Sub SetnoteNull()
                SetNull("note")
            End Sub
            Public Property move_note As String
                Get
                    Return GetValue(Of String)("move_note")
                End Get
                Set(ByVal value As String)
                    SetValue("move_note", value)
                End Set
            End Property
            Public Function Ismove_noteNull() As Boolean
                Return IsNull("move_note")
            End Function
            Public Sub Setmove_noteNull()
                SetNull("move_note")
            End Sub
            Public Property requisites As String
                Get
                    Return GetValue(Of String)("requisites")
                End Get
                Set(ByVal value As String)
                    SetValue("requisites", value)
                End Set
            End Property
            Public Function IsrequisitesNull() As Boolean
                Return IsNull("requisites")
            End Function
            Public Sub SetrequisitesNull()
                SetNull("requisites")
            End Sub
            Public Property is_moved As Boolean
                Get
                    Return GetValue(Of Boolean)("is_moved")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_moved", value)
                End Set
            End Property
            Public Function Isis_movedNull() As Boolean
                Return IsNull("is_moved")
            End Function
            Public Sub Setis_movedNull()
                SetNull("is_moved")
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
            ''' <summary>
            ''' An empty root_id, prev_id or next_id is detected only with Isroot_idNull,
            ''' Isprev_idNull or Isnext_idNull; the Guid properties themselves have no null to
            ''' return.
            ''' </summary>
            Public Property root_id As Guid
                Get
                    Return GetValue(Of Guid)("root_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("root_id", value)
                End Set
            End Property
            Public Function Isroot_idNull() As Boolean
                Return IsNull("root_id")
            End Function
            Public Sub Setroot_idNull()
                SetNull("root_id")
            End Sub
            Public Property prev_id As Guid
                Get
                    Return GetValue(Of Guid)("prev_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("prev_id", value)
                End Set
            End Property
            Public Function Isprev_idNull() As Boolean
                Return IsNull("prev_id")
            End Function
            Public Sub Setprev_idNull()
                SetNull("prev_id")
            End Sub
            Public Property next_id As Guid
                Get
                    Return GetValue(Of Guid)("next_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("next_id", value)
                End Set
            End Property
            Public Function Isnext_idNull() As Boolean
                Return IsNull("next_id")
            End Function
            Public Sub Setnext_idNull()
                SetNull("next_id")
            End Sub
            ''' <summary>
            ''' Isis_archiveNull separates a row whose flag was never set from one marked False.
            ''' Code that keeps only rows with is_archive False has to choose how to treat the empty
            ''' case.
            ''' </summary>
            Public Property is_archive As Boolean
                Get
                    Return GetValue(Of Boolean)("is_archive")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_archive", value)
                End Set
            End Property
            Public Function Isis_archiveNull() As Boolean
                Return IsNull("is_archive")
            End Function
            Public Sub Setis_archiveNull()
                SetNull("is_archive")
            End Sub
            ''' <summary>The creditor's name and address as a registry of housing imported them.</summary>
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
            ''' <summary>
            ''' The computed _name is read and set like name above, but it is a separate column, so
            ''' one can hold a value while the other stays empty.
            ''' </summary>
            Public Property _name As String
                Get
                    Return GetValue(Of String)("_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_name", value)
                End Set
            End Property
            Public Function Is_nameNull() As Boolean
                Return IsNull("_name")
            End Function
            Public Sub Set_nameNull()
                SetNull("_name")
            End Sub
            Public Property name_grid As String
                Get
                    Return GetValue(Of String)("name_grid")
                End Get
                Set(ByVal value As String)
                    SetValue("name_grid", value)
                End Set
            End Property
            Public Function Isname_gridNull() As Boolean
                Return IsNull("name_grid")
            End Function
            Public Sub Setname_gridNull()
                SetNull("name_grid")
            End Sub
            Public Property _contact_id As Guid
                Get
                    Return GetValue(Of Guid)("_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("_contact_id", value)
                End Set
            End Property
            Public Function Is_contact_idNull() As Boolean
                Return IsNull("_contact_id")
            End Function
            Public Sub Set_contact_idNull()
                SetNull("_contact_id")
            End Sub
            Public Property _creditor_no As Long
                Get
                    Return GetValue(Of Long)("_creditor_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_creditor_no", value)
                End Set
            End Property
            Public Function Is_creditor_noNull() As Boolean
                Return IsNull("_creditor_no")
            End Function
            Public Sub Set_creditor_noNull()
                SetNull("_creditor_no")
            End Sub
            ''' <summary>
            ''' On this table _queue is only the value placed in the column. The bit mapping of
            ''' queues 11 to 15 is defined in this file only as state on claim rows.
            ''' </summary>
            Public Property _queue As Byte
                Get
                    Return GetValue(Of Byte)("_queue")
                End Get
                Set(ByVal value As Byte)
                    SetValue("_queue", value)
                End Set
            End Property
            Public Function Is_queueNull() As Boolean
                Return IsNull("_queue")
            End Function
            Public Sub Set_queueNull()
                SetNull("_queue")
            End Sub
            Public Property _part As Byte
                Get
                    Return GetValue(Of Byte)("_part")
                End Get
                Set(ByVal value As Byte)
                    SetValue("_part", value)
                End Set
            End Property
            Public Function Is_partNull() As Boolean
                Return IsNull("_part")
            End Function
            Public Sub Set_partNull()
                SetNull("_part")
            End Sub
            Public Property _queueString As String
                Get
                    Return GetValue(Of String)("_queueString")
                End Get
                Set(ByVal value As String)
                    SetValue("_queueString", value)
                End Set
            End Property
            Public Function Is_queueStringNull() As Boolean
                Return IsNull("_queueString")
            End Function
            Public Sub Set_queueStringNull()
                SetNull("_queueString")
            End Sub
            Public Property _registry_state As Integer
                Get
                    Return GetValue(Of Integer)("_registry_state")
                End Get
                Set(ByVal value As Integer)
                    SetValue("_registry_state", value)
                End Set
            End Property
            Public Function Is_registry_stateNull() As Boolean
                Return IsNull("_registry_state")
            End Function
            Public Sub Set_registry_stateNull()
                SetNull("_registry_state")
            End Sub
            ''' <summary>
            ''' Decimal has no null, so Is_claim_sumNull tells a line with no computed total from
            ''' one whose total is 0.
            ''' </summary>
            Public Property _claim_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("_claim_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_claim_sum", value)
                End Set
            End Property
            Public Function Is_claim_sumNull() As Boolean
                Return IsNull("_claim_sum")
            End Function
            Public Sub Set_claim_sumNull()
                SetNull("_claim_sum")
            End Sub
            Public Property _paid_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("_paid_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_paid_sum", value)
                End Set
            End Property
            Public Function Is_paid_sumNull() As Boolean
                Return IsNull("_paid_sum")
            End Function
            Public Sub Set_paid_sumNull()
                SetNull("_paid_sum")
            End Sub
            ''' <summary>
            ''' No scale is fixed here: whether 25 or 0.25 stands for a quarter depends on what is
            ''' written. Code reading _paid_percent and _rest_percent must use the same convention
            ''' as the code that fills them.
            ''' </summary>
            Public Property _paid_percent As Decimal
                Get
                    Return GetValue(Of Decimal)("_paid_percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_paid_percent", value)
                End Set
            End Property
            Public Function Is_paid_percentNull() As Boolean
                Return IsNull("_paid_percent")
            End Function
            Public Sub Set_paid_percentNull()
                SetNull("_paid_percent")
            End Sub
            Public Property _sum_rest As Decimal
                Get
                    Return GetValue(Of Decimal)("_sum_rest")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_sum_rest", value)
                End Set
            End Property
            Public Function Is_sum_restNull() As Boolean
                Return IsNull("_sum_rest")
            End Function
            Public Sub Set_sum_restNull()
                SetNull("_sum_rest")
            End Sub
            Public Property _rest_percent As Decimal
                Get
                    Return GetValue(Of Decimal)("_rest_percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_rest_percent", value)
                End Set
            End Property
            Public Function Is_rest_percentNull() As Boolean
                Return IsNull("_rest_percent")
            End Function
            Public Sub Set_rest_percentNull()
                SetNull("_rest_percent")
            End Sub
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
            Public Property _isPercent As Boolean
                Get
                    Return GetValue(Of Boolean)("_isPercent")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_isPercent", value)
                End Set
            End Property
            Public Function Is_isPercentNull() As Boolean
                Return IsNull("_isPercent")
            End Function
            Public Sub Set_isPercentNull()
                SetNull("_isPercent")
            End Sub
            Public Property _city As String
                Get
                    Return GetValue(Of String)("_city")
                End Get
                Set(ByVal value As String)
                    SetValue("_city", value)
                End Set
            End Property
            Public Function Is_cityNull() As Boolean
                Return IsNull("_city")
            End Function
            Public Sub Set_cityNull()
                SetNull("_city")
            End Sub
            Public Property _a_address As String
                Get
                    Return GetValue(Of String)("_a_address")
                End Get
                Set(ByVal value As String)
                    SetValue("_a_address", value)
                End Set
            End Property
            Public Function Is_a_addressNull() As Boolean
                Return IsNull("_a_address")
            End Function
            Public Sub Set_a_addressNull()
                SetNull("_a_address")
            End Sub
            Public Property _post_index As String
                Get
                    Return GetValue(Of String)("_post_index")
                End Get
                Set(ByVal value As String)
                    SetValue("_post_index", value)
                End Set
            End Property
            Public Function Is_post_indexNull() As Boolean
                Return IsNull("_post_index")
            End Function
            Public Sub Set_post_indexNull()
                SetNull("_post_index")
            End Sub
            Public Property _region1 As String
                Get
                    Return GetValue(Of String)("_region1")
                End Get
                Set(ByVal value As String)
                    SetValue("_region1", value)
                End Set
            End Property
            Public Function Is_region1Null() As Boolean
                Return IsNull("_region1")
            End Function
            Public Sub Set_region1Null()
                SetNull("_region1")
            End Sub
        End Class

        ''' <summary>
        ''' Holds one row per claim: stored columns run from claim_id to is_archive, computed ones
        ''' from _name to _exclude_reason. registry_id matches a CreditorRegistry row of the same
        ''' DataSet by value. The creditor's line for a claim is therefore found with
        ''' CreditorRegistry.FindByregistry_id(row.registry_id).
        ''' </summary>
        Public Class CreditorClaimDataTable
            Inherits TypedTable(Of CreditorClaimRow)

            Public Sub New()
                MyBase.New("CreditorClaim", "CreditorClaim")
                ' claim_id is the only column added with True and is what FindByclaim_id looks up.
                ' History and pledge rows refer back to a claim through their own claim_id column.
                AddColumn("claim_id", GetType(Guid), True)
                ' registry_id is a plain Guid, so a claim may name a line that is not loaded;
                ' CreditorRegistry.FindByregistry_id then returns Nothing.
                AddColumn("registry_id", GetType(Guid))
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("man_proc_team_id", GetType(Guid))
                AddColumn("claim_no", GetType(Long))
                AddColumn("number_line", GetType(Long))
                ' commitment holds text and commitment_id a Guid. They are separate columns, and
                ' nothing here keeps them consistent.
                AddColumn("commitment", GetType(String))
                AddColumn("commitment_id", GetType(Guid))
                AddColumn("claim", GetType(String))
                AddColumn("reason", GetType(String))
                AddColumn("note", GetType(String))
                AddColumn("comment", GetType(String))
                ' claim_sum is the stored Decimal amount. The paid and remaining amounts are not
                ' stored in this table; they arrive in the computed _sum_paid and _sum_rest.
                AddColumn("claim_sum", GetType(Decimal))
                ' claim_date, date_in, receipt_date, exclude_date, save_changed_date and
                ' datetime_added are separate DateTime columns. Each can be empty on its own and
                ' has its own Is...Null test.
                AddColumn("claim_date", GetType(DateTime))
                AddColumn("date_in", GetType(DateTime))
                AddColumn("receipt_date", GetType(DateTime))
                ' include is a stored Boolean apart from status, exclude_date, exclude_reason and
                ' the computed __exclude; nothing in this table ties them together.
                AddColumn("include", GetType(Boolean))
                AddColumn("exclude_date", GetType(DateTime))
                AddColumn("exclude_reason", GetType(String))
                AddColumn("save_changed_date", GetType(DateTime))
                AddColumn("datetime_added", GetType(DateTime))
                ' status is an Integer. Compare it with
                ' CreditorClaimStatus.ExcludeFromProcRegistry, whose value is 1, and use
                ' IsstatusNull for the empty case.
                AddColumn("status", GetType(Integer))
                ' claim_group_id and prev_group_id are Guids. The computed _have_group_id is a
                ' separate Boolean and is not worked out from claim_group_id in this class.
                AddColumn("claim_group_id", GetType(Guid))
                AddColumn("prev_group_id", GetType(Guid))
                AddColumn("claim_ref_id", GetType(Guid))
                AddColumn("transaction_id", GetType(Guid))
                AddColumn("casebook_doc_id", GetType(Guid))
                AddColumn("building_id", GetType(Guid))
                AddColumn("building_info", GetType(String))
                ' AddColumn returns the new column, so DefaultValue is set on it directly. Rows
                ' created afterwards get 0 in building_sum and building_rest instead of starting
                ' empty.
                AddColumn("building_sum", GetType(Decimal)).DefaultValue = 0D
                AddColumn("building_rest", GetType(Decimal)).DefaultValue = 0D
                ' canvote and claim_is_note_vote are two stored Booleans, and _non_voting is a
                ' computed third; each is set independently.
                AddColumn("canvote", GetType(Boolean))
                AddColumn("claim_is_note_vote", GetType(Boolean))
                ' perc_rate is a Decimal and perc_period a String; nothing here parses the period
                ' or applies the rate.
                AddColumn("perc_rate", GetType(Decimal))
                AddColumn("perc_period", GetType(String))
                AddColumn("info_about_account_transaction", GetType(String))
                AddColumn("author", GetType(Guid))
                ' root_id, prev_id and next_id link claim versions by value. As in the registry
                ' table, no constraint is added for them.
                AddColumn("root_id", GetType(Guid))
                AddColumn("prev_id", GetType(Guid))
                AddColumn("next_id", GetType(Guid))
                AddColumn("is_archive", GetType(Boolean))
                ' Filled by the queries of the business object, not stored.
                Columns.Add("_name", GetType(String))
                Columns.Add("_contact_id", GetType(Guid))
                Columns.Add("_creditor_no", GetType(Long))
                Columns.Add("_queue", GetType(Byte))
                Columns.Add("_part", GetType(Byte))
                Columns.Add("_queueString", GetType(String))
                ' In this table the paid amount is _sum_paid, while the registry table calls it
                ' _paid_sum. Code shared between the two tables must use each table's own name.
                Columns.Add("_sum_paid", GetType(Decimal))
                Columns.Add("_sum_rest", GetType(Decimal))
                Columns.Add("_paid_percent", GetType(Decimal))
                Columns.Add("_rest_percent", GetType(Decimal))
                ' Test Is_last_payment_dateNull before reading, since a DateTime property cannot
                ' show an empty column.
                Columns.Add("_last_payment_date", GetType(DateTime))
                Columns.Add("_have_group_id", GetType(Boolean))
                ' __exclude has two underscores and is a column separate from include and from
                ' _exclude_reason; a name with one underscore does not reach it.
                Columns.Add("__exclude", GetType(Boolean))
                Columns.Add("_is_hist", GetType(Boolean))
                Columns.Add("_non_voting", GetType(Boolean))
                ' _exclude_reason is computed and exclude_reason is stored. They are two columns,
                ' so writing exclude_reason does not change _exclude_reason.
                Columns.Add("_exclude_reason", GetType(String))
            End Sub

            ''' <summary>
            ''' The new row gets 0 in building_sum and building_rest from their defaults, and it
            ''' stays outside Rows until AddCreditorClaimRow.
            ''' </summary>
            Public Function NewCreditorClaimRow() As CreditorClaimRow
                Return NewTypedRow()
            End Function

            Public Sub AddCreditorClaimRow(ByVal row As CreditorClaimRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Like the registry table's remover, this leaves no deleted row behind. No relation is
            ''' set up in this file, so history and pledge rows with this claim_id are not removed
            ''' with it.
            ''' </summary>
            Public Sub RemoveCreditorClaimRow(ByVal row As CreditorClaimRow)
                Rows.Remove(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no claim has this claim_id.
            ''' </summary>
            Public Function FindByclaim_id(ByVal claim_id As Guid) As CreditorClaimRow
                Return CType(Rows.Find(claim_id), CreditorClaimRow)
            End Function
        End Class

        ''' <summary>
        ''' The properties follow the column order exactly, claim_id first and _exclude_reason last,
        ''' with the column-less state after them. A new column therefore needs its property at the
        ''' same place, or the export's pairing by position shifts.
        ''' </summary>
        Public Class CreditorClaimRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property claim_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_id", value)
                End Set
            End Property
            Public Function Isclaim_idNull() As Boolean
                Return IsNull("claim_id")
            End Function
            Public Sub Setclaim_idNull()
                SetNull("claim_id")
            End Sub
            Public Property registry_id As Guid
                Get
                    Return GetValue(Of Guid)("registry_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("registry_id", value)
                End Set
            End Property
            Public Function Isregistry_idNull() As Boolean
                Return IsNull("registry_id")
            End Function
            Public Sub Setregistry_idNull()
                SetNull("registry_id")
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
            Public Property man_proc_team_id As Guid
                Get
                    Return GetValue(Of Guid)("man_proc_team_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("man_proc_team_id", value)
                End Set
            End Property
            Public Function Isman_proc_team_idNull() As Boolean
                Return IsNull("man_proc_team_id")
            End Function
            Public Sub Setman_proc_team_idNull()
                SetNull("man_proc_team_id")
            End Sub
            Public Property claim_no As Long
                Get
                    Return GetValue(Of Long)("claim_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("claim_no", value)
                End Set
            End Property
            Public Function Isclaim_noNull() As Boolean
                Return IsNull("claim_no")
            End Function
            Public Sub Setclaim_noNull()
                SetNull("claim_no")
            End Sub
            Public Property number_line As Long
                Get
                    Return GetValue(Of Long)("number_line")
                End Get
                Set(ByVal value As Long)
                    SetValue("number_line", value)
                End Set
            End Property
            Public Function Isnumber_lineNull() As Boolean
                Return IsNull("number_line")
            End Function
            Public Sub Setnumber_lineNull()
                SetNull("number_line")
            End Sub
            Public Property commitment As String
                Get
                    Return GetValue(Of String)("commitment")
                End Get
                Set(ByVal value As String)
                    SetValue("commitment", value)
                End Set
            End Property
            Public Function IscommitmentNull() As Boolean
                Return IsNull("commitment")
            End Function
            Public Sub SetcommitmentNull()
                SetNull("commitment")
            End Sub
            Public Property commitment_id As Guid
                Get
                    Return GetValue(Of Guid)("commitment_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("commitment_id", value)
                End Set
            End Property
            Public Function Iscommitment_idNull() As Boolean
                Return IsNull("commitment_id")
            End Function
            Public Sub Setcommitment_idNull()
                SetNull("commitment_id")
            End Sub
            Public Property claim As String
                Get
                    Return GetValue(Of String)("claim")
                End Get
                Set(ByVal value As String)
                    SetValue("claim", value)
                End Set
            End Property
            Public Function IsclaimNull() As Boolean
                Return IsNull("claim")
            End Function
            Public Sub SetclaimNull()
                SetNull("claim")
            End Sub
            Public Property reason As String
                Get
                    Return GetValue(Of String)("reason")
                End Get
                Set(ByVal value As String)
                    SetValue("reason", value)
                End Set
            End Property
            Public Function IsreasonNull() As Boolean
                Return IsNull("reason")
            End Function
            Public Sub SetreasonNull()
                SetNull("reason")
            End Sub
            Public Property note As String
                Get
                    Return GetValue(Of String)("note")
                End Get
                Set(ByVal value As String)
                    SetValue("note", value)
                End Set
            End Property
            Public Function IsnoteNull() As Boolean
                Return IsNull("note")
            End Function
            Public Sub SetnoteNull()
                SetNull("note")
            End Sub
            Public Property comment As String
                Get
                    Return GetValue(Of String)("comment")
                End Get
                Set(ByVal value As String)
                    SetValue("comment", value)
                End Set
            End Property
            Public Function IscommentNull() As Boolean
                Return IsNull("comment")
            End Function
            Public Sub SetcommentNull()
                SetNull("comment")
            End Sub
            ''' <summary>
            ''' Decimal has no null, so a claim without a stored sum is told apart only by
            ''' Isclaim_sumNull.
            ''' </summary>
            Public Property claim_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("claim_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("claim_sum", value)
                End Set
            End Property
            Public Function Isclaim_sumNull() As Boolean
                Return IsNull("claim_sum")
            End Function
            Public Sub Setclaim_sumNull()
                SetNull("claim_sum")
            End Sub
            Public Property claim_date As DateTime
                Get
                    Return GetValue(Of DateTime)("claim_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("claim_date", value)
                End Set
            End Property
            Public Function Isclaim_dateNull() As Boolean
                Return IsNull("claim_date")
            End Function
            Public Sub Setclaim_dateNull()
                SetNull("claim_date")
            End Sub
            Public Property date_in As DateTime
                Get
                    Return GetValue(Of DateTime)("date_in")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_in", value)
                End Set
            End Property
            Public Function Isdate_inNull() As Boolean
                Return IsNull("date_in")
            End Function
            Public Sub Setdate_inNull()
                SetNull("date_in")
            End Sub
            Public Property receipt_date As DateTime
                Get
                    Return GetValue(Of DateTime)("receipt_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("receipt_date", value)
                End Set
            End Property
            Public Function Isreceipt_dateNull() As Boolean
                Return IsNull("receipt_date")
            End Function
            Public Sub Setreceipt_dateNull()
                SetNull("receipt_date")
            End Sub
            ''' <summary>
            ''' include has three states, True, False and empty, and only IsincludeNull finds the
            ''' last.
            ''' </summary>
            Public Property include As Boolean
                Get
                    Return GetValue(Of Boolean)("include")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("include", value)
                End Set
            End Property
            Public Function IsincludeNull() As Boolean
                Return IsNull("include")
            End Function
            Public Sub SetincludeNull()
                SetNull("include")
            End Sub
            Public Property exclude_date As DateTime
                Get
                    Return GetValue(Of DateTime)("exclude_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("exclude_date", value)
                End Set
            End Property
            Public Function Isexclude_dateNull() As Boolean
                Return IsNull("exclude_date")
            End Function
            Public Sub Setexclude_dateNull()
                SetNull("exclude_date")
            End Sub
            Public Property exclude_reason As String
                Get
                    Return GetValue(Of String)("exclude_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("exclude_reason", value)
                End Set
            End Property
            Public Function Isexclude_reasonNull() As Boolean
                Return IsNull("exclude_reason")
            End Function
            Public Sub Setexclude_reasonNull()
                SetNull("exclude_reason")
            End Sub
            Public Property save_changed_date As DateTime
                Get
                    Return GetValue(Of DateTime)("save_changed_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("save_changed_date", value)
                End Set
            End Property
            Public Function Issave_changed_dateNull() As Boolean
                Return IsNull("save_changed_date")
            End Function
            Public Sub Setsave_changed_dateNull()
                SetNull("save_changed_date")
            End Sub
            Public Property datetime_added As DateTime
                Get
                    Return GetValue(Of DateTime)("datetime_added")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("datetime_added", value)
                End Set
            End Property
            Public Function Isdatetime_addedNull() As Boolean
                Return IsNull("datetime_added")
            End Function
            Public Sub Setdatetime_addedNull()
                SetNull("datetime_added")
            End Sub
            ''' <summary>
            ''' Read IsstatusNull first: an empty status and a stored number are different cases,
            ''' and the Integer this property returns cannot show the difference.
            ''' </summary>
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
            Public Property claim_group_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_group_id", value)
                End Set
            End Property
            Public Function Isclaim_group_idNull() As Boolean
                Return IsNull("claim_group_id")
            End Function
            Public Sub Setclaim_group_idNull()
                SetNull("claim_group_id")
            End Sub
            Public Property prev_group_id As Guid
                Get
                    Return GetValue(Of Guid)("prev_group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("prev_group_id", value)
                End Set
            End Property
            Public Function Isprev_group_idNull() As Boolean
                Return IsNull("prev_group_id")
            End Function
            Public Sub Setprev_group_idNull()
                SetNull("prev_group_id")
            End Sub
            Public Property claim_ref_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_ref_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_ref_id", value)
                End Set
            End Property
            Public Function Isclaim_ref_idNull() As Boolean
                Return IsNull("claim_ref_id")
            End Function
            Public Sub Setclaim_ref_idNull()
                SetNull("claim_ref_id")
            End Sub
            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Function Istransaction_idNull() As Boolean
                Return IsNull("transaction_id")
            End Function
            Public Sub Settransaction_idNull()
                SetNull("transaction_id")
            End Sub
            Public Property casebook_doc_id As Guid
                Get
                    Return GetValue(Of Guid)("casebook_doc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("casebook_doc_id", value)
                End Set
            End Property
            Public Function Iscasebook_doc_idNull() As Boolean
                Return IsNull("casebook_doc_id")
            End Function
            Public Sub Setcasebook_doc_idNull()
                SetNull("casebook_doc_id")
            End Sub
            Public Property building_id As Guid
                Get
                    Return GetValue(Of Guid)("building_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("building_id", value)
                End Set
            End Property
            Public Function Isbuilding_idNull() As Boolean
                Return IsNull("building_id")
            End Function
            Public Sub Setbuilding_idNull()
                SetNull("building_id")
            End Sub
            Public Property building_info As String
                Get
                    Return GetValue(Of String)("building_info")
                End Get
                Set(ByVal value As String)
                    SetValue("building_info", value)
                End Set
            End Property
            Public Function Isbuilding_infoNull() As Boolean
                Return IsNull("building_info")
            End Function
            Public Sub Setbuilding_infoNull()
                SetNull("building_info")
            End Sub
            ''' <summary>
            ''' Starts at 0 from the column default; Setbuilding_sumNull can still empty it.
            ''' </summary>
            Public Property building_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("building_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("building_sum", value)
                End Set
            End Property
            Public Function Isbuilding_sumNull() As Boolean
                Return IsNull("building_sum")
            End Function
            Public Sub Setbuilding_sumNull()
                SetNull("building_sum")
            End Sub
            ''' <summary>
            ''' Like building_sum it starts at 0. The two columns are separate, and neither is
            ''' derived from the other here.
            ''' </summary>
            Public Property building_rest As Decimal
                Get
                    Return GetValue(Of Decimal)("building_rest")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("building_rest", value)
                End Set
            End Property
            Public Function Isbuilding_restNull() As Boolean
                Return IsNull("building_rest")
            End Function
            Public Sub Setbuilding_restNull()
                SetNull("building_rest")
            End Sub
            Public Property canvote As Boolean
                Get
                    Return GetValue(Of Boolean)("canvote")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("canvote", value)
                End Set
            End Property
            Public Function IscanvoteNull() As Boolean
                Return IsNull("canvote")
            End Function
            Public Sub SetcanvoteNull()
                SetNull("canvote")
            End Sub
            Public Property claim_is_note_vote As Boolean
                Get
                    Return GetValue(Of Boolean)("claim_is_note_vote")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("claim_is_note_vote", value)
                End Set
            End Property
            Public Function Isclaim_is_note_voteNull() As Boolean
                Return IsNull("claim_is_note_vote")
            End Function
            Public Sub Setclaim_is_note_voteNull()
                SetNull("claim_is_note_vote")
            End Sub
            Public Property perc_rate As Decimal
                Get
                    Return GetValue(Of Decimal)("perc_rate")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("perc_rate", value)
                End Set
            End Property
            Public Function Isperc_rateNull() As Boolean
                Return IsNull("perc_rate")
            End Function
            Public Sub Setperc_rateNull()
                SetNull("perc_rate")
            End Sub
            Public Property perc_period As String
                Get
                    Return GetValue(Of String)("perc_period")
                End Get
                Set(ByVal value As String)
                    SetValue("perc_period", value)
                End Set
            End Property
            Public Function Isperc_periodNull() As Boolean
                Return IsNull("perc_period")
            End Function
            Public Sub Setperc_periodNull()
                SetNull("perc_period")
            End Sub
            Public Property info_about_account_transaction As String
                Get
                    Return GetValue(Of String)("info_about_account_transaction")
                End Get
                Set(ByVal value As String)
                    SetValue("info_about_account_transaction", value)
                End Set
            End Property
            Public Function Isinfo_about_account_transactionNull() As Boolean
                Return IsNull("info_about_account_transaction")
            End Function
            Public Sub Setinfo_about_account_transactionNull()
                SetNull("info_about_account_transaction")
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
            Public Property root_id As Guid
                Get
                    Return GetValue(Of Guid)("root_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("root_id", value)
                End Set
            End Property
            Public Function Isroot_idNull() As Boolean
                Return IsNull("root_id")
            End Function
            Public Sub Setroot_idNull()
                SetNull("root_id")
            End Sub
            Public Property prev_id As Guid
                Get
                    Return GetValue(Of Guid)("prev_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("prev_id", value)
                End Set
            End Property
            Public Function Isprev_idNull() As Boolean
                Return IsNull("prev_id")
            End Function
            Public Sub Setprev_idNull()
                SetNull("prev_id")
            End Sub
            Public Property next_id As Guid
                Get
                    Return GetValue(Of Guid)("next_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("next_id", value)
                End Set
            End Property
            Public Function Isnext_idNull() As Boolean
                Return IsNull("next_id")
            End Function
            Public Sub Setnext_idNull()
                SetNull("next_id")
            End Sub
            Public Property is_archive As Boolean
                Get
                    Return GetValue(Of Boolean)("is_archive")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_archive", value)
                End Set
            End Property
            Public Function Isis_archiveNull() As Boolean
                Return IsNull("is_archive")
            End Function
            Public Sub Setis_archiveNull()
                SetNull("is_archive")
            End Sub
            ''' <summary>
            ''' From here on, the properties cover the computed columns, in the order they were
            ''' added after is_archive.
            ''' </summary>
            Public Property _name As String
                Get
                    Return GetValue(Of String)("_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_name", value)
                End Set
            End Property
            Public Function Is_nameNull() As Boolean
                Return IsNull("_name")
            End Function
            Public Sub Set_nameNull()
                SetNull("_name")
            End Sub
            Public Property _contact_id As Guid
                Get
                    Return GetValue(Of Guid)("_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("_contact_id", value)
                End Set
            End Property
            Public Function Is_contact_idNull() As Boolean
                Return IsNull("_contact_id")
            End Function
            Public Sub Set_contact_idNull()
                SetNull("_contact_id")
            End Sub
            Public Property _creditor_no As Long
                Get
                    Return GetValue(Of Long)("_creditor_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_creditor_no", value)
                End Set
            End Property
            Public Function Is_creditor_noNull() As Boolean
                Return IsNull("_creditor_no")
            End Function
            Public Sub Set_creditor_noNull()
                SetNull("_creditor_no")
            End Sub
            Public Property _queue As Byte
                Get
                    Return GetValue(Of Byte)("_queue")
                End Get
                Set(ByVal value As Byte)
                    SetValue("_queue", value)
                End Set
            End Property
            Public Function Is_queueNull() As Boolean
                Return IsNull("_queue")
            End Function
            Public Sub Set_queueNull()
                SetNull("_queue")
            End Sub
            Public Property _part As Byte
                Get
                    Return GetValue(Of Byte)("_part")
                End Get
                Set(ByVal value As Byte)
                    SetValue("_part", value)
                End Set
            End Property
            Public Function Is_partNull() As Boolean
                Return IsNull("_part")
            End Function
            Public Sub Set_partNull()
                SetNull("_part")
            End Sub
            Public Property _queueString As String
                Get
                    Return GetValue(Of String)("_queueString")
                End Get
                Set(ByVal value As String)
                    SetValue("_queueString", value)
                End Set
            End Property
            Public Function Is_queueStringNull() As Boolean
                Return IsNull("_queueString")
            End Function
            Public Sub Set_queueStringNull()
                SetNull("_queueString")
            End Sub
            Public Property _sum_paid As Decimal
                Get
                    Return GetValue(Of Decimal)("_sum_paid")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_sum_paid", value)
                End Set
            End Property
            Public Function Is_sum_paidNull() As Boolean
                Return IsNull("_sum_paid")
            End Function
            Public Sub Set_sum_paidNull()
                SetNull("_sum_paid")
            End Sub
            Public Property _sum_rest As Decimal
                Get
                    Return GetValue(Of Decimal)("_sum_rest")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_sum_rest", value)
                End Set
            End Property
            Public Function Is_sum_restNull() As Boolean
                Return IsNull("_sum_rest")
            End Function
            Public Sub Set_sum_restNull()
                SetNull("_sum_rest")
            End Sub
            Public Property _paid_percent As Decimal
                Get
                    Return GetValue(Of Decimal)("_paid_percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_paid_percent", value)
                End Set
            End Property
            Public Function Is_paid_percentNull() As Boolean
                Return IsNull("_paid_percent")
            End Function
            Public Sub Set_paid_percentNull()
                SetNull("_paid_percent")
            End Sub
            Public Property _rest_percent As Decimal
                Get
                    Return GetValue(Of Decimal)("_rest_percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_rest_percent", value)
                End Set
            End Property
            Public Function Is_rest_percentNull() As Boolean
                Return IsNull("_rest_percent")
            End Function
            Public Sub Set_rest_percentNull()
                SetNull("_rest_percent")
            End Sub
            Public Property _last_payment_date As DateTime
                Get
                    Return GetValue(Of DateTime)("_last_payment_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("_last_payment_date", value)
                End Set
            End Property
            Public Function Is_last_payment_dateNull() As Boolean
                Return IsNull("_last_payment_date")
            End Function
            Public Sub Set_last_payment_dateNull()
                SetNull("_last_payment_date")
            End Sub
            Public Property _have_group_id As Boolean
                Get
                    Return GetValue(Of Boolean)("_have_group_id")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_have_group_id", value)
                End Set
            End Property
            Public Function Is_have_group_idNull() As Boolean
                Return IsNull("_have_group_id")
            End Function
            Public Sub Set_have_group_idNull()
                SetNull("_have_group_id")
            End Sub
            Public Property __exclude As Boolean
                Get
                    Return GetValue(Of Boolean)("__exclude")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("__exclude", value)
                End Set
            End Property
            Public Function Is__excludeNull() As Boolean
                Return IsNull("__exclude")
            End Function
            Public Sub Set__excludeNull()
                SetNull("__exclude")
            End Sub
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
            Public Property _non_voting As Boolean
                Get
                    Return GetValue(Of Boolean)("_non_voting")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_non_voting", value)
                End Set
            End Property
            Public Function Is_non_votingNull() As Boolean
                Return IsNull("_non_voting")
            End Function
            Public Sub Set_non_votingNull()
                SetNull("_non_voting")
            End Sub
            Public Property _exclude_reason As String
                Get
                    Return GetValue(Of String)("_exclude_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("_exclude_reason", value)
                End Set
            End Property
            Public Function Is_exclude_reasonNull() As Boolean
                Return IsNull("_exclude_reason")
            End Function
            ''' <summary>The queue of a current claim (11-15) as a bit (1, 2, 4, 8, 16; 0 for registry claims), as 004's QueueRegistryCur tests it. Not a column, it comes after them: the procedure's export pairs the properties with the row's values by position.</summary>
            Public ReadOnly Property state As Integer
                Get
                    ' OrElse stops before _queue is read when the column is empty. Values below 11
                    ' or above 15, such as 10 or 16, also give 0.
                    If Is_queueNull() OrElse _queue < 11 OrElse _queue > 15 Then Return 0
                    ' The subtraction runs only after the range test, so it yields 0 to 4: _queue
                    ' 13 gives 1 << 2 = 4, and 15 gives 1 << 4 = 16. Byte minus the Integer 11 is
                    ' computed as Integer.
                    Return 1 << (_queue - 11)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Rows hang off a claim through claim_id, and no relation is set up here, so a claim's
        ''' history is every row whose claim_id equals it. sum_rest is the only stored column given
        ''' a default.
        ''' </summary>
        Public Class CreditorClaimHistoryDataTable
            Inherits TypedTable(Of CreditorClaimHistoryRow)

            Public Sub New()
                MyBase.New("CreditorClaimHistory", "CreditorClaimHistory")
                ' hist_id is the only column added with True and is the key FindByhist_id
                ' searches.
                AddColumn("hist_id", GetType(Guid), True)
                ' claim_id holds the claim_id of a CreditorClaim row. A history row may name a
                ' claim that is not loaded, in which case CreditorClaim.FindByclaim_id returns
                ' Nothing.
                AddColumn("claim_id", GetType(Guid))
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("number_line", GetType(Long))
                AddColumn("date_in", GetType(DateTime))
                ' date_in and date_paid are two DateTime columns, and either can be empty on its
                ' own.
                AddColumn("date_paid", GetType(DateTime))
                AddColumn("sum_paid", GetType(Decimal))
                ' With a default of 0, a new history row starts with sum_rest at 0 rather than
                ' empty.
                AddColumn("sum_rest", GetType(Decimal)).DefaultValue = 0D
                ' The claim cards read root_id by position (8 here, 7 in the pledges' table).
                AddColumn("root_id", GetType(Guid))
                AddColumn("percent", GetType(Decimal))
                AddColumn("comment", GetType(String))
                AddColumn("note", GetType(String))
                ' link_to_next is a String, not the Guid next_id. It is a separate column and is
                ' not kept in step with next_id here.
                AddColumn("link_to_next", GetType(String))
                AddColumn("outcome_id", GetType(Guid))
                AddColumn("transaction_id", GetType(Guid))
                AddColumn("merge_id", GetType(Guid))
                AddColumn("prev_id", GetType(Guid))
                AddColumn("next_id", GetType(Guid))
                AddColumn("is_archive", GetType(Boolean))
                ' Filled by the queries of the business object, not stored.
                Columns.Add("_claim_no", GetType(Long))
                Columns.Add("_contact_id", GetType(Guid))
                Columns.Add("_creditor_no", GetType(Long))
                Columns.Add("_creditor_ref", GetType(String))
                Columns.Add("_exclude_date", GetType(DateTime))
                Columns.Add("_exclude_reason", GetType(String))
            End Sub

            ''' <summary>
            ''' sum_rest starts at 0 from its default, and the row joins Rows only through
            ''' AddCreditorClaimHistoryRow.
            ''' </summary>
            Public Function NewCreditorClaimHistoryRow() As CreditorClaimHistoryRow
                Return NewTypedRow()
            End Function

            Public Sub AddCreditorClaimHistoryRow(ByVal row As CreditorClaimHistoryRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Removes the row without leaving a deleted row, so no change record of the removal
            ''' remains for an update.
            ''' </summary>
            Public Sub RemoveCreditorClaimHistoryRow(ByVal row As CreditorClaimHistoryRow)
                Rows.Remove(row)
            End Sub

            Public Function FindByhist_id(ByVal hist_id As Guid) As CreditorClaimHistoryRow
                Return CType(Rows.Find(hist_id), CreditorClaimHistoryRow)
            End Function
        End Class

        ''' <summary>
        ''' The properties follow the columns in order, hist_id first and _exclude_reason last, so a
        ''' new column needs its property at the matching place, ahead of transaction_sum.
        ''' </summary>
        Public Class CreditorClaimHistoryRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property hist_id As Guid
                Get
                    Return GetValue(Of Guid)("hist_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("hist_id", value)
                End Set
            End Property
            Public Function Ishist_idNull() As Boolean
                Return IsNull("hist_id")
            End Function
            Public Sub Sethist_idNull()
                SetNull("hist_id")
            End Sub
            Public Property claim_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_id", value)
                End Set
            End Property
            Public Function Isclaim_idNull() As Boolean
                Return IsNull("claim_id")
            End Function
            Public Sub Setclaim_idNull()
                SetNull("claim_id")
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
            Public Property number_line As Long
                Get
                    Return GetValue(Of Long)("number_line")
                End Get
                Set(ByVal value As Long)
                    SetValue("number_line", value)
                End Set
            End Property
            Public Function Isnumber_lineNull() As Boolean
                Return IsNull("number_line")
            End Function
            Public Sub Setnumber_lineNull()
                SetNull("number_line")
            End Sub
            Public Property date_in As DateTime
                Get
                    Return GetValue(Of DateTime)("date_in")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_in", value)
                End Set
            End Property
            Public Function Isdate_inNull() As Boolean
                Return IsNull("date_in")
            End Function
            Public Sub Setdate_inNull()
                SetNull("date_in")
            End Sub
            Public Property date_paid As DateTime
                Get
                    Return GetValue(Of DateTime)("date_paid")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_paid", value)
                End Set
            End Property
            Public Function Isdate_paidNull() As Boolean
                Return IsNull("date_paid")
            End Function
            Public Sub Setdate_paidNull()
                SetNull("date_paid")
            End Sub
            ''' <summary>
            ''' This property maps nothing: transaction_sum is the reader that turns an empty
            ''' sum_paid into 0.
            ''' </summary>
            Public Property sum_paid As Decimal
                Get
                    Return GetValue(Of Decimal)("sum_paid")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("sum_paid", value)
                End Set
            End Property
            Public Function Issum_paidNull() As Boolean
                Return IsNull("sum_paid")
            End Function
            Public Sub Setsum_paidNull()
                SetNull("sum_paid")
            End Sub
            Public Property sum_rest As Decimal
                Get
                    Return GetValue(Of Decimal)("sum_rest")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("sum_rest", value)
                End Set
            End Property
            Public Function Issum_restNull() As Boolean
                Return IsNull("sum_rest")
            End Function
            Public Sub Setsum_restNull()
                SetNull("sum_rest")
            End Sub
            Public Property root_id As Guid
                Get
                    Return GetValue(Of Guid)("root_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("root_id", value)
                End Set
            End Property
            Public Function Isroot_idNull() As Boolean
                Return IsNull("root_id")
            End Function
            Public Sub Setroot_idNull()
                SetNull("root_id")
            End Sub
            Public Property percent As Decimal
                Get
                    Return GetValue(Of Decimal)("percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("percent", value)
                End Set
            End Property
            Public Function IspercentNull() As Boolean
                Return IsNull("percent")
            End Function
            Public Sub SetpercentNull()
                SetNull("percent")
            End Sub
            Public Property comment As String
                Get
                    Return GetValue(Of String)("comment")
                End Get
                Set(ByVal value As String)
                    SetValue("comment", value)
                End Set
            End Property
            Public Function IscommentNull() As Boolean
                Return IsNull("comment")
            End Function
            Public Sub SetcommentNull()
                SetNull("comment")
            End Sub
            Public Property note As String
                Get
                    Return GetValue(Of String)("note")
                End Get
                Set(ByVal value As String)
                    SetValue("note", value)
                End Set
            End Property
            Public Function IsnoteNull() As Boolean
                Return IsNull("note")
            End Function
            Public Sub SetnoteNull()
                SetNull("note")
            End Sub
            Public Property link_to_next As String
                Get
                    Return GetValue(Of String)("link_to_next")
                End Get
                Set(ByVal value As String)
                    SetValue("link_to_next", value)
                End Set
            End Property
            Public Function Islink_to_nextNull() As Boolean
                Return IsNull("link_to_next")
            End Function
            Public Sub Setlink_to_nextNull()
                SetNull("link_to_next")
            End Sub
            Public Property outcome_id As Guid
                Get
                    Return GetValue(Of Guid)("outcome_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("outcome_id", value)
                End Set
            End Property
            Public Function Isoutcome_idNull() As Boolean
                Return IsNull("outcome_id")
            End Function
            Public Sub Setoutcome_idNull()
                SetNull("outcome_id")
            End Sub
            Public Property transaction_id As Guid
                Get
                    Return GetValue(Of Guid)("transaction_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("transaction_id", value)
                End Set
            End Property
            Public Function Istransaction_idNull() As Boolean
                Return IsNull("transaction_id")
            End Function
            Public Sub Settransaction_idNull()
                SetNull("transaction_id")
            End Sub
            Public Property merge_id As Guid
                Get
                    Return GetValue(Of Guid)("merge_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("merge_id", value)
                End Set
            End Property
            Public Function Ismerge_idNull() As Boolean
                Return IsNull("merge_id")
            End Function
            Public Sub Setmerge_idNull()
                SetNull("merge_id")
            End Sub
            Public Property prev_id As Guid
                Get
                    Return GetValue(Of Guid)("prev_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("prev_id", value)
                End Set
            End Property
            Public Function Isprev_idNull() As Boolean
                Return IsNull("prev_id")
            End Function
            Public Sub Setprev_idNull()
                SetNull("prev_id")
            End Sub
            Public Property next_id As Guid
                Get
                    Return GetValue(Of Guid)("next_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("next_id", value)
                End Set
            End Property
            Public Function Isnext_idNull() As Boolean
                Return IsNull("next_id")
            End Function
            Public Sub Setnext_idNull()
                SetNull("next_id")
            End Sub
            Public Property is_archive As Boolean
                Get
                    Return GetValue(Of Boolean)("is_archive")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_archive", value)
                End Set
            End Property
            Public Function Isis_archiveNull() As Boolean
                Return IsNull("is_archive")
            End Function
            Public Sub Setis_archiveNull()
                SetNull("is_archive")
            End Sub
            Public Property _claim_no As Long
                Get
                    Return GetValue(Of Long)("_claim_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_claim_no", value)
                End Set
            End Property
            Public Function Is_claim_noNull() As Boolean
                Return IsNull("_claim_no")
            End Function
            Public Sub Set_claim_noNull()
                SetNull("_claim_no")
            End Sub
            Public Property _contact_id As Guid
                Get
                    Return GetValue(Of Guid)("_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("_contact_id", value)
                End Set
            End Property
            Public Function Is_contact_idNull() As Boolean
                Return IsNull("_contact_id")
            End Function
            Public Sub Set_contact_idNull()
                SetNull("_contact_id")
            End Sub
            Public Property _creditor_no As Long
                Get
                    Return GetValue(Of Long)("_creditor_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_creditor_no", value)
                End Set
            End Property
            Public Function Is_creditor_noNull() As Boolean
                Return IsNull("_creditor_no")
            End Function
            Public Sub Set_creditor_noNull()
                SetNull("_creditor_no")
            End Sub
            Public Property _creditor_ref As String
                Get
                    Return GetValue(Of String)("_creditor_ref")
                End Get
                Set(ByVal value As String)
                    SetValue("_creditor_ref", value)
                End Set
            End Property
            Public Function Is_creditor_refNull() As Boolean
                Return IsNull("_creditor_ref")
            End Function
            Public Sub Set_creditor_refNull()
                SetNull("_creditor_ref")
            End Sub
            Public Property _exclude_date As DateTime
                Get
                    Return GetValue(Of DateTime)("_exclude_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("_exclude_date", value)
                End Set
            End Property
            Public Function Is_exclude_dateNull() As Boolean
                Return IsNull("_exclude_date")
            End Function
            Public Sub Set_exclude_dateNull()
                SetNull("_exclude_date")
            End Sub
            Public Property _exclude_reason As String
                Get
                    Return GetValue(Of String)("_exclude_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("_exclude_reason", value)
                End Set
            End Property
            Public Function Is_exclude_reasonNull() As Boolean
                Return IsNull("_exclude_reason")
            End Function
            Public Sub Set_exclude_reasonNull()
                SetNull("_exclude_reason")
            End Sub
            ' Last, having no column: ProcedureExport pairs the properties before it with the columns by position.
            ''' <summary>What the repayment paid (sum_paid; 0 when empty).</summary>
            Public ReadOnly Property transaction_sum As Decimal
                Get
                    ' If() evaluates only the branch it picks, so sum_paid is not read when the
                    ' column is empty. A row with sum_paid 1500.50 gives 1500.50, and an empty one
                    ' gives 0.
                    Return If(Issum_paidNull(), 0D, sum_paid)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Holds one row per pledge, tied to a claim by claim_id. Stored columns run from pawn_id
        ''' to is_archive, followed by four computed ones.
        ''' </summary>
        Public Class CreditorClaimPawnDataTable
            Inherits TypedTable(Of CreditorClaimPawnRow)

            Public Sub New()
                MyBase.New("CreditorClaimPawn", "CreditorClaimPawn")
                ' pawn_id is the only column added with True and is what FindBypawn_id looks up.
                AddColumn("pawn_id", GetType(Guid), True)
                ' claim_id matches a CreditorClaim row by value only; no relation ties the two
                ' tables in this file.
                AddColumn("claim_id", GetType(Guid))
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("number_line", GetType(Long))
                AddColumn("date_in", GetType(DateTime))
                AddColumn("contract", GetType(String))
                ' pawn_sum is Decimal, and no default is set for it here, unlike building_sum in
                ' the claims table.
                AddColumn("pawn_sum", GetType(Decimal))
                ' Counting pawn_id as 0, root_id sits at index 7. Inserting a column above it
                ' shifts the position the claim cards read.
                AddColumn("root_id", GetType(Guid))
                AddColumn("note", GetType(String))
                AddColumn("prev_id", GetType(Guid))
                AddColumn("next_id", GetType(Guid))
                AddColumn("is_archive", GetType(Boolean))
                ' Filled by the queries of the business object, not stored.
                Columns.Add("_claim_no", GetType(Long))
                Columns.Add("_contact_id", GetType(Guid))
                Columns.Add("_creditor_no", GetType(Long))
                ' _percent is a computed Decimal. Its scale is not fixed here, so readers must
                ' match what the code filling it writes.
                Columns.Add("_percent", GetType(Decimal))
            End Sub

            Public Function NewCreditorClaimPawnRow() As CreditorClaimPawnRow
                ' The row is outside Rows until AddCreditorClaimPawnRow, so FindBypawn_id cannot
                ' return it before then.
                Return NewTypedRow()
            End Function

            Public Sub AddCreditorClaimPawnRow(ByVal row As CreditorClaimPawnRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' As with the other removers, the row leaves at once and no deleted row remains for an
            ''' update to act on.
            ''' </summary>
            Public Sub RemoveCreditorClaimPawnRow(ByVal row As CreditorClaimPawnRow)
                Rows.Remove(row)
            End Sub

            Public Function FindBypawn_id(ByVal pawn_id As Guid) As CreditorClaimPawnRow
                Return CType(Rows.Find(pawn_id), CreditorClaimPawnRow)
            End Function
        End Class

        ''' <summary>
        ''' Typed access to one pledge row. Its properties follow the table's columns in order,
        ''' pawn_id first and _percent last.
        ''' </summary>
        Public Class CreditorClaimPawnRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property pawn_id As Guid
                Get
                    Return GetValue(Of Guid)("pawn_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("pawn_id", value)
                End Set
            End Property
            Public Function Ispawn_idNull() As Boolean
                Return IsNull("pawn_id")
            End Function
            Public Sub Setpawn_idNull()
                SetNull("pawn_id")
            End Sub
            Public Property claim_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("claim_id", value)
                End Set
            End Property
            Public Function Isclaim_idNull() As Boolean
                Return IsNull("claim_id")
            End Function
            Public Sub Setclaim_idNull()
                SetNull("claim_id")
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
            Public Property number_line As Long
                Get
                    Return GetValue(Of Long)("number_line")
                End Get
                Set(ByVal value As Long)
                    SetValue("number_line", value)
                End Set
            End Property
            Public Function Isnumber_lineNull() As Boolean
                Return IsNull("number_line")
            End Function
            Public Sub Setnumber_lineNull()
                SetNull("number_line")
            End Sub
            Public Property date_in As DateTime
                Get
                    Return GetValue(Of DateTime)("date_in")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_in", value)
                End Set
            End Property
            Public Function Isdate_inNull() As Boolean
                Return IsNull("date_in")
            End Function
            Public Sub Setdate_inNull()
                SetNull("date_in")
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
            ''' <summary>
            ''' Decimal has no null, so a pledge without a stored sum is found only through
            ''' Ispawn_sumNull.
            ''' </summary>
            Public Property pawn_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("pawn_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("pawn_sum", value)
                End Set
            End Property
            Public Function Ispawn_sumNull() As Boolean
                Return IsNull("pawn_sum")
            End Function
            Public Sub Setpawn_sumNull()
                SetNull("pawn_sum")
            End Sub
            Public Property root_id As Guid
                Get
                    Return GetValue(Of Guid)("root_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("root_id", value)
                End Set
            End Property
            Public Function Isroot_idNull() As Boolean
                Return IsNull("root_id")
            End Function
            Public Sub Setroot_idNull()
                SetNull("root_id")
            End Sub
            Public Property note As String
                Get
                    Return GetValue(Of String)("note")
                End Get
                Set(ByVal value As String)
                    SetValue("note", value)
                End Set
            End Property
            Public Function IsnoteNull() As Boolean
                Return IsNull("note")
            End Function
            Public Sub SetnoteNull()
                SetNull("note")
            End Sub
            Public Property prev_id As Guid
                Get
                    Return GetValue(Of Guid)("prev_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("prev_id", value)
                End Set
            End Property
            Public Function Isprev_idNull() As Boolean
                Return IsNull("prev_id")
            End Function
            Public Sub Setprev_idNull()
                SetNull("prev_id")
            End Sub
            Public Property next_id As Guid
                Get
                    Return GetValue(Of Guid)("next_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("next_id", value)
                End Set
            End Property
            Public Function Isnext_idNull() As Boolean
                Return IsNull("next_id")
            End Function
            Public Sub Setnext_idNull()
                SetNull("next_id")
            End Sub
            Public Property is_archive As Boolean
                Get
                    Return GetValue(Of Boolean)("is_archive")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_archive", value)
                End Set
            End Property
            Public Function Isis_archiveNull() As Boolean
                Return IsNull("is_archive")
            End Function
            Public Sub Setis_archiveNull()
                SetNull("is_archive")
            End Sub
            Public Property _claim_no As Long
                Get
                    Return GetValue(Of Long)("_claim_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_claim_no", value)
                End Set
            End Property
            Public Function Is_claim_noNull() As Boolean
                Return IsNull("_claim_no")
            End Function
            Public Sub Set_claim_noNull()
                SetNull("_claim_no")
            End Sub
            Public Property _contact_id As Guid
                Get
                    Return GetValue(Of Guid)("_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("_contact_id", value)
                End Set
            End Property
            Public Function Is_contact_idNull() As Boolean
                Return IsNull("_contact_id")
            End Function
            Public Sub Set_contact_idNull()
                SetNull("_contact_id")
            End Sub
            Public Property _creditor_no As Long
                Get
                    Return GetValue(Of Long)("_creditor_no")
                End Get
                Set(ByVal value As Long)
                    SetValue("_creditor_no", value)
                End Set
            End Property
            Public Function Is_creditor_noNull() As Boolean
                Return IsNull("_creditor_no")
            End Function
            Public Sub Set_creditor_noNull()
                SetNull("_creditor_no")
            End Sub
            Public Property _percent As Decimal
                Get
                    Return GetValue(Of Decimal)("_percent")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("_percent", value)
                End Set
            End Property
            Public Function Is_percentNull() As Boolean
                Return IsNull("_percent")
            End Function
            Public Sub Set_percentNull()
                SetNull("_percent")
            End Sub
        End Class

    End Class

End Namespace
