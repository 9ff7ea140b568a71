' Defines a DataSet with one typed table of 16 columns, one row per manproc_id Guid. Each flat row
' places Guid identifiers (manager_id, procedure_id, deptor_id) and a closed flag beside text
' fields such as procedure_type_name, the d_ name parts, inn, ogrn, snils, region1 and city. The
' data set constructor builds and registers the table, and the ViewManagerProcedureList property
' finds it by that exact name. Only manproc_id goes through AddColumn with the extra True
' argument, and it is the column FindBymanproc_id searches; the other fifteen go straight into the
' column collection. Rows flow through NewViewManagerProcedureListRow, the typed properties and
' AddViewManagerProcedureListRow.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class viewManagerProcedureListDS
        Inherits DataSet

        ''' <summary>
        ''' The data set's name starts in lowercase while its table's name starts in uppercase. Code
        ''' that looks the table up by name must use the table's spelling.
        ''' </summary>
        Public Sub New()
            DataSetName = "viewManagerProcedureListDS"
            ' The table is created here because the property below only looks it up.
            Tables.Add(New ViewManagerProcedureListDataTable())
        End Sub

        Public ReadOnly Property ViewManagerProcedureList As ViewManagerProcedureListDataTable
            Get
                ' Returns Nothing if no table has this name, because CType passes the indexer's
                ' Nothing through. A differently typed table under the name raises
                ' InvalidCastException.
                Return CType(Tables("ViewManagerProcedureList"), ViewManagerProcedureListDataTable)
            End Get
        End Property

        Public Class ViewManagerProcedureListDataTable
            Inherits TypedTable(Of ViewManagerProcedureListRow)

            ''' <summary>
            ''' Columns get their ordinals in this order. Columns added with Columns.Add(name, type)
            ''' allow DBNull and skip whatever AddColumn sets up. Every field except manproc_id
            ''' takes that plain path.
            ''' </summary>
            Public Sub New()
                MyBase.New("ViewManagerProcedureList", "ViewManagerProcedureList")
                AddColumn("manproc_id", GetType(Guid), True)
                Columns.Add("manager_id", GetType(Guid))
                Columns.Add("procedure_id", GetType(Guid))
                ' deptor_id, snils, region1 and city reuse column names from the Worker table, so
                ' rows can be matched on those values, but no relation between the two data sets
                ' is declared here.
                Columns.Add("deptor_id", GetType(Guid))
                ' closed is the only Boolean column in this table. It is added without AddColumn,
                ' like every other field after the key.
                Columns.Add("closed", GetType(Boolean))
                Columns.Add("procedure_type_name", GetType(String))
                ' The five d_ text columns are stored independently, and nothing here derives one
                ' from another.
                Columns.Add("d_name", GetType(String))
                Columns.Add("d_shortname", GetType(String))
                Columns.Add("d_lastname", GetType(String))
                Columns.Add("d_firstname", GetType(String))
                Columns.Add("d_middlename", GetType(String))
                Columns.Add("inn", GetType(String))
                Columns.Add("ogrn", GetType(String))
                Columns.Add("snils", GetType(String))
                Columns.Add("region1", GetType(String))
                Columns.Add("city", GetType(String))
            End Sub

            Public Function NewViewManagerProcedureListRow() As ViewManagerProcedureListRow
                Return NewTypedRow()
            End Function

            Public Sub AddViewManagerProcedureListRow(ByVal row As ViewManagerProcedureListRow)
                ' DataRowCollection.Add raises ArgumentException if the row already belongs to a
                ' table. It raises ConstraintException on a broken constraint such as a repeated
                ' unique key.
                Rows.Add(row)
            End Sub

            Public Function FindBymanproc_id(ByVal manproc_id As Guid) As ViewManagerProcedureListRow
                ' Returns Nothing when no row has the given manproc_id. Rows.Find raises
                ' MissingPrimaryKeyException if the table has no primary key.
                Return CType(Rows.Find(manproc_id), ViewManagerProcedureListRow)
            End Function
        End Class

        Public Class ViewManagerProcedureListRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend limits construction to this assembly. Rows are built through the table's
            ''' DataRowBuilder path, reached here through NewViewManagerProcedureListRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' manproc_id is the key FindBymanproc_id searches. The Violation table carries a Guid
            ''' column of the same name, though no relation links the two here.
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
            ''' A Guid cannot hold a null, so the null state is read only through Ismanproc_idNull
            ''' and written only through Setmanproc_idNull. The same applies to manager_id,
            ''' procedure_id and deptor_id below.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                SetNull("manproc_id")
            End Sub
            Public Property manager_id As Guid
                Get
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
            ''' <summary>
            ''' Assigning Nothing to this Boolean property stores False, not a null. Use
            ''' SetclosedNull to leave the flag null, and IsclosedNull to detect it.
            ''' </summary>
            Public Property closed As Boolean
                Get
                    Return GetValue(Of Boolean)("closed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("closed", value)
                End Set
            End Property
            Public Function IsclosedNull() As Boolean
                Return IsNull("closed")
            End Function
            Public Sub SetclosedNull()
                SetNull("closed")
            End Sub
            ''' <summary>
            ''' A null cell and an empty string are distinct states. Isprocedure_type_nameNull
            ''' separates them, and the same check applies to every String column that follows.
            ''' </summary>
            Public Property procedure_type_name As String
                Get
                    Return GetValue(Of String)("procedure_type_name")
                End Get
                Set(ByVal value As String)
                    SetValue("procedure_type_name", value)
                End Set
            End Property
            Public Function Isprocedure_type_nameNull() As Boolean
                Return IsNull("procedure_type_name")
            End Function
            Public Sub Setprocedure_type_nameNull()
                SetNull("procedure_type_name")
            End Sub
            ''' <summary>
            ''' d_name and d_shortname are separate cells, and reading one never falls back to the
            ''' other. A row with only d_shortname filled still reports Isd_nameNull as True unless
            ''' d_name was set.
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
            Public Property d_shortname As String
                Get
                    Return GetValue(Of String)("d_shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("d_shortname", value)
                End Set
            End Property
            Public Function Isd_shortnameNull() As Boolean
                Return IsNull("d_shortname")
            End Function
            Public Sub Setd_shortnameNull()
                SetNull("d_shortname")
            End Sub
            ''' <summary>
            ''' d_lastname, d_firstname and d_middlename are kept apart from d_name, and nothing in
            ''' these accessors combines them, so callers join the parts themselves.
            ''' </summary>
            Public Property d_lastname As String
                Get
                    Return GetValue(Of String)("d_lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("d_lastname", value)
                End Set
            End Property
            Public Function Isd_lastnameNull() As Boolean
                Return IsNull("d_lastname")
            End Function
            Public Sub Setd_lastnameNull()
                SetNull("d_lastname")
            End Sub
            Public Property d_firstname As String
                Get
                    Return GetValue(Of String)("d_firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("d_firstname", value)
                End Set
            End Property
            Public Function Isd_firstnameNull() As Boolean
                Return IsNull("d_firstname")
            End Function
            Public Sub Setd_firstnameNull()
                SetNull("d_firstname")
            End Sub
            Public Property d_middlename As String
                Get
                    Return GetValue(Of String)("d_middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("d_middlename", value)
                End Set
            End Property
            Public Function Isd_middlenameNull() As Boolean
                Return IsNull("d_middlename")
            End Function
            Public Sub Setd_middlenameNull()
                SetNull("d_middlename")
            End Sub
            ''' <summary>
            ''' inn and ogrn are String columns with no content check in these accessors, so any
            ''' text is accepted as given.
            ''' </summary>
            Public Property inn As String
                Get
                    Return GetValue(Of String)("inn")
                End Get
                Set(ByVal value As String)
                    SetValue("inn", value)
                End Set
            End Property
            Public Function IsinnNull() As Boolean
                Return IsNull("inn")
            End Function
            Public Sub SetinnNull()
                SetNull("inn")
            End Sub
            Public Property ogrn As String
                Get
                    Return GetValue(Of String)("ogrn")
                End Get
                Set(ByVal value As String)
                    SetValue("ogrn", value)
                End Set
            End Property
            Public Function IsogrnNull() As Boolean
                Return IsNull("ogrn")
            End Function
            Public Sub SetogrnNull()
                SetNull("ogrn")
            End Sub
            Public Property snils As String
                Get
                    Return GetValue(Of String)("snils")
                End Get
                Set(ByVal value As String)
                    SetValue("snils", value)
                End Set
            End Property
            Public Function IssnilsNull() As Boolean
                Return IsNull("snils")
            End Function
            Public Sub SetsnilsNull()
                SetNull("snils")
            End Sub
            Public Property region1 As String
                Get
                    Return GetValue(Of String)("region1")
                End Get
                Set(ByVal value As String)
                    SetValue("region1", value)
                End Set
            End Property
            Public Function Isregion1Null() As Boolean
                Return IsNull("region1")
            End Function
            Public Sub Setregion1Null()
                SetNull("region1")
            End Sub
            ''' <summary>
            ''' city is the last column. A new column needs a constructor entry and a matching set
            ''' of accessors here, using the same name string in both places.
            ''' </summary>
            Public Property city As String
                Get
                    Return GetValue(Of String)("city")
                End Get
                Set(ByVal value As String)
                    SetValue("city", value)
                End Set
            End Property
            Public Function IscityNull() As Boolean
                Return IsNull("city")
            End Function
            Public Sub SetcityNull()
                SetNull("city")
            End Sub
        End Class

    End Class

End Namespace
