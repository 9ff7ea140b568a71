' Collects imported non-current asset items into a fresh ItemListDS and saves them in one batch.
' The constructor loads a snapshot of the procedure's existing items and sets the starting item
' number. The import loop calls AddKmItem once per item: each item is checked against that
' snapshot, and accepted items become numbered rows. AddItems must be called last, because it
' persists the batch and logs the totals.
Imports System.Text

Imports GALRIRIX.KmImport
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Interop.KmImport
Public Class WorkInProcImportBO
    Inherits BaseKmImportBO

    Private _GroupID As Guid

    Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid)
        MyBase.New(ManProcID)
        _GroupID = GroupID
        ' Numbering continues from LastItemNumber, and an accepted row takes the current value
        ' before it is incremented, so with LastItemNumber 10 the first two accepted rows get 10
        ' and 11.
        m_ItemNumber = LastItemNumber
        ' Duplicate-name checks run only against this snapshot, so two new items with the same
        ' name in one run both pass.
        m_ExistItemKm = ItemListBO.GetList(ManProcID)
        m_NewItemKm = New ItemListDS
    End Sub

    Public Overrides Sub AddItems()
        ' Create is skipped when nothing was accepted, but the counts are still logged.
        If CType(m_NewItemKm, ItemListDS).ItemList.Count > 0 Then
            ItemListBO.Create(CType(m_NewItemKm, ItemListDS), Nothing)
        End If

        _logReport.WriteLogText("Обработано " & CountImport.ToString)
        _logReport.WriteLogText("из них с ошибками " & CountError.ToString)
        _logReport.WriteLogText("количество добавленых " & CType(m_NewItemKm, ItemListDS).ItemList.Count.ToString)
    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As IKmItem)
        AddKmItemWorkInProc(KmItem)
    End Sub

    Public Sub AddKmItemWorkInProc(ByVal item As IKmItem)
        CountImport += 1

        ' Rejected items still raise CountImport but consume no item number, so accepted numbers
        ' stay consecutive.
        If CheckKmItem(item) Then
            Dim row As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(CType(m_NewItemKm, ItemListDS))
            ' CShort throws an OverflowException once the number exceeds 32767, which stops the
            ' import at that item.
            row.item_number = CShort(m_ItemNumber)
            row.manproc_id = _ManProcID
            row.group_id = _GroupID
            row.name = item.Name
            row.price_balance = item.PriceBalance
            row.inventory_number = item.InventoryNumber
            row.comment = item.Comment
            ' Fixed defaults are written for every row: one unit, zero sums and prices, and every
            ' flag cleared.
            row.quantity = 1
            row.valuta = "шт."
            row.item_sum = 0
            row.price_permanent = 0
            row.price_estimation = 0
            row.price_sold = 0
            row.item_exclude = False
            row.item_deposit = False
            row.item_sold = False
            row.at_balance = False
            row.is_canceled = False
            row.is_write_off = False
            row.tag = 0
            CType(m_NewItemKm, ItemListDS).ItemList.AddItemListRow(row)
            m_ItemNumber += 1
        End If
    End Sub

    Private Function CheckKmItem(ByVal KmItem As IKmItem) As Boolean
        Dim isValid As Boolean
        Dim message As New StringBuilder

        isValid = True
        message.Append("Объект внеоборотных активов ")

        ' A missing item or an empty name is rejected; for a missing item the number placeholder
        ' formats as empty.
        If IsNothing(KmItem) OrElse KmItem.Name.Length = 0 Then
            message.AppendFormat("№ {0} не имеет названия.", If(IsNothing(KmItem), Nothing, KmItem.InventoryNumber))
            isValid = False
        Else
            message.AppendFormat("'{0}' № {1} ", KmItem.Name, KmItem.InventoryNumber)
            ' Quotes are doubled to keep the DataTable.Select filter valid, for example O'Brien
            ' becomes name = 'O''Brien'; the match is on the exact name only.
            If CType(m_ExistItemKm, ItemListDS).ItemList.Select(String.Format("name = '{0}'", KmItem.Name.Replace("'", "''"))).Length > 0 Then
                message.Append(" уже существует.")
                isValid = False
            End If
        End If

        ' The price is checked only after the name checks pass, so each message gives one reason,
        ' and KmItem is never dereferenced when it is missing.
        If isValid AndAlso KmItem.PriceBalance < 0 Then
            message.AppendFormat(", стоимость меньше нуля.")
            isValid = False
        End If

        If Not isValid Then
            CountError += 1
        End If

        ' Every item writes a blank line plus its message, whether it is accepted or rejected.
        _logReport.WriteLogText("")
        _logReport.WriteLogText(message.ToString)

        Return isValid
    End Function

End Class
End Namespace
