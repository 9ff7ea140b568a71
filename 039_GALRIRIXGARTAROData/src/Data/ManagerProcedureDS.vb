' Keeps manager-procedure records in memory as a typed ADO.NET DataSet. The constructor creates
' one ManagerProcedureDataTable, and the ManagerProcedure property fetches it back by name. The
' table's constructor fixes every column's name, type and order. Rows come from
' NewManagerProcedureRow, are filled through ManagerProcedureRow's typed properties, and are put
' into the table by AddManagerProcedureRow. Each row property, and its IsXNull and SetXNull pair,
' reaches its column through a literal name, so every such string must match the name the column
' was added under. FindBymanproc_id looks a row up with Rows.Find, which only works when the
' table's primary key is the single manproc_id column.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ManagerProcedureDS
        Inherits DataSet

        ''' <summary>
        ''' Each new DataSet builds its own ManagerProcedureDataTable and holds it in Tables. Every
        ''' later call to ManagerProcedure returns that same instance, so changes made through it
        ''' stay with this DataSet.
        ''' </summary>
        Public Sub New()
            ' DataSetName becomes the root element name when the set is written to or read from
            ' XML. Changing it changes the XML shape that other code may expect.
            DataSetName = "ManagerProcedureDS"
            ' The ManagerProcedure property relies on this table being present, so the table must
            ' be added before anything reads that property.
            Tables.Add(New ManagerProcedureDataTable())
        End Sub

        ''' <summary>
        ''' Gives typed access to the one table this DataSet creates, so callers need not cast
        ''' Tables items themselves.
        ''' </summary>
        Public ReadOnly Property ManagerProcedure As ManagerProcedureDataTable
            Get
                ' The lookup is by the literal name ManagerProcedure. If the table were renamed,
                ' Tables would return Nothing, and the cast would pass that Nothing on to the
                ' caller.
                Return CType(Tables("ManagerProcedure"), ManagerProcedureDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Declares the manager-procedure table's columns in its constructor, and adds row
        ''' creation, insertion and key lookup typed to ManagerProcedureRow. Columns get their
        ''' ordinals in the order they are added here, so inserting a column moves every later one
        ''' for any code that reads values by position.
        ''' </summary>
        Public Class ManagerProcedureDataTable
            Inherits TypedTable(Of ManagerProcedureRow)

            Public Sub New()
                ' Both arguments carry the string ManagerProcedure, which is also the name the
                ' DataSet's ManagerProcedure property searches Tables for. Keep them in step with
                ' that lookup.
                MyBase.New("ManagerProcedure", "ManagerProcedure")
                ' manproc_id is the only column added with the extra True argument.
                ' FindBymanproc_id passes a single Guid to Rows.Find, so it depends on this column
                ' being the table's one-column primary key.
                AddColumn("manproc_id", GetType(Guid), True)
                ' The link columns from here on are Guid-typed, so a row can hold them only as
                ' Guid values or as null. There is no text form.
                AddColumn("manager_id", GetType(Guid))
                AddColumn("procedure_id", GetType(Guid))
                AddColumn("deptor_id", GetType(Guid))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("judge_id", GetType(Guid))
                ' judge_name is a separate text column beside judge_id. The row sets each through
                ' its own property, and nothing in this file keeps the name in step with the id.
                AddColumn("judge_name", GetType(String))
                AddColumn("declarant_id", GetType(Guid))
                ' declarant_name, like judge_name, is stored independently of its id column.
                ' Writing one does not touch the other.
                AddColumn("declarant_name", GetType(String))
                ' The date columns are typed System.DateTime. The string constant named DateTime
                ' in ManagerProcedureDBType is a class member, so it does not change what
                ' GetType(DateTime) means here.
                AddColumn("declaration_date", GetType(DateTime))
                AddColumn("newspaper_contact_id", GetType(Guid))
                AddColumn("newspaper_no", GetType(String))
                AddColumn("poster_no", GetType(String))
                AddColumn("owner_contact_id", GetType(Guid))
                AddColumn("rosreestr_id", GetType(Guid))
                AddColumn("open_proc_court_doc_id", GetType(Guid))
                ' verdict_id and verdict_def_id are String columns, unlike the other _id columns,
                ' which are Guid. Code that compares or copies them must treat them as text, not
                ' parse them as Guid.
                AddColumn("verdict_id", GetType(String))
                AddColumn("verdict_def_id", GetType(String))
                AddColumn("procedure_start", GetType(DateTime))
                AddColumn("procedure_finish", GetType(DateTime))
                AddColumn("procedure_continue", GetType(DateTime))
                ' The history is kept as one text column, separate from the single
                ' procedure_continue date above it. Any JSON structure inside it is up to whatever
                ' code writes and reads the text.
                AddColumn("procedure_continue_history_json", GetType(String))
                ' closed has no default set in this constructor, unlike beginFoundation. Its
                ' starting value on a new row is whatever the column's default otherwise is.
                AddColumn("closed", GetType(Boolean))
                AddColumn("assembly_date", GetType(DateTime))
                AddColumn("assembly_builder_date", GetType(DateTime))
                AddColumn("assembly_id", GetType(Guid))
                AddColumn("builder_assembly_id", GetType(Guid))
                AddColumn("comm_assembly_id", GetType(Guid))
                AddColumn("worker_assembly_id", GetType(Guid))
                AddColumn("assigned_manager_date", GetType(DateTime))
                AddColumn("assigned_manager_resolute", GetType(DateTime))
                AddColumn("proc_start_resolute", GetType(DateTime))
                ' appointFoundation is given no default here, while its neighbour beginFoundation
                ' is.
                AddColumn("appointFoundation", GetType(Boolean))
                ' A new row takes this default, so beginFoundation starts as False rather than
                ' null until something writes or nulls it.
                AddColumn("beginFoundation", GetType(Boolean)).DefaultValue = False
                AddColumn("fedresurs_date", GetType(DateTime))
                AddColumn("fedresurs_number", GetType(String))
                ' The message is kept as plain text in a String column. This table does not check
                ' that it is valid JSON.
                AddColumn("fedresurs_message_json", GetType(String))
                AddColumn("publication_date", GetType(DateTime))
                AddColumn("next_session_date", GetType(DateTime))
                AddColumn("registryclose_date", GetType(DateTime))
                ' managerfee is Decimal, so amounts keep exact decimal digits. For example,
                ' 1234.56 stays 1234.56 rather than becoming a binary approximation.
                AddColumn("managerfee", GetType(Decimal))
                AddColumn("managerfee_date", GetType(DateTime))
                AddColumn("measure", GetType(String))
                AddColumn("subsidiary", GetType(String))
                AddColumn("mask_mail_in", GetType(String))
                AddColumn("mask_mail_out", GetType(String))
                ' json_biddings and deal_json hold their data as text. Reading structured values
                ' out of them happens outside this table.
                AddColumn("json_biddings", GetType(String))
                AddColumn("deal_json", GetType(String))
                AddColumn("registry_report_data", GetType(String))
                AddColumn("estimate_data", GetType(String))
                AddColumn("inventory_data", GetType(String))
                AddColumn("description", GetType(String))
                AddColumn("notes", GetType(String))
                ' A procedure outside a chosen group is in the default one (050_projectgroups.sql).
                AddColumn("project_group_id", GetType(Guid)).DefaultValue = New Guid("5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01")
                AddColumn("rd_plan_is_approved", GetType(Boolean))
                ' New rows take this default for appeals instead of starting out null.
                AddColumn("appeals", GetType(String)).DefaultValue = ""
                AddColumn("ensurence_dop_name", GetType(String))
                AddColumn("ensurence_dop_number", GetType(String))
                ' switch_date and close_date, like every column added through AddColumn, belong to
                ' the table's own column set. The columns after them are added differently.
                AddColumn("switch_date", GetType(DateTime))
                AddColumn("close_date", GetType(DateTime))
                ' These last nine columns go straight to Columns.Add instead of the AddColumn
                ' helper, so whatever AddColumn does for a column does not apply to them. They
                ' still get typed properties on the row like the rest.
                Columns.Add("d_name", GetType(String))
                Columns.Add("p_name", GetType(String))
                Columns.Add("p_shortname", GetType(String))
                ' p_parent_id is the only Guid among the nine directly added columns. The rest are
                ' String.
                Columns.Add("p_parent_id", GetType(Guid))
                Columns.Add("p_readablename", GetType(String))
                Columns.Add("m_firstname", GetType(String))
                Columns.Add("m_lastname", GetType(String))
                Columns.Add("m_middlename", GetType(String))
                Columns.Add("m_shortname", GetType(String))
            End Sub

            ''' <summary>
            ''' Gives back the row typed as ManagerProcedureRow. The row only becomes part of Rows
            ''' when it is handed to AddManagerProcedureRow.
            ''' </summary>
            Public Function NewManagerProcedureRow() As ManagerProcedureRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws an ArgumentException if the row already belongs to this table or
            ''' another one. It throws a ConstraintException if the row breaks a table constraint,
            ''' such as a primary key value that is already present.
            ''' </summary>
            Public Sub AddManagerProcedureRow(ByVal row As ManagerProcedureRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find returns Nothing when no row has the given key, and the cast passes that
            ''' Nothing through. For example, searching for a Guid that no row holds yields Nothing,
            ''' so callers must check before reading any property. Find throws a
            ''' MissingPrimaryKeyException if the table has no primary key.
            ''' </summary>
            Public Function FindBymanproc_id(ByVal manproc_id As Guid) As ManagerProcedureRow
                Return CType(Rows.Find(manproc_id), ManagerProcedureRow)
            End Function
        End Class

        ''' <summary>
        ''' Wraps one table row with a typed property, plus an IsXNull check and a SetXNull method,
        ''' for every column. Each member passes its column name to GetValue, SetValue, IsNull or
        ''' SetNull. Guid, DateTime, Boolean and Decimal values cannot show that a column holds no
        ''' value, so callers who need to tell unset from set should ask IsXNull before reading.
        ''' </summary>
        Public Class ManagerProcedureRow
            Inherits TypedRow

            ''' <summary>
            ''' The constructor is Friend and needs a DataRowBuilder, which only the DataTable
            ''' machinery supplies. Code outside this assembly therefore gets rows from
            ''' NewManagerProcedureRow instead of constructing them.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' manproc_id is the value FindBymanproc_id searches on. Changing it on a row already
            ''' in the table changes which key finds that row.
            ''' </summary>
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            ''' <summary>
            ''' A Guid property cannot carry null, so this check is the way to learn whether the key
            ''' column has been filled yet.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                SetNull("manproc_id")
            End Sub
            ''' <summary>
            ''' manager_id and the other link ids are kept as plain Guid values. Nothing in this row
            ''' checks that they refer to existing records.
            ''' </summary>
            Public Property manager_id As Guid
                Get
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manager_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Check this before reading manager_id whenever a row may not have a manager linked
            ''' yet.
            ''' </summary>
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            Public Sub Setmanager_idNull()
                SetNull("manager_id")
            End Sub
            ''' <summary>
            ''' procedure_id is stored independently of the p_ columns added at the end. Setting it
            ''' does not update p_name or the other p_ values.
            ''' </summary>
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
            ''' deptor_id keeps its spelling as declared in the table, and the property and column
            ''' names must stay identical for GetValue and SetValue to find the column.
            ''' </summary>
            Public Property deptor_id As Guid
                Get
                    Return GetValue(Of Guid)("deptor_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("deptor_id", value)
                End Set
            End Property
            Public Function Isdeptor_idNull() As Boolean
                Return IsNull("deptor_id")
            End Function
            Public Sub Setdeptor_idNull()
                SetNull("deptor_id")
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
            Public Property judge_id As Guid
                Get
                    Return GetValue(Of Guid)("judge_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("judge_id", value)
                End Set
            End Property
            Public Function Isjudge_idNull() As Boolean
                Return IsNull("judge_id")
            End Function
            Public Sub Setjudge_idNull()
                SetNull("judge_id")
            End Sub
            ''' <summary>
            ''' Writing judge_name leaves judge_id as it was, and writing judge_id leaves judge_name
            ''' as it was. Keep both in step where that matters.
            ''' </summary>
            Public Property judge_name As String
                Get
                    Return GetValue(Of String)("judge_name")
                End Get
                Set(ByVal value As String)
                    SetValue("judge_name", value)
                End Set
            End Property
            Public Function Isjudge_nameNull() As Boolean
                Return IsNull("judge_name")
            End Function
            Public Sub Setjudge_nameNull()
                SetNull("judge_name")
            End Sub
            Public Property declarant_id As Guid
                Get
                    Return GetValue(Of Guid)("declarant_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("declarant_id", value)
                End Set
            End Property
            Public Function Isdeclarant_idNull() As Boolean
                Return IsNull("declarant_id")
            End Function
            Public Sub Setdeclarant_idNull()
                SetNull("declarant_id")
            End Sub
            Public Property declarant_name As String
                Get
                    Return GetValue(Of String)("declarant_name")
                End Get
                Set(ByVal value As String)
                    SetValue("declarant_name", value)
                End Set
            End Property
            Public Function Isdeclarant_nameNull() As Boolean
                Return IsNull("declarant_name")
            End Function
            Public Sub Setdeclarant_nameNull()
                SetNull("declarant_name")
            End Sub
            ''' <summary>
            ''' A DateTime has no empty state, so a declaration date that was never set can only be
            ''' told apart through Isdeclaration_dateNull.
            ''' </summary>
            Public Property declaration_date As DateTime
                Get
                    Return GetValue(Of DateTime)("declaration_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("declaration_date", value)
                End Set
            End Property
            Public Function Isdeclaration_dateNull() As Boolean
                Return IsNull("declaration_date")
            End Function
            ''' <summary>
            ''' Clearing the column is done by SetNull, not by writing a sentinel date. Use this
            ''' rather than DateTime.MinValue to mark the date as unknown.
            ''' </summary>
            Public Sub Setdeclaration_dateNull()
                SetNull("declaration_date")
            End Sub
            Public Property newspaper_contact_id As Guid
                Get
                    Return GetValue(Of Guid)("newspaper_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("newspaper_contact_id", value)
                End Set
            End Property
            Public Function Isnewspaper_contact_idNull() As Boolean
                Return IsNull("newspaper_contact_id")
            End Function
            Public Sub Setnewspaper_contact_idNull()
                SetNull("newspaper_contact_id")
            End Sub
            Public Property newspaper_no As String
                Get
                    Return GetValue(Of String)("newspaper_no")
                End Get
                Set(ByVal value As String)
                    SetValue("newspaper_no", value)
                End Set
            End Property
            Public Function Isnewspaper_noNull() As Boolean
                Return IsNull("newspaper_no")
            End Function
            Public Sub Setnewspaper_noNull()
                SetNull("newspaper_no")
            End Sub
            Public Property poster_no As String
                Get
                    Return GetValue(Of String)("poster_no")
                End Get
                Set(ByVal value As String)
                    SetValue("poster_no", value)
                End Set
            End Property
            Public Function Isposter_noNull() As Boolean
                Return IsNull("poster_no")
            End Function
            Public Sub Setposter_noNull()
                SetNull("poster_no")
            End Sub
            Public Property owner_contact_id As Guid
                Get
                    Return GetValue(Of Guid)("owner_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("owner_contact_id", value)
                End Set
            End Property
            Public Function Isowner_contact_idNull() As Boolean
                Return IsNull("owner_contact_id")
            End Function
            Public Sub Setowner_contact_idNull()
                SetNull("owner_contact_id")
            End Sub
            Public Property rosreestr_id As Guid
                Get
                    Return GetValue(Of Guid)("rosreestr_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("rosreestr_id", value)
                End Set
            End Property
            Public Function Isrosreestr_idNull() As Boolean
                Return IsNull("rosreestr_id")
            End Function
            Public Sub Setrosreestr_idNull()
                SetNull("rosreestr_id")
            End Sub
            Public Property open_proc_court_doc_id As Guid
                Get
                    Return GetValue(Of Guid)("open_proc_court_doc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("open_proc_court_doc_id", value)
                End Set
            End Property
            Public Function Isopen_proc_court_doc_idNull() As Boolean
                Return IsNull("open_proc_court_doc_id")
            End Function
            Public Sub Setopen_proc_court_doc_idNull()
                SetNull("open_proc_court_doc_id")
            End Sub
            ''' <summary>
            ''' verdict_id is read and written as a String. Converting it to Guid, if ever needed,
            ''' is the caller's job.
            ''' </summary>
            Public Property verdict_id As String
                Get
                    Return GetValue(Of String)("verdict_id")
                End Get
                Set(ByVal value As String)
                    SetValue("verdict_id", value)
                End Set
            End Property
            Public Function Isverdict_idNull() As Boolean
                Return IsNull("verdict_id")
            End Function
            Public Sub Setverdict_idNull()
                SetNull("verdict_id")
            End Sub
            Public Property verdict_def_id As String
                Get
                    Return GetValue(Of String)("verdict_def_id")
                End Get
                Set(ByVal value As String)
                    SetValue("verdict_def_id", value)
                End Set
            End Property
            Public Function Isverdict_def_idNull() As Boolean
                Return IsNull("verdict_def_id")
            End Function
            Public Sub Setverdict_def_idNull()
                SetNull("verdict_def_id")
            End Sub
            ''' <summary>
            ''' procedure_start and procedure_finish are set independently. Nothing here checks that
            ''' the finish comes after the start.
            ''' </summary>
            Public Property procedure_start As DateTime
                Get
                    Return GetValue(Of DateTime)("procedure_start")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("procedure_start", value)
                End Set
            End Property
            Public Function Isprocedure_startNull() As Boolean
                Return IsNull("procedure_start")
            End Function
            Public Sub Setprocedure_startNull()
                SetNull("procedure_start")
            End Sub
            Public Property procedure_finish As DateTime
                Get
                    Return GetValue(Of DateTime)("procedure_finish")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("procedure_finish", value)
                End Set
            End Property
            Public Function Isprocedure_finishNull() As Boolean
                Return IsNull("procedure_finish")
            End Function
            Public Sub Setprocedure_finishNull()
                SetNull("procedure_finish")
            End Sub
            ''' <summary>
            ''' procedure_continue holds one date, and the history column below it is separate text.
            ''' Setting one does not update the other.
            ''' </summary>
            Public Property procedure_continue As DateTime
                Get
                    Return GetValue(Of DateTime)("procedure_continue")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("procedure_continue", value)
                End Set
            End Property
            Public Function Isprocedure_continueNull() As Boolean
                Return IsNull("procedure_continue")
            End Function
            Public Sub Setprocedure_continueNull()
                SetNull("procedure_continue")
            End Sub
            ''' <summary>
            ''' The history is handed to SetValue as the caller gives it. Any JSON layout is kept by
            ''' the code that writes and reads this text.
            ''' </summary>
            Public Property procedure_continue_history_json As String
                Get
                    Return GetValue(Of String)("procedure_continue_history_json")
                End Get
                Set(ByVal value As String)
                    SetValue("procedure_continue_history_json", value)
                End Set
            End Property
            Public Function Isprocedure_continue_history_jsonNull() As Boolean
                Return IsNull("procedure_continue_history_json")
            End Function
            Public Sub Setprocedure_continue_history_jsonNull()
                SetNull("procedure_continue_history_json")
            End Sub
            ''' <summary>
            ''' closed and close_date are separate columns. Setting closed does not fill close_date,
            ''' and setting close_date does not set closed.
            ''' </summary>
            Public Property closed As Boolean
                Get
                    Return GetValue(Of Boolean)("closed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("closed", value)
                End Set
            End Property
            ''' <summary>
            ''' closed gets no default in the table constructor, so this check tells whether the
            ''' flag was ever written.
            ''' </summary>
            Public Function IsclosedNull() As Boolean
                Return IsNull("closed")
            End Function
            Public Sub SetclosedNull()
                SetNull("closed")
            End Sub
            Public Property assembly_date As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_date", value)
                End Set
            End Property
            Public Function Isassembly_dateNull() As Boolean
                Return IsNull("assembly_date")
            End Function
            Public Sub Setassembly_dateNull()
                SetNull("assembly_date")
            End Sub
            Public Property assembly_builder_date As DateTime
                Get
                    Return GetValue(Of DateTime)("assembly_builder_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assembly_builder_date", value)
                End Set
            End Property
            Public Function Isassembly_builder_dateNull() As Boolean
                Return IsNull("assembly_builder_date")
            End Function
            Public Sub Setassembly_builder_dateNull()
                SetNull("assembly_builder_date")
            End Sub
            ''' <summary>
            ''' assembly_id, builder_assembly_id, comm_assembly_id and worker_assembly_id are four
            ''' separate Guid columns. Each has its own null state, so one can be set while the
            ''' others stay null.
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
            Public Sub Setassembly_idNull()
                SetNull("assembly_id")
            End Sub
            Public Property builder_assembly_id As Guid
                Get
                    Return GetValue(Of Guid)("builder_assembly_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("builder_assembly_id", value)
                End Set
            End Property
            Public Function Isbuilder_assembly_idNull() As Boolean
                Return IsNull("builder_assembly_id")
            End Function
            Public Sub Setbuilder_assembly_idNull()
                SetNull("builder_assembly_id")
            End Sub
            Public Property comm_assembly_id As Guid
                Get
                    Return GetValue(Of Guid)("comm_assembly_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("comm_assembly_id", value)
                End Set
            End Property
            Public Function Iscomm_assembly_idNull() As Boolean
                Return IsNull("comm_assembly_id")
            End Function
            Public Sub Setcomm_assembly_idNull()
                SetNull("comm_assembly_id")
            End Sub
            Public Property worker_assembly_id As Guid
                Get
                    Return GetValue(Of Guid)("worker_assembly_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("worker_assembly_id", value)
                End Set
            End Property
            Public Function Isworker_assembly_idNull() As Boolean
                Return IsNull("worker_assembly_id")
            End Function
            Public Sub Setworker_assembly_idNull()
                SetNull("worker_assembly_id")
            End Sub
            Public Property assigned_manager_date As DateTime
                Get
                    Return GetValue(Of DateTime)("assigned_manager_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assigned_manager_date", value)
                End Set
            End Property
            Public Function Isassigned_manager_dateNull() As Boolean
                Return IsNull("assigned_manager_date")
            End Function
            Public Sub Setassigned_manager_dateNull()
                SetNull("assigned_manager_date")
            End Sub
            Public Property assigned_manager_resolute As DateTime
                Get
                    Return GetValue(Of DateTime)("assigned_manager_resolute")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("assigned_manager_resolute", value)
                End Set
            End Property
            Public Function Isassigned_manager_resoluteNull() As Boolean
                Return IsNull("assigned_manager_resolute")
            End Function
            Public Sub Setassigned_manager_resoluteNull()
                SetNull("assigned_manager_resolute")
            End Sub
            Public Property proc_start_resolute As DateTime
                Get
                    Return GetValue(Of DateTime)("proc_start_resolute")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("proc_start_resolute", value)
                End Set
            End Property
            Public Function Isproc_start_resoluteNull() As Boolean
                Return IsNull("proc_start_resolute")
            End Function
            Public Sub Setproc_start_resoluteNull()
                SetNull("proc_start_resolute")
            End Sub
            ''' <summary>
            ''' appointFoundation has no default, so unlike beginFoundation it can read as null on a
            ''' fresh row. Use IsappointFoundationNull to tell unset from False.
            ''' </summary>
            Public Property appointFoundation As Boolean
                Get
                    Return GetValue(Of Boolean)("appointFoundation")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("appointFoundation", value)
                End Set
            End Property
            Public Function IsappointFoundationNull() As Boolean
                Return IsNull("appointFoundation")
            End Function
            Public Sub SetappointFoundationNull()
                SetNull("appointFoundation")
            End Sub
            ''' <summary>
            ''' beginFoundation starts as False on new rows because of its column default.
            ''' SetbeginFoundationNull is the only member here that makes it null.
            ''' </summary>
            Public Property beginFoundation As Boolean
                Get
                    Return GetValue(Of Boolean)("beginFoundation")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("beginFoundation", value)
                End Set
            End Property
            ''' <summary>
            ''' On a new row this is False until SetbeginFoundationNull runs, because the column
            ''' default fills the value.
            ''' </summary>
            Public Function IsbeginFoundationNull() As Boolean
                Return IsNull("beginFoundation")
            End Function
            Public Sub SetbeginFoundationNull()
                SetNull("beginFoundation")
            End Sub
            Public Property fedresurs_date As DateTime
                Get
                    Return GetValue(Of DateTime)("fedresurs_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("fedresurs_date", value)
                End Set
            End Property
            Public Function Isfedresurs_dateNull() As Boolean
                Return IsNull("fedresurs_date")
            End Function
            Public Sub Setfedresurs_dateNull()
                SetNull("fedresurs_date")
            End Sub
            Public Property fedresurs_number As String
                Get
                    Return GetValue(Of String)("fedresurs_number")
                End Get
                Set(ByVal value As String)
                    SetValue("fedresurs_number", value)
                End Set
            End Property
            Public Function Isfedresurs_numberNull() As Boolean
                Return IsNull("fedresurs_number")
            End Function
            Public Sub Setfedresurs_numberNull()
                SetNull("fedresurs_number")
            End Sub
            ''' <summary>
            ''' The Fedresurs message text passes through unchanged as a String. fedresurs_date and
            ''' fedresurs_number are set separately.
            ''' </summary>
            Public Property fedresurs_message_json As String
                Get
                    Return GetValue(Of String)("fedresurs_message_json")
                End Get
                Set(ByVal value As String)
                    SetValue("fedresurs_message_json", value)
                End Set
            End Property
            Public Function Isfedresurs_message_jsonNull() As Boolean
                Return IsNull("fedresurs_message_json")
            End Function
            Public Sub Setfedresurs_message_jsonNull()
                SetNull("fedresurs_message_json")
            End Sub
            Public Property publication_date As DateTime
                Get
                    Return GetValue(Of DateTime)("publication_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("publication_date", value)
                End Set
            End Property
            Public Function Ispublication_dateNull() As Boolean
                Return IsNull("publication_date")
            End Function
            Public Sub Setpublication_dateNull()
                SetNull("publication_date")
            End Sub
            Public Property next_session_date As DateTime
                Get
                    Return GetValue(Of DateTime)("next_session_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("next_session_date", value)
                End Set
            End Property
            Public Function Isnext_session_dateNull() As Boolean
                Return IsNull("next_session_date")
            End Function
            Public Sub Setnext_session_dateNull()
                SetNull("next_session_date")
            End Sub
            Public Property registryclose_date As DateTime
                Get
                    Return GetValue(Of DateTime)("registryclose_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("registryclose_date", value)
                End Set
            End Property
            Public Function Isregistryclose_dateNull() As Boolean
                Return IsNull("registryclose_date")
            End Function
            Public Sub Setregistryclose_dateNull()
                SetNull("registryclose_date")
            End Sub
            ''' <summary>
            ''' managerfee is Decimal and sits beside its own date column, managerfee_date. Setting
            ''' the fee does not stamp that date.
            ''' </summary>
            Public Property managerfee As Decimal
                Get
                    Return GetValue(Of Decimal)("managerfee")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("managerfee", value)
                End Set
            End Property
            ''' <summary>
            ''' IsmanagerfeeNull asks IsNull about this column, not whether the value is zero. A fee
            ''' of 0 and an unset fee are different states, and SetmanagerfeeNull is the way to
            ''' clear it.
            ''' </summary>
            Public Function IsmanagerfeeNull() As Boolean
                Return IsNull("managerfee")
            End Function
            Public Sub SetmanagerfeeNull()
                SetNull("managerfee")
            End Sub
            Public Property managerfee_date As DateTime
                Get
                    Return GetValue(Of DateTime)("managerfee_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("managerfee_date", value)
                End Set
            End Property
            Public Function Ismanagerfee_dateNull() As Boolean
                Return IsNull("managerfee_date")
            End Function
            Public Sub Setmanagerfee_dateNull()
                SetNull("managerfee_date")
            End Sub
            Public Property measure As String
                Get
                    Return GetValue(Of String)("measure")
                End Get
                Set(ByVal value As String)
                    SetValue("measure", value)
                End Set
            End Property
            Public Function IsmeasureNull() As Boolean
                Return IsNull("measure")
            End Function
            Public Sub SetmeasureNull()
                SetNull("measure")
            End Sub
            Public Property subsidiary As String
                Get
                    Return GetValue(Of String)("subsidiary")
                End Get
                Set(ByVal value As String)
                    SetValue("subsidiary", value)
                End Set
            End Property
            Public Function IssubsidiaryNull() As Boolean
                Return IsNull("subsidiary")
            End Function
            Public Sub SetsubsidiaryNull()
                SetNull("subsidiary")
            End Sub
            ''' <summary>
            ''' mask_mail_in and mask_mail_out are plain strings. Nothing in this row applies or
            ''' checks them.
            ''' </summary>
            Public Property mask_mail_in As String
                Get
                    Return GetValue(Of String)("mask_mail_in")
                End Get
                Set(ByVal value As String)
                    SetValue("mask_mail_in", value)
                End Set
            End Property
            Public Function Ismask_mail_inNull() As Boolean
                Return IsNull("mask_mail_in")
            End Function
            Public Sub Setmask_mail_inNull()
                SetNull("mask_mail_in")
            End Sub
            Public Property mask_mail_out As String
                Get
                    Return GetValue(Of String)("mask_mail_out")
                End Get
                Set(ByVal value As String)
                    SetValue("mask_mail_out", value)
                End Set
            End Property
            Public Function Ismask_mail_outNull() As Boolean
                Return IsNull("mask_mail_out")
            End Function
            Public Sub Setmask_mail_outNull()
                SetNull("mask_mail_out")
            End Sub
            ''' <summary>
            ''' json_biddings holds its data as text. Parsing it into structured bidding data
            ''' happens outside this row.
            ''' </summary>
            Public Property json_biddings As String
                Get
                    Return GetValue(Of String)("json_biddings")
                End Get
                Set(ByVal value As String)
                    SetValue("json_biddings", value)
                End Set
            End Property
            Public Function Isjson_biddingsNull() As Boolean
                Return IsNull("json_biddings")
            End Function
            Public Sub Setjson_biddingsNull()
                SetNull("json_biddings")
            End Sub
            Public Property deal_json As String
                Get
                    Return GetValue(Of String)("deal_json")
                End Get
                Set(ByVal value As String)
                    SetValue("deal_json", value)
                End Set
            End Property
            Public Function Isdeal_jsonNull() As Boolean
                Return IsNull("deal_json")
            End Function
            Public Sub Setdeal_jsonNull()
                SetNull("deal_json")
            End Sub
            ''' <summary>
            ''' registry_report_data, estimate_data and inventory_data are String columns. Whatever
            ''' format they carry is set by the code that fills them.
            ''' </summary>
            Public Property registry_report_data As String
                Get
                    Return GetValue(Of String)("registry_report_data")
                End Get
                Set(ByVal value As String)
                    SetValue("registry_report_data", value)
                End Set
            End Property
            Public Function Isregistry_report_dataNull() As Boolean
                Return IsNull("registry_report_data")
            End Function
            Public Sub Setregistry_report_dataNull()
                SetNull("registry_report_data")
            End Sub
            Public Property estimate_data As String
                Get
                    Return GetValue(Of String)("estimate_data")
                End Get
                Set(ByVal value As String)
                    SetValue("estimate_data", value)
                End Set
            End Property
            Public Function Isestimate_dataNull() As Boolean
                Return IsNull("estimate_data")
            End Function
            Public Sub Setestimate_dataNull()
                SetNull("estimate_data")
            End Sub
            Public Property inventory_data As String
                Get
                    Return GetValue(Of String)("inventory_data")
                End Get
                Set(ByVal value As String)
                    SetValue("inventory_data", value)
                End Set
            End Property
            Public Function Isinventory_dataNull() As Boolean
                Return IsNull("inventory_data")
            End Function
            Public Sub Setinventory_dataNull()
                SetNull("inventory_data")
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
            Public Property notes As String
                Get
                    Return GetValue(Of String)("notes")
                End Get
                Set(ByVal value As String)
                    SetValue("notes", value)
                End Set
            End Property
            Public Function IsnotesNull() As Boolean
                Return IsNull("notes")
            End Function
            Public Sub SetnotesNull()
                SetNull("notes")
            End Sub
            ''' <summary>
            ''' project_group_id starts at the default given in the table constructor. A fresh row
            ''' is therefore not null here until SetNull clears it.
            ''' </summary>
            Public Property project_group_id As Guid
                Get
                    Return GetValue(Of Guid)("project_group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("project_group_id", value)
                End Set
            End Property
            Public Function Isproject_group_idNull() As Boolean
                Return IsNull("project_group_id")
            End Function
            ''' <summary>
            ''' Clearing this leaves the row with no group at all, which differs from the default
            ''' group a new row starts with.
            ''' </summary>
            Public Sub Setproject_group_idNull()
                SetNull("project_group_id")
            End Sub
            ''' <summary>
            ''' rd_plan_is_approved has no default, so an unset value is reported through
            ''' Isrd_plan_is_approvedNull, not as False.
            ''' </summary>
            Public Property rd_plan_is_approved As Boolean
                Get
                    Return GetValue(Of Boolean)("rd_plan_is_approved")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("rd_plan_is_approved", value)
                End Set
            End Property
            Public Function Isrd_plan_is_approvedNull() As Boolean
                Return IsNull("rd_plan_is_approved")
            End Function
            Public Sub Setrd_plan_is_approvedNull()
                SetNull("rd_plan_is_approved")
            End Sub
            ''' <summary>
            ''' appeals starts at its column default on new rows, so IsappealsNull reports False for
            ''' a fresh row until SetappealsNull is called.
            ''' </summary>
            Public Property appeals As String
                Get
                    Return GetValue(Of String)("appeals")
                End Get
                Set(ByVal value As String)
                    SetValue("appeals", value)
                End Set
            End Property
            Public Function IsappealsNull() As Boolean
                Return IsNull("appeals")
            End Function
            Public Sub SetappealsNull()
                SetNull("appeals")
            End Sub
            Public Property ensurence_dop_name As String
                Get
                    Return GetValue(Of String)("ensurence_dop_name")
                End Get
                Set(ByVal value As String)
                    SetValue("ensurence_dop_name", value)
                End Set
            End Property
            Public Function Isensurence_dop_nameNull() As Boolean
                Return IsNull("ensurence_dop_name")
            End Function
            Public Sub Setensurence_dop_nameNull()
                SetNull("ensurence_dop_name")
            End Sub
            Public Property ensurence_dop_number As String
                Get
                    Return GetValue(Of String)("ensurence_dop_number")
                End Get
                Set(ByVal value As String)
                    SetValue("ensurence_dop_number", value)
                End Set
            End Property
            Public Function Isensurence_dop_numberNull() As Boolean
                Return IsNull("ensurence_dop_number")
            End Function
            Public Sub Setensurence_dop_numberNull()
                SetNull("ensurence_dop_number")
            End Sub
            ''' <summary>
            ''' switch_date is the last column added through AddColumn. Every property below it maps
            ''' to a column added with Columns.Add.
            ''' </summary>
            Public Property switch_date As DateTime
                Get
                    Return GetValue(Of DateTime)("switch_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("switch_date", value)
                End Set
            End Property
            Public Function Isswitch_dateNull() As Boolean
                Return IsNull("switch_date")
            End Function
            Public Sub Setswitch_dateNull()
                SetNull("switch_date")
            End Sub
            Public Property close_date As DateTime
                Get
                    Return GetValue(Of DateTime)("close_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("close_date", value)
                End Set
            End Property
            Public Function Isclose_dateNull() As Boolean
                Return IsNull("close_date")
            End Function
            Public Sub Setclose_dateNull()
                SetNull("close_date")
            End Sub
            ''' <summary>
            ''' d_name and the p_ and m_ properties map to the nine columns added with Columns.Add.
            ''' They read and write the same way as the others but do not get AddColumn's treatment.
            ''' </summary>
            Public Property d_name As String
                Get
                    Return GetValue(Of String)("d_name")
                End Get
                Set(ByVal value As String)
                    SetValue("d_name", value)
                End Set
            End Property
            Public Function Isd_nameNull() As Boolean
                Return IsNull("d_name")
            End Function
            Public Sub Setd_nameNull()
                SetNull("d_name")
            End Sub
            Public Property p_name As String
                Get
                    Return GetValue(Of String)("p_name")
                End Get
                Set(ByVal value As String)
                    SetValue("p_name", value)
                End Set
            End Property
            Public Function Isp_nameNull() As Boolean
                Return IsNull("p_name")
            End Function
            Public Sub Setp_nameNull()
                SetNull("p_name")
            End Sub
            Public Property p_shortname As String
                Get
                    Return GetValue(Of String)("p_shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("p_shortname", value)
                End Set
            End Property
            Public Function Isp_shortnameNull() As Boolean
                Return IsNull("p_shortname")
            End Function
            Public Sub Setp_shortnameNull()
                SetNull("p_shortname")
            End Sub
            ''' <summary>
            ''' p_parent_id is a Guid like the link ids, so use Isp_parent_idNull to tell a missing
            ''' parent from a set one.
            ''' </summary>
            Public Property p_parent_id As Guid
                Get
                    Return GetValue(Of Guid)("p_parent_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("p_parent_id", value)
                End Set
            End Property
            Public Function Isp_parent_idNull() As Boolean
                Return IsNull("p_parent_id")
            End Function
            Public Sub Setp_parent_idNull()
                SetNull("p_parent_id")
            End Sub
            Public Property p_readablename As String
                Get
                    Return GetValue(Of String)("p_readablename")
                End Get
                Set(ByVal value As String)
                    SetValue("p_readablename", value)
                End Set
            End Property
            Public Function Isp_readablenameNull() As Boolean
                Return IsNull("p_readablename")
            End Function
            Public Sub Setp_readablenameNull()
                SetNull("p_readablename")
            End Sub
            ''' <summary>
            ''' m_firstname, m_lastname, m_middlename and m_shortname are four separate String
            ''' columns. m_shortname is stored as given, and nothing here builds it from the other
            ''' three.
            ''' </summary>
            Public Property m_firstname As String
                Get
                    Return GetValue(Of String)("m_firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("m_firstname", value)
                End Set
            End Property
            Public Function Ism_firstnameNull() As Boolean
                Return IsNull("m_firstname")
            End Function
            Public Sub Setm_firstnameNull()
                SetNull("m_firstname")
            End Sub
            Public Property m_lastname As String
                Get
                    Return GetValue(Of String)("m_lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("m_lastname", value)
                End Set
            End Property
            Public Function Ism_lastnameNull() As Boolean
                Return IsNull("m_lastname")
            End Function
            Public Sub Setm_lastnameNull()
                SetNull("m_lastname")
            End Sub
            Public Property m_middlename As String
                Get
                    Return GetValue(Of String)("m_middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("m_middlename", value)
                End Set
            End Property
            Public Function Ism_middlenameNull() As Boolean
                Return IsNull("m_middlename")
            End Function
            Public Sub Setm_middlenameNull()
                SetNull("m_middlename")
            End Sub
            Public Property m_shortname As String
                Get
                    Return GetValue(Of String)("m_shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("m_shortname", value)
                End Set
            End Property
            Public Function Ism_shortnameNull() As Boolean
                Return IsNull("m_shortname")
            End Function
            Public Sub Setm_shortnameNull()
                SetNull("m_shortname")
            End Sub
        End Class

    End Class

End Namespace
