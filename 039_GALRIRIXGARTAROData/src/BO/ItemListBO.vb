Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The items of the estate (ItemList), with the name and kind of their group. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ItemListBO

        Private Sub New()
        End Sub

        Private Const SelectItems As String = "SELECT IL.*, IG.name AS g_name, IG.iscustom AS g_iscustom FROM ItemList IL LEFT JOIN ItemGroup IG ON IG.group_id = IL.group_id "

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ItemListDS
            Try
                Dim ds As New ItemListDS()
                DataAccess.Fill(ds.ItemList, SelectItems & where & " ORDER BY IL.item_number, IL.name", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении объектов конкурсной массы", ex)
            End Try
        End Function

        Public Shared Function GetAll() As ItemListDS
            Return Load("", Nothing)
        End Function

        Public Shared Function GetById(ByVal itemId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemListDS
            Return Load("WHERE IL.item_id = @p0", trans, itemId)
        End Function

        ''' <summary>The items of the procedure.</summary>
        Public Shared Function GetList(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemListDS
            Return Load("WHERE IL.manproc_id = @p0", trans, manprocId)
        End Function

        ''' <summary>The procedure's items of the group and of the groups under it.</summary>
        Public Shared Function GetByGroup(ByVal manprocId As Guid, ByVal groupId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemListDS
            Return Load("WHERE IL.manproc_id = @p0 AND (IL.group_id = @p1 OR IG.parent_group_id = @p1)", trans, manprocId, groupId)
        End Function

        ''' <summary>The items of every procedure that stand in the group.</summary>
        Public Shared Function GetAllByGroup(ByVal groupId As Guid) As ItemListDS
            Return Load("WHERE IL.group_id = @p0", Nothing, groupId)
        End Function

        Public Shared Function GetByClaimId(ByVal claimId As Guid) As ItemListDS
            Return Load("WHERE IL.claim_id = @p0", Nothing, claimId)
        End Function

        ''' <summary>The procedure's items of the citizen's personal property groups.</summary>
        Public Shared Function GetByManprocIdAndisPersonal(ByVal manprocId As Guid) As ItemListDS
            Return Load("WHERE IL.manproc_id = @p0 AND (COALESCE(IL.is_personal, false) OR COALESCE(IG.is_personal_property_group, false))", Nothing, manprocId)
        End Function

        ''' <summary>The procedure's items whose group is one of the debt groups (the filter adds a condition with its parameters).</summary>
        Public Shared Function GetDeptorDebtsByFilter(ByVal manprocId As Guid, ByVal filter As String, ByVal parameters As ArrayList) As ItemListDS
            Dim args As New List(Of Object) From {manprocId}
            args.AddRange(parameters.Cast(Of Object)())
            Return Load("WHERE IL.manproc_id = @p0" & If(String.IsNullOrEmpty(filter), "", " AND (" & filter & ")"), Nothing, args.ToArray())
        End Function

        ''' <summary>The largest item number of the procedure, 0 when it has no items.</summary>
        Public Shared Function GetLastNumber(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(item_number), 0) FROM ItemList WHERE manproc_id = @p0", trans, manprocId))
        End Function

        ''' <summary>The procedure's item with the largest number (none when it has no items).</summary>
        Public Shared Function GetLastItemNumber(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemListDS
            Return Load("WHERE IL.manproc_id = @p0 AND IL.item_number = (SELECT MAX(item_number) FROM ItemList WHERE manproc_id = @p0)", trans, manprocId)
        End Function

        ''' <summary>The balance value of the procedure's estate.</summary>
        Public Shared Function GetBalancePrice(ByVal manprocId As Guid) As Double
            Return CDbl(DataAccess.ExecuteScalar("SELECT COALESCE(SUM(price_balance), 0) FROM ItemList WHERE manproc_id = @p0", Nothing, manprocId))
        End Function

        ''' <summary>A new item with its own id, not yet added to the table.</summary>
        Public Shared Function NewItemListRow(ByVal ds As ItemListDS) As ItemListDS.ItemListRow
            Dim row = ds.ItemList.NewItemListRow()
            row.item_id = Guid.NewGuid()
            row.item_sold = False
            row.item_exclude = False
            row.item_deposit = False
            row.is_write_off = False
            ' The item's card reads the bidding data (category, stage, who sees the exposure) of every item.
            row.category_id = 0
            row.bidding_stage_id = 0
            row.fedresurs_class_json = String.Empty
            row.recepient_all = False
            row.recepient_pro = False
            row.recepient_pro_json = String.Empty
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As ItemListDS, Optional ByVal trans As IDbTransaction = Nothing)
            Update(ds, trans)
        End Sub

        Public Shared Sub Update(ByVal ds As ItemListDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.ItemList, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении объекта конкурсной массы", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal itemId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM ItemList WHERE item_id = @p0", trans, itemId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении объекта конкурсной массы", ex)
            End Try
        End Sub

        ''' <summary>Whom the procedure's items are shown to for bidding.</summary>
        Public Shared Function GetRecepientsInfoByManprocId(ByVal manprocId As Guid) As ItemsForBiddingDS.ItemsRecepientsDataTable
            Dim ds As New ItemsForBiddingDS()
            Return DataAccess.Fill(ds.ItemsRecepients, "SELECT item_id, recepient_all, recepient_pro, recepient_pro_json FROM ItemList WHERE manproc_id = @p0", Nothing, manprocId)
        End Function

        Public Shared Sub UpdateRecepientsInfo(ByVal items As ItemsForBiddingDS.ItemsRecepientsDataTable)
            DataAccess.Update(items)
        End Sub

        ''' <summary>
        ''' The item as an "item" element of a document's inventory table, one child per column
        ''' (the name without its leading "_"). The ByRef values give what the item adds to the
        ''' totals: its value (price_permanent), its value when available, its quantity, its
        ''' quantity when available.
        ''' </summary>
        Public Shared Function PrepareItemListNode(ByVal row As ItemListDS.ItemListRow, ByVal xmldom As System.Xml.XmlDocument, ByRef sumPermanent As Double,
                                                   ByRef sumAvailable As Double, ByRef quantity As Double, ByRef quantityAvailable As Double) As System.Xml.XmlNode
            Dim node = xmldom.CreateElement("item")
            For Each column As DataColumn In row.Table.Columns
                Dim child = xmldom.CreateElement(column.ColumnName.TrimStart("_"c))
                If Not row.IsNull(column) Then
                    child.InnerText = If(column.DataType Is GetType(Double), CDbl(row(column)).ToString("N2"),
                                         If(column.DataType Is GetType(DateTime), CDate(row(column)).ToShortDateString(), row(column).ToString()))
                End If
                node.AppendChild(child)
            Next
            Dim available = DBCommon.BoolDBValue(row, "is_available", False)
            sumPermanent = If(row.Isprice_permanentNull(), 0, row.price_permanent)
            sumAvailable = If(available, sumPermanent, 0)
            quantity = If(row.IsquantityNull(), 0, row.quantity)
            quantityAvailable = If(available, quantity, 0)
            Return node
        End Function

        ''' <summary>The bidding category (category_id) that the items of the group have most often, 0 when none has one.</summary>
        Public Shared Function GetBiddingCategoryByGroup(ByVal group As ItemGroupDS.ItemGroupRow) As Integer
            Return CInt(If(DataAccess.ExecuteScalar("SELECT category_id FROM ItemList WHERE group_id = @p0 AND category_id IS NOT NULL " &
                                                    "GROUP BY category_id ORDER BY COUNT(*) DESC, category_id LIMIT 1", Nothing, group.group_id), 0))
        End Function

        ''' <summary>
        ''' The bidding stage an object's flags give: written off, excluded, sold and missing come first;
        ''' an object at hand is prepared for bidding when it is on the balance sheet.
        ''' </summary>
        Public Shared Function GetBiddingStageByItemState(ByVal isExcluded As Boolean, ByVal isSold As Boolean, ByVal isAvailable As Boolean,
                                                          ByVal isOnBalanceSheet As Boolean, ByVal isWriteOff As Boolean) As Global.GARTARO.Domain.BiddingItemStages
            If isWriteOff Then Return Global.GARTARO.Domain.BiddingItemStages.WrittenOff
            If isExcluded Then Return Global.GARTARO.Domain.BiddingItemStages.Excluded
            If isSold Then Return Global.GARTARO.Domain.BiddingItemStages.Sold
            If Not isAvailable Then Return Global.GARTARO.Domain.BiddingItemStages.NotAvailable
            Return If(isOnBalanceSheet, Global.GARTARO.Domain.BiddingItemStages.Preparation, Global.GARTARO.Domain.BiddingItemStages.NotOnBalance)
        End Function

        ''' <summary>The classes of the federal register (a JSON list) that the group's items were last given, "[]" when none has any.</summary>
        Public Shared Function GetFedresursClassJsonByGroup(ByVal group As ItemGroupDS.ItemGroupRow) As String
            Dim json = DataAccess.ExecuteScalar("SELECT fedresurs_class_json FROM ItemList WHERE group_id = @p0 AND COALESCE(fedresurs_class_json, '') <> '' " &
                                                "ORDER BY item_number DESC LIMIT 1", Nothing, group.group_id)
            Return If(json Is Nothing OrElse IsDBNull(json), "[]", CStr(json))
        End Function

    End Class

End Namespace
