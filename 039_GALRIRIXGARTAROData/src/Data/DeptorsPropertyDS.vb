' Keeps property records in memory as a data set with one typed table, built on the same plan as
' the debt data set. The constructor creates the table, DeptorsProperty finds it again by name,
' NewDeptorsPropertyRow and AddDeptorsPropertyRow create and attach rows, and each row property
' reads or writes its column by name. Every column except ID has an Is...Null check.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The debtor's property as the financial analysis lists it. Pattern: ManagerDS.vb.</summary>
    Partial Public Class DeptorsPropertyDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "DeptorsPropertyDS"
            Tables.Add(New DeptorsPropertyDataTable())
        End Sub

        Public ReadOnly Property DeptorsProperty As DeptorsPropertyDataTable
            Get
                ' The lookup uses the name "DeptorsProperty", which must match the name the table
                ' passes to its base constructor, or this property returns Nothing.
                Return CType(Tables("DeptorsProperty"), DeptorsPropertyDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Unlike the debt table, this table has no FindByID, so it offers no lookup of its own by
        ''' ID.
        ''' </summary>
        Public Class DeptorsPropertyDataTable
            Inherits TypedTable(Of DeptorsPropertyRow)

            Public Sub New()
                MyBase.New("DeptorsProperty", "DeptorsProperty")
                AddColumn("ID", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                ' PropNumber is an Integer, so a Long debt number cannot be stored here without a
                ' range check.
                AddColumn("PropNumber", GetType(Integer))
                AddColumn("PropName", GetType(String))
                AddColumn("PropOwner", GetType(String))
                AddColumn("PropNote", GetType(String))
                ' The three prices are independent Doubles; none is worked out from another, and
                ' each can be null on its own.
                AddColumn("PropPriceBalance", GetType(Double))
                AddColumn("PropPriceEstimation", GetType(Double))
                AddColumn("PropPricePermanent", GetType(Double))
            End Sub

            Public Function NewDeptorsPropertyRow() As DeptorsPropertyRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add rejects a row already attached to a table and raises a constraint error if
            ''' the row breaks a rule the table defines.
            ''' </summary>
            Public Sub AddDeptorsPropertyRow(ByVal row As DeptorsPropertyRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class DeptorsPropertyRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so only this assembly builds rows, each tied to its table's schema through
            ''' the builder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' ID has no null check; every other column in this row has one.
            ''' </summary>
            Public Property ID As Guid
                Get
                    Return GetValue(Of Guid)("ID")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ID", value)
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
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Property PropNumber As Integer
                Get
                    Return GetValue(Of Integer)("PropNumber")
                End Get
                Set(ByVal value As Integer)
                    SetValue("PropNumber", value)
                End Set
            End Property
            Public Function IsPropNumberNull() As Boolean
                Return IsNull("PropNumber")
            End Function
            Public Property PropName As String
                Get
                    Return GetValue(Of String)("PropName")
                End Get
                Set(ByVal value As String)
                    SetValue("PropName", value)
                End Set
            End Property
            Public Function IsPropNameNull() As Boolean
                Return IsNull("PropName")
            End Function
            Public Property PropOwner As String
                Get
                    Return GetValue(Of String)("PropOwner")
                End Get
                Set(ByVal value As String)
                    SetValue("PropOwner", value)
                End Set
            End Property
            Public Function IsPropOwnerNull() As Boolean
                Return IsNull("PropOwner")
            End Function
            Public Property PropNote As String
                Get
                    Return GetValue(Of String)("PropNote")
                End Get
                Set(ByVal value As String)
                    SetValue("PropNote", value)
                End Set
            End Property
            Public Function IsPropNoteNull() As Boolean
                Return IsNull("PropNote")
            End Function
            ''' <summary>
            ''' Test IsPropPriceBalanceNull first, because a missing price and a price of 0 look the
            ''' same through the Double getter.
            ''' </summary>
            Public Property PropPriceBalance As Double
                Get
                    Return GetValue(Of Double)("PropPriceBalance")
                End Get
                Set(ByVal value As Double)
                    SetValue("PropPriceBalance", value)
                End Set
            End Property
            Public Function IsPropPriceBalanceNull() As Boolean
                Return IsNull("PropPriceBalance")
            End Function
            Public Property PropPriceEstimation As Double
                Get
                    Return GetValue(Of Double)("PropPriceEstimation")
                End Get
                Set(ByVal value As Double)
                    SetValue("PropPriceEstimation", value)
                End Set
            End Property
            Public Function IsPropPriceEstimationNull() As Boolean
                Return IsNull("PropPriceEstimation")
            End Function
            Public Property PropPricePermanent As Double
                Get
                    Return GetValue(Of Double)("PropPricePermanent")
                End Get
                Set(ByVal value As Double)
                    SetValue("PropPricePermanent", value)
                End Set
            End Property
            Public Function IsPropPricePermanentNull() As Boolean
                Return IsNull("PropPricePermanent")
            End Function
        End Class

    End Class

End Namespace
