' Holds two tables in one DataSet that record who the estate items and the debts are shown to for
' bidding. ItemsRecepients has a Guid item_id and DebtorsDebtRecepients has a Guid ID; each also
' has an all-recipients flag, a second flag and a JSON text column. The constructor builds both
' tables, and the two read-only properties find them again by table name. Rows come from a table's
' New...Row method, are filled through typed properties that reach each column by a string name,
' and are then attached with the matching Add...Row method.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>Who the estate items and the debts are shown to for bidding. Pattern: ManagerDS.vb.</summary>
    Partial Public Class ItemsForBiddingDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ItemsForBiddingDS"
            Tables.Add(New ItemsRecepientsDataTable())
            Tables.Add(New DebtorsDebtRecepientsDataTable())
        End Sub

        Public ReadOnly Property ItemsRecepients As ItemsRecepientsDataTable
            Get
                ' The string must equal the first name given to MyBase.New in
                ' ItemsRecepientsDataTable; if the two drift apart, Tables(...) yields Nothing and
                ' this property returns Nothing instead of failing.
                Return CType(Tables("ItemsRecepients"), ItemsRecepientsDataTable)
            End Get
        End Property

        Public ReadOnly Property DebtorsDebtRecepients As DebtorsDebtRecepientsDataTable
            Get
                Return CType(Tables("DebtorsDebtRecepients"), DebtorsDebtRecepientsDataTable)
            End Get
        End Property

        Public Class ItemsRecepientsDataTable
            Inherits TypedTable(Of ItemsRecepientsRow)

            Public Sub New()
                ' The first argument is the name the DataSet property looks the table up by; the
                ' second, "ItemList", is a separate name passed on to TypedTable, so changing one
                ' does not change the other.
                MyBase.New("ItemsRecepients", "ItemList")
                ' Each column name here must be spelled exactly as in the string the matching row
                ' property hands to GetValue and SetValue, because rows reach their values only by
                ' that name.
                AddColumn("item_id", GetType(Guid), True)
                AddColumn("recepient_all", GetType(Boolean))
                AddColumn("recepient_pro", GetType(Boolean))
                AddColumn("recepient_pro_json", GetType(String))
            End Sub

            ''' <summary>
            ''' The row comes back detached and is in no table's Rows until AddItemsRecepientsRow is
            ''' called, so a row that is filled but never added is not part of the set.
            ''' </summary>
            Public Function NewItemsRecepientsRow() As ItemsRecepientsRow
                Return NewTypedRow()
            End Function

            Public Sub AddItemsRecepientsRow(ByVal row As ItemsRecepientsRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class ItemsRecepientsRow
            Inherits TypedRow

            ''' <summary>
            ''' The constructor is Friend and takes the DataRowBuilder that a DataTable supplies
            ''' when it makes a row, so code outside this assembly gets rows through
            ''' NewItemsRecepientsRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property item_id As Guid
                Get
                    Return GetValue(Of Guid)("item_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("item_id", value)
                End Set
            End Property
            Public Property recepient_all As Boolean
                Get
                    Return GetValue(Of Boolean)("recepient_all")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepient_all", value)
                End Set
            End Property
            Public Property recepient_pro As Boolean
                Get
                    Return GetValue(Of Boolean)("recepient_pro")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepient_pro", value)
                End Set
            End Property
            Public Property recepient_pro_json As String
                Get
                    Return GetValue(Of String)("recepient_pro_json")
                End Get
                Set(ByVal value As String)
                    SetValue("recepient_pro_json", value)
                End Set
            End Property
        End Class

        Public Class DebtorsDebtRecepientsDataTable
            Inherits TypedTable(Of DebtorsDebtRecepientsRow)

            Public Sub New()
                MyBase.New("DebtorsDebtRecepients", "DeptorsDebt")
                AddColumn("ID", GetType(Guid), True)
                ' These flags are named recepients_to_all and recepients_to_pro, unlike
                ' recepient_all and recepient_pro in ItemsRecepients, while recepient_pro_json
                ' keeps the same name in both tables; code that handles both tables must use each
                ' table's own names.
                AddColumn("recepients_to_all", GetType(Boolean))
                AddColumn("recepients_to_pro", GetType(Boolean))
                AddColumn("recepient_pro_json", GetType(String))
            End Sub

            Public Function NewDebtorsDebtRecepientsRow() As DebtorsDebtRecepientsRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' DataRowCollection.Add throws if the row already belongs to a table, so each row from
            ''' NewDebtorsDebtRecepientsRow can be added only once.
            ''' </summary>
            Public Sub AddDebtorsDebtRecepientsRow(ByVal row As DebtorsDebtRecepientsRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class DebtorsDebtRecepientsRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property ID As Guid
                Get
                    Return GetValue(Of Guid)("ID")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ID", value)
                End Set
            End Property
            Public Property recepients_to_all As Boolean
                Get
                    Return GetValue(Of Boolean)("recepients_to_all")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepients_to_all", value)
                End Set
            End Property
            Public Property recepients_to_pro As Boolean
                Get
                    Return GetValue(Of Boolean)("recepients_to_pro")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepients_to_pro", value)
                End Set
            End Property
            Public Property recepient_pro_json As String
                Get
                    Return GetValue(Of String)("recepient_pro_json")
                End Get
                Set(ByVal value As String)
                    SetValue("recepient_pro_json", value)
                End Set
            End Property
        End Class

    End Class

End Namespace
