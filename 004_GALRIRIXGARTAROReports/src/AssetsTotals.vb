Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

''' <summary>
''' Totals of a group of the estate (or of the debts owed to the debtor): count, units and the
''' balance, estimated, sold and market values, apart for what is included in the estate (Inc) and
''' excluded from it (Exc). The Itog figures hold the group's own items and all its subgroups.
''' </summary>
Public Class AssetsTotals
    Public grpId As Guid
    Public grpName As String
    Public grpType As DBCommon.AssetsType
    Public grpTag As DBCommon.AssetsTag
    Public SubGroup As New ArrayList

    ' Свои позиции группы
    Public CountInc, CountExc As Integer
    Public UnitInc, UnitExc As Double
    Public EstimatedInc, EstimatedExc As Double
    Public SoldInc, SoldExc As Double
    Public BalancedInc, BalancedExc As Double
    Public MarketPlaceInc, MarketPlaceExc As Double
    Public ExactSummInc, ExactSummExc As Double

    ' Итоги с подгруппами
    Public ItogCountInc, ItogCountExc As Integer
    Public ItogUnitInc, ItogUnitExc As Double
    Public ItogEstimatedInc, ItogEstimatedExc As Double
    Public ItogSoldInc, ItogSoldExc As Double
    Public ItogBalancedInc, ItogBalancedExc As Double
    Public ItogoMarketPlaceInc, ItogoMarketPlaceExc As Double
    Public ItogExactSummInc, ItogExactSummExc As Double

    Public Sub New(ByVal grpId As Guid, ByVal grpName As String, ByVal grpType As DBCommon.AssetsType, ByVal grpTag As DBCommon.AssetsTag)
        Me.grpId = grpId
        Me.grpName = grpName
        Me.grpType = grpType
        Me.grpTag = grpTag
    End Sub

    Private Shared Function Num(ByVal row As System.Data.DataRow, ByVal column As String) As Double
        Return If(IsDBNull(row(column)), 0, CDbl(row(column)))
    End Function

    ''' <summary>
    ''' Adds the items of the list; a group of one kind (tag) takes only the items of that kind.
    ''' </summary>
    Public Sub CalculateAssets(ByVal ds As ItemListDS)
        For Each row As ItemListDS.ItemListRow In ds.ItemList
            If grpTag <> DBCommon.AssetsTag.Все AndAlso grpTag <> DBCommon.AssetsTag.Property AndAlso grpTag <> DBCommon.AssetsTag.Normal _
               AndAlso DBCommon.IntDBValue(row, "tag", -1) <> grpTag Then Continue For
            Dim sold As Boolean = DBCommon.BoolDBValue(row, "item_sold")
            ' The sale price counts in the market value when the settings ask for it.
            Dim market As Double = If(sold, Num(row, "price_sold"), Num(row, "price_estimation"))
            Add(DBCommon.BoolDBValue(row, "item_exclude"), 1, Num(row, "quantity"), Num(row, "price_estimation"), If(sold, Num(row, "price_sold"), 0), Num(row, "price_balance"), market, 0)
        Next
    End Sub

    ''' <summary>
    ''' Adds the debts owed to the debtor: the claimed sum as balance value, the sum exacted apart.
    ''' </summary>
    Public Sub CalculateAssets(ByVal ds As DeptorsDebtDS)
        For Each row As DeptorsDebtDS.DeptorsDebtRow In ds.DeptorsDebt
            Dim sold As Boolean = DBCommon.BoolDBValue(row, "item_sold")
            Add(DBCommon.BoolDBValue(row, "item_exclude"), 1, 1, Num(row, "Summ"), If(sold, Num(row, "price_sold"), 0), Num(row, "Summ"), If(sold, Num(row, "price_sold"), Num(row, "Summ")), Num(row, "ExactSumm"))
        Next
    End Sub

    Private Sub Add(ByVal exclude As Boolean, ByVal count As Integer, ByVal unit As Double, ByVal estimated As Double, ByVal sold As Double, ByVal balanced As Double, ByVal market As Double, ByVal exact As Double)
        If exclude Then
            CountExc += count : UnitExc += unit : EstimatedExc += estimated : SoldExc += sold
            BalancedExc += balanced : MarketPlaceExc += market : ExactSummExc += exact
            ItogCountExc += count : ItogUnitExc += unit : ItogEstimatedExc += estimated : ItogSoldExc += sold
            ItogBalancedExc += balanced : ItogoMarketPlaceExc += market : ItogExactSummExc += exact
        Else
            CountInc += count : UnitInc += unit : EstimatedInc += estimated : SoldInc += sold
            BalancedInc += balanced : MarketPlaceInc += market : ExactSummInc += exact
            ItogCountInc += count : ItogUnitInc += unit : ItogEstimatedInc += estimated : ItogSoldInc += sold
            ItogBalancedInc += balanced : ItogoMarketPlaceInc += market : ItogExactSummInc += exact
        End If
    End Sub

    ''' <summary>
    ''' Adds a subgroup: its totals go into this group's Itog figures.
    ''' </summary>
    Public Sub AddSubGroup(ByVal sub_ As AssetsTotals)
        SubGroup.Add(sub_)
        ItogCountInc += sub_.ItogCountInc : ItogCountExc += sub_.ItogCountExc
        ItogUnitInc += sub_.ItogUnitInc : ItogUnitExc += sub_.ItogUnitExc
        ItogEstimatedInc += sub_.ItogEstimatedInc : ItogEstimatedExc += sub_.ItogEstimatedExc
        ItogSoldInc += sub_.ItogSoldInc : ItogSoldExc += sub_.ItogSoldExc
        ItogBalancedInc += sub_.ItogBalancedInc : ItogBalancedExc += sub_.ItogBalancedExc
        ItogoMarketPlaceInc += sub_.ItogoMarketPlaceInc : ItogoMarketPlaceExc += sub_.ItogoMarketPlaceExc
        ItogExactSummInc += sub_.ItogExactSummInc : ItogExactSummExc += sub_.ItogExactSummExc
    End Sub

    ''' <summary>
    ''' The groups of the procedure's estate as a tree (top groups with their subgroups), each with
    ''' the totals of its items in ds; groups without items in their whole branch are left out.
    ''' </summary>
    Public Shared Function CalculateGroupKm(ByVal ManProcID As Guid, ByVal ds As ItemListDS) As IList
        Dim groups As ItemGroupDS = ItemGroupBO.GetList(ManProcID)
        Return Branch(groups, Nothing, ds)
    End Function

    Private Shared Function Branch(ByVal groups As ItemGroupDS, ByVal parentId As Guid?, ByVal ds As ItemListDS) As IList
        Dim result As New ArrayList
        For Each grp As ItemGroupDS.ItemGroupRow In groups.ItemGroup
            Dim grpParent As Guid? = If(grp.Isparent_group_idNull, Nothing, CType(grp.parent_group_id, Guid?))
            If Not Nullable.Equals(grpParent, parentId) Then Continue For
            Dim total As New AssetsTotals(grp.group_id, grp.name, CType(DBCommon.IntDBValue(grp, "kind", DBCommon.AssetsType.Null), DBCommon.AssetsType), DBCommon.AssetsTag.Все)
            Dim items As New ItemListDS()
            For Each row As ItemListDS.ItemListRow In ds.ItemList
                If DBCommon.GuidDBValue(row, "group_id") = grp.group_id Then items.ItemList.ImportRow(row)
            Next
            total.CalculateAssets(items)
            For Each child As AssetsTotals In Branch(groups, grp.group_id, ds)
                total.AddSubGroup(child)
            Next
            If total.ItogCountInc + total.ItogCountExc > 0 Then result.Add(total)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The non-current assets: the top groups of the type InOper.
    ''' </summary>
    Public Shared Function ExtrafloatingAssets(ByVal grps As IList) As AssetsTotals
        Dim result As New AssetsTotals(Guid.Empty, "Внеоборотные активы", DBCommon.AssetsType.InOper, DBCommon.AssetsTag.Все)
        For Each grp As AssetsTotals In grps
            If grp.grpType = DBCommon.AssetsType.InOper Then result.AddSubGroup(grp)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The current assets: every other top group.
    ''' </summary>
    Public Shared Function FloatingAssets(ByVal grps As IList) As AssetsTotals
        Dim result As New AssetsTotals(Guid.Empty, "Оборотные активы", DBCommon.AssetsType.Cur, DBCommon.AssetsTag.Все)
        For Each grp As AssetsTotals In grps
            If grp.grpType <> DBCommon.AssetsType.InOper Then result.AddSubGroup(grp)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The pledged items of the list (item_deposit).
    ''' </summary>
    Public Shared Function CreateDepositTotals(ByVal ds As ItemListDS) As AssetsTotals
        Dim result As New AssetsTotals(Guid.Empty, "Имущество, являющееся предметом залога", DBCommon.AssetsType.Null, DBCommon.AssetsTag.Все)
        Dim pledged As New ItemListDS()
        For Each row As ItemListDS.ItemListRow In ds.ItemList
            If DBCommon.BoolDBValue(row, "item_deposit") Then pledged.ItemList.ImportRow(row)
        Next
        result.CalculateAssets(pledged)
        Return result
    End Function

End Class
