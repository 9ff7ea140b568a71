' Defines an in-memory DataSet that holds one typed table whose rows pair a document_id with a
' documentgroup_id. Beside these, each row carries procedure, action, manager_id and deptor_id
' keys, names, descriptions, Boolean flags, a status text and an action priority. The constructor
' adds the table and the DocumentGroupValues property fetches it back by name. Rows come from
' NewDocumentGroupValuesRow, are filled through the typed properties and go in through
' AddDocumentGroupValuesRow; with no key lookup, readers walk Rows or use Select. Each column has
' a property with Is...Null and Set...Null helpers, and only action_id turns a null column into a
' value instead of reading it directly.
Namespace GALRIRIX.GARTARO.Data

    ' The groups of the templates (DocumentGroupValues). Pattern: ManagerDS.vb.
    Partial Public Class DocumentGroupValuesDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "DocumentGroupValuesDS"
            ' The set holds this one table from construction on, so the DocumentGroupValues
            ' property finds it on any set built through this constructor.
            Tables.Add(New DocumentGroupValuesDataTable())
        End Sub

        Public ReadOnly Property DocumentGroupValues As DocumentGroupValuesDataTable
            Get
                ' Looked up by name on each read. The result is Nothing if no table named
                ' DocumentGroupValues is present, and the cast throws InvalidCastException if a
                ' table of another type carries that name.
                Return CType(Tables("DocumentGroupValues"), DocumentGroupValuesDataTable)
            End Get
        End Property

        Public Class DocumentGroupValuesDataTable
            Inherits TypedTable(Of DocumentGroupValuesRow)

            Public Sub New()
                ' The name given here is the one the DataSet property searches for, so the two
                ' strings must change together.
                MyBase.New("DocumentGroupValues", "DocumentGroupValues")
                ' Only document_id and documentgroup_id go through AddColumn, and neither is
                ' passed True as the key columns of the other tables are. Every later column is
                ' added straight to Columns, so whatever AddColumn does beyond adding a column
                ' applies to these two alone.
                AddColumn("document_id", GetType(Guid))
                AddColumn("documentgroup_id", GetType(Guid))
                Columns.Add("procedure_id", GetType(Guid))
                ' A DataColumn added this way has DBNull as its default value, so unless a value
                ' is written, the action_id getter sees null and gives Guid.Empty.
                Columns.Add("action_id", GetType(Guid))
                Columns.Add("documentname", GetType(String))
                Columns.Add("name", GetType(String))
                Columns.Add("customdoc", GetType(Boolean))
                Columns.Add("actionname", GetType(String))
                ' extend, template, excluded and ref_document_id share names and types with
                ' columns of DocumentDS's template table, but they are this table's own columns. A
                ' change to a DocumentDS row does not reach them, and a DataRelation cannot link
                ' the two sets.
                Columns.Add("extend", GetType(String))
                Columns.Add("template", GetType(String))
                Columns.Add("docdescription", GetType(String))
                Columns.Add("excluded", GetType(Boolean))
                Columns.Add("ref_document_id", GetType(Guid))
                ' customdoc, customactiondoc and dd_document_custom are three independent Boolean
                ' columns; nothing here derives one from another.
                Columns.Add("customactiondoc", GetType(Boolean))
                Columns.Add("groupname", GetType(String))
                ' actionpriority is a plain Integer and the table does not sort by it; Rows keep
                ' the order they were added in unless a DataView or Select orders them.
                Columns.Add("actionpriority", GetType(Integer))
                Columns.Add("editable", GetType(Boolean))
                ' status is free text; no set of allowed values is checked here.
                Columns.Add("status", GetType(String))
                Columns.Add("procname", GetType(String))
                Columns.Add("manager_id", GetType(Guid))
                Columns.Add("deptor_id", GetType(Guid))
                Columns.Add("dd_document_custom", GetType(Boolean))
            End Sub

            Public Function NewDocumentGroupValuesRow() As DocumentGroupValuesRow
                ' Row creation is left to the TypedTable base. Fill the row through its
                ' properties, then pass it to AddDocumentGroupValuesRow to put it into Rows.
                Return NewTypedRow()
            End Function

            Public Sub AddDocumentGroupValuesRow(ByVal row As DocumentGroupValuesRow)
                ' Rows.Add throws if the row already belongs to a table. Nothing in this class
                ' looks for an earlier row with the same document_id and documentgroup_id, so a
                ' caller that must avoid duplicates has to search Rows first.
                Rows.Add(row)
            End Sub

        End Class

        Public Class DocumentGroupValuesRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                ' Friend, so only this assembly can call it. The DataRowBuilder comes from the
                ' DataTable's row-creation path.
                MyBase.New(builder)
            End Sub

            Public Property document_id As Guid
                Get
                    ' No DBNull test is made here; the result for a null column depends on
                    ' TypedRow.GetValue, so check Isdocument_idNull first when the column may be
                    ' empty. Every getter in this class except action_id works this way.
                    Return GetValue(Of Guid)("document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("document_id", value)
                End Set
            End Property
            Public Function Isdocument_idNull() As Boolean
                Return IsNull("document_id")
            End Function
            Public Sub Setdocument_idNull()
                SetNull("document_id")
            End Sub
            Public Property documentgroup_id As Guid
                Get
                    Return GetValue(Of Guid)("documentgroup_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("documentgroup_id", value)
                End Set
            End Property
            Public Function Isdocumentgroup_idNull() As Boolean
                Return IsNull("documentgroup_id")
            End Function
            Public Sub Setdocumentgroup_idNull()
                SetNull("documentgroup_id")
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
            ''' <summary>Guid.Empty for a template bound to no action (the template list hands on its selection's action as it is).</summary>
            Public Property action_id As Guid
                Get
                    ' A null column is caught before GetValue and reported as Guid.Empty, so a
                    ' stored Guid.Empty and a null read alike; only Isaction_idNull tells them
                    ' apart. For example, a row whose action_id was never written reads Guid.Empty
                    ' here while Isaction_idNull returns True.
                    If Isaction_idNull() Then Return Guid.Empty
                    ' Reached only when the column holds a value, so GetValue never sees DBNull
                    ' for this column.
                    Return GetValue(Of Guid)("action_id")
                End Get
                Set(ByVal value As Guid)
                    ' The setter stores what it is given: writing Guid.Empty stores Guid.Empty,
                    ' not null, so afterwards Isaction_idNull returns False. Setaction_idNull is
                    ' the member here that makes the column null again.
                    SetValue("action_id", value)
                End Set
            End Property
            Public Function Isaction_idNull() As Boolean
                Return IsNull("action_id")
            End Function
            Public Sub Setaction_idNull()
                SetNull("action_id")
            End Sub
            Public Property documentname As String
                Get
                    Return GetValue(Of String)("documentname")
                End Get
                Set(ByVal value As String)
                    SetValue("documentname", value)
                End Set
            End Property
            Public Function IsdocumentnameNull() As Boolean
                Return IsNull("documentname")
            End Function
            Public Sub SetdocumentnameNull()
                SetNull("documentname")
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
            Public Property customdoc As Boolean
                Get
                    Return GetValue(Of Boolean)("customdoc")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("customdoc", value)
                End Set
            End Property
            Public Function IscustomdocNull() As Boolean
                Return IsNull("customdoc")
            End Function
            Public Sub SetcustomdocNull()
                SetNull("customdoc")
            End Sub
            Public Property actionname As String
                Get
                    Return GetValue(Of String)("actionname")
                End Get
                Set(ByVal value As String)
                    SetValue("actionname", value)
                End Set
            End Property
            Public Function IsactionnameNull() As Boolean
                Return IsNull("actionname")
            End Function
            Public Sub SetactionnameNull()
                SetNull("actionname")
            End Sub
            Public Property extend As String
                Get
                    Return GetValue(Of String)("extend")
                End Get
                Set(ByVal value As String)
                    SetValue("extend", value)
                End Set
            End Property
            Public Function IsextendNull() As Boolean
                Return IsNull("extend")
            End Function
            Public Sub SetextendNull()
                SetNull("extend")
            End Sub
            Public Property template As String
                Get
                    Return GetValue(Of String)("template")
                End Get
                Set(ByVal value As String)
                    SetValue("template", value)
                End Set
            End Property
            Public Function IstemplateNull() As Boolean
                Return IsNull("template")
            End Function
            Public Sub SettemplateNull()
                SetNull("template")
            End Sub
            Public Property docdescription As String
                Get
                    Return GetValue(Of String)("docdescription")
                End Get
                Set(ByVal value As String)
                    SetValue("docdescription", value)
                End Set
            End Property
            Public Function IsdocdescriptionNull() As Boolean
                Return IsNull("docdescription")
            End Function
            Public Sub SetdocdescriptionNull()
                SetNull("docdescription")
            End Sub
            Public Property excluded As Boolean
                Get
                    Return GetValue(Of Boolean)("excluded")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("excluded", value)
                End Set
            End Property
            Public Function IsexcludedNull() As Boolean
                Return IsNull("excluded")
            End Function
            Public Sub SetexcludedNull()
                SetNull("excluded")
            End Sub
            Public Property ref_document_id As Guid
                Get
                    ' Unlike action_id, this getter does not catch a null column, so test
                    ' Isref_document_idNull before reading a row where it was never written.
                    Return GetValue(Of Guid)("ref_document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ref_document_id", value)
                End Set
            End Property
            Public Function Isref_document_idNull() As Boolean
                Return IsNull("ref_document_id")
            End Function
            Public Sub Setref_document_idNull()
                SetNull("ref_document_id")
            End Sub
            Public Property customactiondoc As Boolean
                Get
                    Return GetValue(Of Boolean)("customactiondoc")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("customactiondoc", value)
                End Set
            End Property
            Public Function IscustomactiondocNull() As Boolean
                Return IsNull("customactiondoc")
            End Function
            Public Sub SetcustomactiondocNull()
                SetNull("customactiondoc")
            End Sub
            Public Property groupname As String
                Get
                    Return GetValue(Of String)("groupname")
                End Get
                Set(ByVal value As String)
                    SetValue("groupname", value)
                End Set
            End Property
            Public Function IsgroupnameNull() As Boolean
                Return IsNull("groupname")
            End Function
            Public Sub SetgroupnameNull()
                SetNull("groupname")
            End Sub
            Public Property actionpriority As Integer
                Get
                    ' Read without a null guard; on a row whose priority was never written, check
                    ' IsactionpriorityNull before sorting or comparing on it.
                    Return GetValue(Of Integer)("actionpriority")
                End Get
                Set(ByVal value As Integer)
                    SetValue("actionpriority", value)
                End Set
            End Property
            Public Function IsactionpriorityNull() As Boolean
                Return IsNull("actionpriority")
            End Function
            Public Sub SetactionpriorityNull()
                SetNull("actionpriority")
            End Sub
            Public Property editable As Boolean
                Get
                    Return GetValue(Of Boolean)("editable")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("editable", value)
                End Set
            End Property
            Public Function IseditableNull() As Boolean
                Return IsNull("editable")
            End Function
            Public Sub SeteditableNull()
                SetNull("editable")
            End Sub
            Public Property status As String
                Get
                    Return GetValue(Of String)("status")
                End Get
                Set(ByVal value As String)
                    SetValue("status", value)
                End Set
            End Property
            Public Function IsstatusNull() As Boolean
                Return IsNull("status")
            End Function
            Public Sub SetstatusNull()
                SetNull("status")
            End Sub
            Public Property manager_id As Guid
                Get
                    ' manager_id and deptor_id are plain Guid columns; nothing here resolves them
                    ' to other tables.
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manager_id", value)
                End Set
            End Property
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            Public Sub Setmanager_idNull()
                SetNull("manager_id")
            End Sub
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
            Public Property dd_document_custom As Boolean
                Get
                    Return GetValue(Of Boolean)("dd_document_custom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("dd_document_custom", value)
                End Set
            End Property
            Public Function Isdd_document_customNull() As Boolean
                Return IsNull("dd_document_custom")
            End Function
            Public Sub Setdd_document_customNull()
                SetNull("dd_document_custom")
            End Sub
        End Class

    End Class

End Namespace
