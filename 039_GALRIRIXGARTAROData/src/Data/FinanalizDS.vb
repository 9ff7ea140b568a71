' Keeps financial analyses in one typed table, one row per finanaliz_id. Each row carries a
' procedure id, a name, three dates, _step, unit, refinancing_rate and an author id. Rows are made
' with NewFinanalizRow, stored with AddFinanalizRow and fetched back by id with
' FindByfinanaliz_id. Every column but finanaliz_id has an Is...Null check, and all properties
' read and write by column name through TypedRow's GetValue and SetValue.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The financial analyses of a procedure. Pattern: ManagerDS.vb.</summary>
    Partial Public Class FinanalizDS
        Inherits DataSet

        ''' <summary>
        ''' The Finanaliz property finds this table by the same name, so the table exists once New
        ''' returns.
        ''' </summary>
        Public Sub New()
            DataSetName = "FinanalizDS"
            Tables.Add(New FinanalizDataTable())
        End Sub

        Public ReadOnly Property Finanaliz As FinanalizDataTable
            Get
                ' CType throws InvalidCastException if a table of another type holds the name, and
                ' Nothing passes through if none does.
                Return CType(Tables("Finanaliz"), FinanalizDataTable)
            End Get
        End Property

        Public Class FinanalizDataTable
            Inherits TypedTable(Of FinanalizRow)

            Public Sub New()
                MyBase.New("Finanaliz", "Finanaliz")
                ' finanaliz_id is the only column flagged True and the value FindByfinanaliz_id
                ' passes to Rows.Find. FinanalizDataDS's figure rows have a finanaliz_id column of
                ' the same name and type.
                AddColumn("finanaliz_id", GetType(Guid), True)
                ' manproc_id has the same name and Guid type as the first id of
                ' DocumentParamValuesDS, so rows of the two sets can be compared on it.
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("date_created", GetType(DateTime))
                AddColumn("date_start", GetType(DateTime))
                AddColumn("date_finish", GetType(DateTime))
                AddColumn("_step", GetType(Integer))
                AddColumn("unit", GetType(Integer))
                AddColumn("refinancing_rate", GetType(Double))
                AddColumn("author", GetType(Guid))
            End Sub

            Public Function NewFinanalizRow() As FinanalizRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws ConstraintException when finanaliz_id is the key and another stored
            ''' row already has the same id.
            ''' </summary>
            Public Sub AddFinanalizRow(ByVal row As FinanalizRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing when no row has that id, so the result is tested before use.
            ''' </summary>
            Public Function FindByfinanaliz_id(ByVal finanaliz_id As Guid) As FinanalizRow
                Return CType(Rows.Find(finanaliz_id), FinanalizRow)
            End Function
        End Class

        Public Class FinanalizRow
            Inherits TypedRow

            ''' <summary>
            ''' DataRowBuilder comes only from DataTable's own row creation, so rows are obtained
            ''' through NewFinanalizRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Changing finanaliz_id on a stored row changes the id FindByfinanaliz_id finds it
            ''' under, and figure rows holding the old id no longer match it.
            ''' </summary>
            Public Property finanaliz_id As Guid
                Get
                    Return GetValue(Of Guid)("finanaliz_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("finanaliz_id", value)
                End Set
            End Property
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Test Ismanproc_idNull before reading manproc_id when the procedure may be unset,
            ''' since GetValue decides what a DBNull read yields.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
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
            Public Property date_created As DateTime
                Get
                    Return GetValue(Of DateTime)("date_created")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_created", value)
                End Set
            End Property
            Public Function Isdate_createdNull() As Boolean
                Return IsNull("date_created")
            End Function
            ''' <summary>
            ''' date_start and date_finish are stored independently, and nothing in this class
            ''' requires the start to come before the finish.
            ''' </summary>
            Public Property date_start As DateTime
                Get
                    Return GetValue(Of DateTime)("date_start")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_start", value)
                End Set
            End Property
            Public Function Isdate_startNull() As Boolean
                Return IsNull("date_start")
            End Function
            Public Property date_finish As DateTime
                Get
                    Return GetValue(Of DateTime)("date_finish")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_finish", value)
                End Set
            End Property
            Public Function Isdate_finishNull() As Boolean
                Return IsNull("date_finish")
            End Function
            ''' <summary>
            ''' The string in GetValue and SetValue, underscore included, has to name the column
            ''' added as _step in the table constructor.
            ''' </summary>
            Public Property _step As Integer
                Get
                    Return GetValue(Of Integer)("_step")
                End Get
                Set(ByVal value As Integer)
                    SetValue("_step", value)
                End Set
            End Property
            Public Function Is_stepNull() As Boolean
                Return IsNull("_step")
            End Function
            Public Property unit As Integer
                Get
                    Return GetValue(Of Integer)("unit")
                End Get
                Set(ByVal value As Integer)
                    SetValue("unit", value)
                End Set
            End Property
            Public Function IsunitNull() As Boolean
                Return IsNull("unit")
            End Function
            ''' <summary>
            ''' refinancing_rate is a Double, so a rate such as 7.75 is held as the nearest binary
            ''' fraction, unlike the Decimal ExactSumm in DocumentParamValuesDS.
            ''' </summary>
            Public Property refinancing_rate As Double
                Get
                    Return GetValue(Of Double)("refinancing_rate")
                End Get
                Set(ByVal value As Double)
                    SetValue("refinancing_rate", value)
                End Set
            End Property
            Public Function Isrefinancing_rateNull() As Boolean
                Return IsNull("refinancing_rate")
            End Function
            ''' <summary>
            ''' author holds a Guid id rather than text; test IsauthorNull before reading it when it
            ''' may be unset.
            ''' </summary>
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
        End Class

    End Class

End Namespace
