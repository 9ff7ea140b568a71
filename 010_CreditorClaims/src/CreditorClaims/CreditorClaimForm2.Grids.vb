' Drives the grid and summary side of the creditor-claim form. It computes the running remaining
' balance of the claim history and reloads collateral rows with their percent shares. It also
' builds and marks column sort menus, lays out the history, collateral and item grids, and maps
' grid keys and double-clicks to named commands. IsRefreshData compares the date and sum typed in
' the form against the stored claim, and when they differ the derived sum_rest and _percent values
' are nulled and the restart panels are shown. Sorting and sort marking both use the DataView the
' form's BindingContext holds for a grid's data source, and LoadCreditor hands the external
' browser a creditor model as JSON.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.CreditorRegistryDS
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
  Inherits System.Windows.Forms.Form
  Implements IExternalCreditor

  ''' расчет строки сумма требований для
  ''' Вкладка Текущее состояние
  Private Sub UpdateClaimSums()

    ' Collects the history rows into a list that is used below only for the paid total.
    Dim histories = New List(Of CreditorClaimHistoryRow)

    For Each row As CreditorClaimHistoryRow In _registryData.CreditorClaimHistory
      histories.Add(row)
    Next

    'расчет строки сумма требований кредитора
    Dim ck_part As Decimal = _registryData.CreditorClaim(0).claim_sum
    ' Running balance: start from the stored claim_sum and subtract each root row's sum_paid in
    ' date_in order, for example 1000 with root payments of 200 then 300 gives sum_rest 800 then
    ' 500. Rows whose root_id differs from hist_id are skipped and keep their current sum_rest.
    For Each row As CreditorClaimHistoryRow In _registryData.CreditorClaimHistory.OrderBy(Function(h) h.date_in)
      If row.root_id = row.hist_id Then
        ck_part -= row.sum_paid
        row.sum_rest = ck_part
      End If
    Next


    ' The panels are shown only when the typed date or sum differs from the stored claim.
    pnlHistInfoRestart.Visible = IsRefreshData
    pnlPawnInfoRestart.Visible = IsRefreshData

    ' The balances above were computed from the stored claim_sum, so they are blanked while the
    ' typed values differ from it.
    If IsRefreshData Then
      For Each row As CreditorClaimHistoryRow In _registryData.CreditorClaimHistory
        If row.root_id = row.hist_id Then
          row.Setsum_restNull()
        End If
      Next
    End If

    'сумма погашений в БД
    Dim SumPaid = Convert.ToDouble(histories _
                   .Where(Function(h) h.root_id = h.hist_id) _
                   .Sum(Function(h) h.sum_paid))

    'отображаем сумму требований

    Dim claimSum As Decimal = 0
    ' When the ruble field is not numeric, claimSum stays 0 and the remaining sum shown is the
    ' negative of the paid total, for example paid 300 shows -300.
    If IsNumeric(txtClaimSumRub.GetValue) Then
      claimSum = ParseAmount(txtClaimSumRub.GetValue, txtClaimSumKop.Text)
    End If

    'форматируем строку сумма требований
    lblClaimSum.Text = Util.FormatCurrency(claimSum)
    'форматируем строку погашено в размере
    lblPaidSum.Text = Util.FormatCurrency(SumPaid)
    'форматируем строку сумма к погашению
    lblRestSum.Text = Util.FormatCurrency(Convert.ToDouble(claimSum) - SumPaid)

  End Sub

  ''' <summary>
  ''' Refills the collateral table for either this claim alone or its whole claim group, computes
  ''' each row's percent, and blanks the percents when the form holds unsaved date or sum changes.
  ''' It then binds the grids and refreshes the buttons.
  ''' </summary>
  Private Sub ReloadPawns()

    ' The table is emptied first so the BO calls below fill it with only the current claim's or
    ' group's rows.
    _registryData.CreditorClaimPawn.Clear()

    Dim isRefresh As Boolean
    Dim rowClaim = _registryData.CreditorClaim(0)
    'если расчет идет не по групповым требованиям
    If rowClaim.Isclaim_group_idNull() Then
      'то получаем и рассчитываем залоги только по этому требованию 

      CreditorClaimPawnBO.GetListByClaimID(ClaimId, _registryData, Nothing)

      ' Each collateral row's percent is computed against its own claim_id and the loaded Claims.
      For Each rowPawn As CreditorClaimPawnRow In _registryData.CreditorClaimPawn
        RegistryTotalsCalculator.CalcPawnPercent(rowPawn,
                                                 rowPawn.claim_id,
                                                 Claims)
      Next
    Else
      'иначе подсчитываем по всем требованиям сосоздателей 

      CreditorClaimPawnBO.GetListPawnForGroupClaimsByGroupId(rowClaim.claim_group_id, _registryData, Nothing)

      ' In a claim group, each collateral row's percent is computed against the group id, so it
      ' covers all co-creditors' claims.
      For Each rowPawn As CreditorClaimPawnRow In _registryData.CreditorClaimPawn
        RegistryTotalsCalculator.CalcPawnPercentForCoCreditors(rowPawn,
                                                               rowClaim.claim_group_id,
                                                               Claims)
      Next
    End If

    isRefresh = IsRefreshData
    pnlHistInfoRestart.Visible = isRefresh
    pnlPawnInfoRestart.Visible = isRefresh

    ' Percents computed from stored figures are blanked while the typed date or sum is pending.
    If isRefresh Then

      For Each rowPawn As CreditorClaimPawnRow In _registryData.CreditorClaimPawn
        rowPawn.Set_percentNull()
      Next
    End If

    ctlPawnGrid.DataSource = _registryData.CreditorClaimPawn
    dataGridInfoAboutCollateralObject.DataSource = _itemInfos
    UpdateButtonStates()

  End Sub

  ''' <summary>
  ''' True when the typed date-in or the typed sum differs from the stored claim. An invalid typed
  ''' date and a null stored date both stay at the default Date value, so two missing dates count as
  ''' equal.
  ''' </summary>
  Private ReadOnly Property IsRefreshData() As Boolean
    Get
      Dim claim As CreditorClaimRow = _registryData.CreditorClaim(0)
      Dim dateInNew As Date = Nothing
      Dim dateInCurrent As Date = Nothing

      If Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then dateInNew = CDate(mtbDateIn.Text)
      If Not claim.Isdate_inNull Then dateInCurrent = claim.date_in

      ' Both sums pass through FormatCurrency before the comparison, so only a difference that
      ' shows in the formatted text counts as a change.
      Return dateInNew <> dateInCurrent OrElse
             Util.FormatCurrency(ParseAmount(txtClaimSumRub.GetValue, txtClaimSumKop.Text)) <> Util.FormatCurrency(claim.claim_sum)
    End Get
  End Property

  ''' <summary>
  ''' Rebuilds the menu with one radio-check item per column of width above zero, so zero-width id
  ''' columns never appear. The items are cleared first so repeated calls do not duplicate entries.
  ''' </summary>
  Private Sub BuildSortMenu(ctlGrid As Windows.Forms.DataGrid, sortMenu As ContextMenu,
                            clickFunc As EventHandler)
    Dim table As Windows.Forms.DataGridTableStyle = ctlGrid.TableStyles(0)
    If table IsNot Nothing Then
      sortMenu.MenuItems.Clear()
      For Each column As Windows.Forms.DataGridColumnStyle In table.GridColumnStyles
        If column.Width > 0 Then
          Dim attr As New MenuItem(column.HeaderText)
          attr.RadioCheck = True
          AddHandler attr.Click, clickFunc
          sortMenu.MenuItems.Add(attr)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Marks the current sort column each time the history sort menu opens.
  ''' </summary>
  Private Sub ShowHistorySortMenu(sender As Object, e As EventArgs) _
    Handles mnuSortPopup.Popup
    Try
      MarkSortedMenuItems(mnuSortPopup, ctlHistoryGrid)

    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try

  End Sub

  Private Sub ShowPawnSortMenu(sender As Object, e As EventArgs) _
    Handles mnuSortPawnPopup.Popup
    Try
      MarkSortedMenuItems(mnuSortPawnPopup, ctlPawnGrid)

    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try
  End Sub

  ''' <summary>
  ''' The menu item text equals a column header text, because BuildSortMenu creates the items from
  ''' header texts.
  ''' </summary>
  Private Sub OnHistoryColumnSortClick(sender As Object, e As EventArgs)
    Try
      SortGridByHeader(ctlHistoryGrid, CType(sender, MenuItem).Text)

    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try
  End Sub

  Private Sub OnPawnColumnSortClick(sender As Object, e As EventArgs)
    Try
      SortGridByHeader(ctlPawnGrid, CType(sender, MenuItem).Text)

    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try
  End Sub

  ''' <summary>
  ''' Finds the first column whose header matches the text and sorts by that column's MappingName
  ''' with toggling enabled. When no header matches, nothing changes.
  ''' </summary>
  Private Sub SortGridByHeader(ctlGrid As ClickEditDataGrid, headerText As String)
    Dim table As Windows.Forms.DataGridTableStyle = ctlGrid.TableStyles(0)

    For Each column As Windows.Forms.DataGridColumnStyle In table.GridColumnStyles
      If column.HeaderText = headerText Then
        SortView(CType(ctlGrid.DataSource, DataTable), column.MappingName, True)
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Toggles the sort. If the view is already sorted ascending on this exact column, it switches to
  ''' "[col] DESC"; in every other case, including from DESC, it sets ascending. For example, three
  ''' clicks on date_in give "date_in", "[date_in] DESC", then "date_in".
  ''' </summary>
  Private Sub SortView(dataTable As System.Data.DataTable,
                     ByVal columnName As String, Optional _
                                       toogleASC_DESC As Boolean = True)
    ' BindingContext returns the same DataView the grid displays, so the new sort order shows in
    ' the grid at once.
    Dim dataView As DataView = DirectCast(BindingContext(dataTable), CurrencyManager).List
    If dataView.Sort = columnName Then
      If toogleASC_DESC Then
        dataView.Sort = String.Format("[{0}] DESC", columnName)
        Return
      End If
    End If
    dataView.Sort = columnName
  End Sub

  ''' <summary>
  ''' Reads the view's sort string and strips the bracketed DESC form back to the plain column name,
  ''' for example "[date_in] DESC" becomes "date_in". It then checks the menu item whose text
  ''' matches that column's header.
  ''' </summary>
  Private Sub MarkSortedMenuItems(sortMenu As ContextMenu, ctlGrid As Windows.Forms.DataGrid)
    'получаем название сортируемой колонки
    Dim sortColumnName = CType(
      CType(BindingContext(ctlGrid.DataSource), CurrencyManager).List, DataView).Sort
    If sortColumnName.StartsWith("[") Then _
      sortColumnName = sortColumnName.Substring(1, sortColumnName.IndexOf("]"c) - 1)

    'находим сортируемую колонку путем совпадения маппинга
    Dim table As Windows.Forms.DataGridTableStyle = ctlGrid.TableStyles(0)
    If table IsNot Nothing Then
      For Each column As Windows.Forms.DataGridColumnStyle In table.GridColumnStyles
        If column.MappingName = sortColumnName Then
          'ставим выделение-галочку в меню сортировки
          Dim item As New MenuItem
          ' Checked is set true only for the item matching the sorted column's header and false
          ' for every other item.
          For Each item In sortMenu.MenuItems
            item.Checked = item.Text = column.HeaderText
          Next
          Exit For
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Builds the history and collateral column styles, with every width scaled by _claimSumValue,
  ''' and attaches row-colouring handlers. It then loads the item lists and lays out DataGridView1.
  ''' </summary>
  Private Sub ConfigureGrids()
    'насройка таблиц в под. гриде
    ctlHistoryGrid.TableStyles.Clear()
    ctlHistoryGrid.ClickEditEnabled = False

    Dim table As DataGridTableStyle = GridColumnFactory.CreateTableStyle(ctlHistoryGrid,
                                                        _registryData.CreditorClaimHistory.TableName)
    table.GridColumnStyles.Clear()

    Dim dt = _registryData.CreditorClaimHistory

    ' A zero-width id column stays in the style but is hidden and left out of the sort menu.
    GridColumnFactory.AddFormattedColumn(table, "hist_id", "hist_id", 0, DBCommon.DBTypeEnum.dbtGuid)
    ' Widths are base pixels times the scale, for example 40 with a scale of 1.25 gives 50.
    AddHandler GridColumnFactory.AddFormattedColumn(table, "№", "number_line", CInt(40 * _claimSumValue),
                       DBCommon.DBTypeEnum.dbtInt).SetCellFormat, AddressOf ColorHistoryRow

    Dim wcDate As Integer = 90
    AddHandler GridColumnFactory.AddFormattedColumn(table, "Дата внесения", "date_in", CInt(wcDate * _claimSumValue), DBCommon.DBTypeEnum.dbtDate).SetCellFormat, AddressOf ColorHistoryRow
    AddHandler GridColumnFactory.AddFormattedColumn(table, "Дата погашения", "date_paid", CInt(wcDate * _claimSumValue), DBCommon.DBTypeEnum.dbtDate).SetCellFormat, AddressOf ColorHistoryRow

    ' wcDate is reused as the width base for the money columns.
    wcDate = 110

    AddHandler GridColumnFactory.AddFormattedColumn(table, "Сумма погашения", "sum_paid", CInt(wcDate * _claimSumValue), DBCommon.DBTypeEnum.dbtCurrency).SetCellFormat, AddressOf ColorHistoryRow
    AddHandler GridColumnFactory.AddFormattedColumn(table, "Сумма к погашению", "sum_rest", CInt(wcDate * _claimSumValue), DBCommon.DBTypeEnum.dbtCurrency).SetCellFormat, AddressOf ColorHistoryRow
    AddHandler GridColumnFactory.AddFormattedColumn(table, "Отметка об изменении", "note", CInt(180 * _claimSumValue), DBCommon.DBTypeEnum.dbtString).SetCellFormat, AddressOf ColorHistoryRow

    ctlPawnGrid.TableStyles.Clear()
    Dim tblPawn As DataGridTableStyle = GridColumnFactory.CreateTableStyle(ctlPawnGrid,
                                                          _registryData.CreditorClaimPawn.TableName)


    tblPawn.GridColumnStyles.Clear()

    Dim dtPawn = _registryData.CreditorClaimPawn

    ' This pawn grid id column reuses the header "hist_id" but maps to pawn_id, and its zero width
    ' keeps it hidden.
    GridColumnFactory.AddFormattedColumn(tblPawn, "hist_id", "pawn_id", 0, DBCommon.DBTypeEnum.dbtGuid)
    AddHandler GridColumnFactory.AddFormattedColumn(tblPawn, "№", "number_line", CInt(40 * _claimSumValue), DBCommon.DBTypeEnum.dbtInt).SetCellFormat, AddressOf ColorPawnRow
    AddHandler GridColumnFactory.AddFormattedColumn(tblPawn, "Дата внесения", "date_in", CInt(100 * _claimSumValue), DBCommon.DBTypeEnum.dbtDate).SetCellFormat, AddressOf ColorPawnRow
    AddHandler GridColumnFactory.AddFormattedColumn(tblPawn, "Реквизиты договора залога", "contract", CInt(285 * _claimSumValue), DBCommon.DBTypeEnum.dbtString).SetCellFormat, AddressOf ColorPawnRow
    AddHandler GridColumnFactory.AddFormattedColumn(tblPawn, "Размер залога", "pawn_sum", CInt(120 * _claimSumValue), DBCommon.DBTypeEnum.dbtCurrency).SetCellFormat, AddressOf ColorPawnRow
    ' The ratio column uses the "0.00%" format, so a stored 0.25 shows as 25.00%.
    Dim colPawnPercet As FormattedTextColumn = GridColumnFactory.AddFormattedColumn(tblPawn, "Отношение", "_percent", CInt(80 * _claimSumValue), DBCommon.DBTypeEnum.dbtCurrency)
    colPawnPercet.Format = "0.00%"
    AddHandler colPawnPercet.SetCellFormat, AddressOf ColorPawnRow

    ' The item lists are loaded before DataGridView1 is bound to _itemInfos, so the named columns
    ' exist when they are configured below.
    LoadItemList()
    LoadManagerItems()

    DataGridView1.DataSource = _itemInfos
    DataGridView1.RowHeadersWidth = 23
    DataGridView1.DefaultCellStyle.SelectionBackColor = ColorPalette.LightGray
    DataGridView1.DefaultCellStyle.SelectionForeColor = Color.Black
    DataGridView1.GridColor = Color.White
    DataGridView1.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
    DataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
    DataGridView1.EnableHeadersVisualStyles = False
    DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
    DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
    DataGridView1.ColumnHeadersHeight = 23
    DataGridView1.RowHeadersDefaultCellStyle.BackColor = SystemColors.Control
    DataGridView1.RowHeadersDefaultCellStyle.SelectionBackColor = DataGridView1.RowHeadersDefaultCellStyle.BackColor
    DataGridView1.RowHeadersDefaultCellStyle.SelectionForeColor = Color.Black
    DataGridView1.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
    DataGridView1.AllowUserToResizeColumns = False
    DataGridView1.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
    DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
    DataGridView1.AllowUserToAddRows = False
    DataGridView1.AllowUserToDeleteRows = False
    DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically

    ' Every column is hidden first, and only the five named columns are shown again. The Count
    ' check skips the layout when the bound list produced no columns.
    For Each column As DataGridViewColumn In DataGridView1.Columns
      column.Visible = False
    Next

    If DataGridView1.Columns.Count <> 0 Then
      With DataGridView1.Columns("Номер")
        .Visible = True
        .HeaderText = "№"
        .DisplayIndex = 0
        ' Column widths are fractions of the grid width that sum to 0.961. For example, a
        ' 1000-pixel grid gives 50, 225, 225, 140 and 321.
        .Width = CInt(DataGridView1.Width * 0.05)
        .ReadOnly = True
        .SortMode = DataGridViewColumnSortMode.Automatic
      End With
      With DataGridView1.Columns("Наименование")
        .Visible = True
        .HeaderText = "Наименование"
        .DisplayIndex = 1
        .Width = CInt(DataGridView1.Width * 0.225)
        .ReadOnly = True
      End With
      With DataGridView1.Columns("Группа")
        .Visible = True
        .HeaderText = "Группа имущества"
        .DisplayIndex = 2
        .Width = CInt(DataGridView1.Width * 0.225)
        .ReadOnly = True
      End With
      With DataGridView1.Columns("Сумма")
        .Visible = True
        .HeaderText = "Сумма, руб."
        .DisplayIndex = 3
        .Width = CInt(DataGridView1.Width * 0.14)
        .ReadOnly = True
        .DefaultCellStyle.Format = "N2"
        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' With Programmatic sort mode, clicking the Сумма header does not sort the column by
        ' itself.
        .SortMode = DataGridViewColumnSortMode.Programmatic
      End With
      With DataGridView1.Columns("Описание")
        .Visible = True
        .HeaderText = "Описание"
        .DisplayIndex = 4
        .Width = CInt(DataGridView1.Width * 0.321)
        .ReadOnly = True
      End With
    End If
  End Sub

  ''' <summary>
  ''' Moving the current cell in either grid refreshes which buttons are enabled.
  ''' </summary>
  Private Sub OnHistoryGridSortRequested(sender As Object, e As EventArgs) _
    Handles ctlHistoryGrid.CurrentCellChanged, ctlPawnGrid.CurrentCellChanged
    Try
      UpdateButtonStates()

    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try
  End Sub

  Private Sub OnGridMouseClick(sender As Object, e As MouseEventArgs) _
    Handles ctlHistoryGrid.MouseUp, ctlPawnGrid.MouseUp
    Try
      UpdateButtonStates()
    Catch ex As Exception
      _classLogger.Error("Error", ex)

    End Try
  End Sub

  ''' <summary>
  ''' A double-click opens the edit command that matches the grid that raised it.
  ''' </summary>
  Private Sub OnGridActivated(sender As Object, e As EventArgs) _
    Handles ctlHistoryGrid.DoubleClick, ctlPawnGrid.DoubleClick
    If sender Is ctlHistoryGrid Then
      ExecuteCommand("ChangeRecord")

    Else
      ExecuteCommand("PawnProperties")

    End If
  End Sub

  ''' <summary>
  ''' Insert, Enter and Delete map to add, change and delete for the grid that raised the event. All
  ''' other keys are ignored here.
  ''' </summary>
  Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs) _
    Handles ctlHistoryGrid.KeyDown, ctlPawnGrid.KeyDown
    Select Case e.KeyCode
      Case Keys.Insert
        If sender Is ctlHistoryGrid Then
          ExecuteCommand("AddRecord")

        Else
          ExecuteCommand("AddPawn")

        End If

      Case Keys.Enter
        If sender Is ctlHistoryGrid Then
          ExecuteCommand("ChangeRecord")

        Else
          ExecuteCommand("PawnProperties")

        End If

      Case Keys.Delete
        If sender Is ctlHistoryGrid Then
          ExecuteCommand("DelRecord")

        Else
          ExecuteCommand("DelPawn")

        End If

    End Select
  End Sub

  ''' <summary>
  ''' History rows whose hist_id differs from root_id are drawn in gray. These are the same rows the
  ''' running balance skips.
  ''' </summary>
  Private Sub ColorHistoryRow(sender As Object, e As CellFormatEventArgs)
    ' e.Row indexes the DataView, so after a sort it still refers to the displayed row.
    Dim rowHist As CreditorClaimHistoryRow = _
      CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorClaimHistoryRow)
    If rowHist.hist_id <> rowHist.root_id Then
      e.ForeBrush = System.Drawing.Brushes.Gray
    End If
  End Sub
  ''' <summary>
  ''' Collateral rows whose pawn_id differs from root_id are drawn in gray.
  ''' </summary>
  Private Sub ColorPawnRow(sender As Object, e As CellFormatEventArgs)
    Dim rowPawn As CreditorClaimPawnRow = _
      CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorClaimPawnRow)
    If rowPawn.pawn_id <> rowPawn.root_id Then
      e.ForeBrush = System.Drawing.Brushes.Gray
    End If
  End Sub


  Private Sub ColorPawnRowForGrid(sender As Object, e As CellFormatEventArgs)
    Dim rowPawn As CreditorClaimPawnRow = _
      CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorClaimPawnRow)
    If rowPawn.pawn_id <> rowPawn.root_id Then
      e.ForeBrush = System.Drawing.Brushes.Gray
    End If
  End Sub


  ''' <summary>
  ''' When the dialog returns OK, its percent sum is split into the ruble and kopeck boxes and the
  ''' rate is shown with the culture's percent format. Cancelling leaves all fields unchanged.
  ''' </summary>
  Private Sub EditClaimSumFromDialog(sender As System.Object,
                                     e As System.EventArgs) _
    Handles btnPercCalculate.Click
    Dim forms As New PercentRateDialog(ClaimId, ManprocId)

    If forms.ShowDialog = Windows.Forms.DialogResult.OK Then
      SplitAmount(forms.PercentSum,
                  txtClaimSumRub.Text,
                  txtClaimSumKop.Text)

      txtPercRate.Text = String.Format("{0:P}", forms.RateFraction)
      txtPercPeriod.Text = forms.PeriodDays
    End If

  End Sub

  ''' <summary>
  ''' Copies the date supplied by the date helper into the masked reason-date box.
  ''' </summary>
  Private Sub SetDateIncludeReason(value As String, ByRef handled As Boolean) _
    Handles dateIncludeReason.InsertDate
    mtbDateIncludeReason.Text = value
  End Sub

  ''' <summary>
  ''' Fills the reason combo with court ruling and manager options. The court text comes from the
  ''' contact's last name in the genitive case, with the full name as a fallback, and the
  ''' arbitration court name abbreviated.
  ''' </summary>
  Private Sub FillReasonOptions()
    Dim RowContact = BO.ContactBO.GetById(_managerProcedureRow.contact_id, Nothing).Contact(0)

    Dim verdict_typeEnd As Boolean = String.IsNullOrEmpty(_registryData.CreditorClaim(0).reason)
    Dim assigned_manager_date As Date
    If _managerProcedureRow.Isassigned_manager_dateNull OrElse
     GALRIRIX.Common.StringUtil.FormatDate(_managerProcedureRow.assigned_manager_date) = "01.01.1900" Then
      assigned_manager_date = Date.Now
    Else
      assigned_manager_date = _managerProcedureRow.assigned_manager_date
    End If

    ' When the genitive form comes back empty, the contact's full name is used instead.
    Dim contactSN = StringUtils.GetTextToPadezh(RowContact.lastname, Padezh.Родительный)
    If contactSN = String.Empty Then contactSN = RowContact.ContactFullName
    _contactDetails = contactSN
    Dim verdict_SN = AbbreviateCourtName(contactSN)

    cbReason.Items.Add("Определение " + verdict_SN + " по делу № " + _managerProcedureRow.verdict_id)
    ' The "Решение" option is added for every queue except 2, and for queue 2 only when the claim
    ' has no stored reason.
    If Queue <> 2 Or (Queue = 2 AndAlso verdict_typeEnd) Then
      cbReason.Items.Add("Решение " + verdict_SN + " по делу № " + _managerProcedureRow.verdict_id)
    End If
    cbReason.Items.Add("Представление арбитражного управляющего")
    cbReason.Items.Add("Решение арбитражного управляющего")

  End Sub

  ''' <summary>
  ''' Replaces every case-insensitive match of the court pattern with "АС ", for example
  ''' "Арбитражного суда города" becomes "АС города". The first match's text is stored in
  ''' _contactName, which is empty when nothing matches.
  ''' </summary>
  Private Function AbbreviateCourtName(verdict_SN As String) As String
    Dim courtPattern As String = "арбитражн[А-ЯЁа-яё]+\s+суд[А-ЯЁа-яё]?\s"
    _contactName = Regex.Match(verdict_SN, courtPattern, RegexOptions.IgnoreCase).Value.ToString
    Return Regex.Replace(verdict_SN,
                            courtPattern,
                            "АС ",
                            RegexOptions.IgnoreCase)
  End Function

  ''' <summary>
  ''' Shows the contact's shortname when it is present and non-empty, and the full name otherwise.
  ''' The contact id is passed as the value in both cases.
  ''' </summary>
  Private Sub SetContactPickerValue(ucopTrustee As GALRIRIX.GARTARO.UIBase.UCObjectPicker,
                            rowContact As GALRIRIX.GARTARO.Data.ContactDS.ContactRow)
    If Not rowContact.IsshortnameNull AndAlso
          Not String.IsNullOrEmpty(rowContact.shortname) Then

      ucopTrustee.SetValue(rowContact.shortname, rowContact.contact_id)

    Else
      ucopTrustee.SetValue(rowContact.ContactFullName, rowContact.contact_id)
    End If
  End Sub

  ''' <summary>
  ''' For a new claim without a contact, returns an empty individual model for queues 2 and 42 and
  ''' an empty legal-entity model for any other queue. With a contact, it builds the model from the
  ''' contact row. For an existing claim, it first resolves the contact from the claim's registry
  ''' entry when ContactId is empty.
  ''' </summary>
  Public Function LoadCreditor() As String Implements IExternalCreditor.LoadCreditor
    Try
      If IsNew Then
        If ContactId = Guid.Empty Then
          If Queue = 2 OrElse Queue = 42 Then
            Return JsonConvert.SerializeObject(New GALRIRIX.GARTARO.CreditorRegistry.Models.КредиторФЛ()) ' физ. лицо
          Else
            Return JsonConvert.SerializeObject(New GALRIRIX.GARTARO.CreditorRegistry.Models.КредиторЮЛ()) ' юр. лицо
          End If
        Else
          Return JsonConvert.SerializeObject(CreditorContactMapper.BuildCreditor(BO.ContactBO.GetById(ContactId, Nothing).Contact(0)))
        End If
      Else
        If ContactId = Guid.Empty Then
          Dim oКредитор As CreditorRegistryDS = New CreditorRegistryDS
          CreditorRegistryBO.GetById(_registryData.CreditorClaim(0).registry_id, oКредитор, Nothing)

          If oКредитор.CreditorRegistry.Count > 0 Then
            ' Storing the found id in ContactId means later calls skip this registry lookup.
            ContactId = oКредитор.CreditorRegistry(0).contact_id
          End If

        End If
        Return JsonConvert.SerializeObject(CreditorContactMapper.BuildCreditor(ContactBO.GetById(ContactId, Nothing).Contact(0)))
      End If

    Catch ex As Exception
      ' Any failure, including a missing contact row, is logged and returns Nothing to the
      ' browser.
      _classLogger.Error("Error", ex)
      Return Nothing
    End Try

  End Function

End Class
End Namespace
