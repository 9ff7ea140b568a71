' Drives the accounting summary screen: a main grid of money operations, with a small balance
' grid, a date switcher, a filter description link and a search box above it. LoadInterface builds
' columns, viewers, column visibility and the row filter from the AccountsFilterSettings held by
' the AccountSummaryView state, and OnAddingDataRow styles each operation row as the grid adds it.
' Picking a date goes through OnCurrentDateChanged and ApplyBalanceDate, which move the period
' end, refresh the summary and then rebuild the filter text, the search and the first-row
' highlight. The balance grid's height is reserved from its row count, plus an extra header line
' when the panel is narrower than a DPI-scaled threshold; this is redone on each data change and
' on resize.
Imports System.Drawing.Drawing2D
Imports System.Text
Imports GARTARO.Domain
Imports CourtRecords
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Data.InternalDS
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
    Partial Public Class AccountingSummaryControl

        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AccountingSummaryControl))


#Region " Значения столбцов таблицы "

        ''' <summary>
        ''' Returned by GetDefaultGroups, so the operations grid starts with no grouping.
        ''' </summary>
        Private Shared EmptyGrouping() As GroupingInfo = {} ' Пустой массив, не группируем

        ''' <summary>
        ''' Column definitions for the operations grid, returned to the base class by SelectNextRow.
        ''' transaction_date and date_created are the only entries given a sort direction, both
        ''' descending, with 0 and 1 as their last argument. OnDocDateSortDirectionChanged adds the
        ''' same tie-break on date_created again when the user sorts by date.
        ''' </summary>
        Private Shared GridColumnInfos() As ColumnInfo _
                = {New ColumnInfo("transaction_date", "Дата", 105, True, True, GridColumnTypes.DateTime, SortDirection.Descending, 0),
                   New ColumnInfo("info_about_queue", "*", 30, True, True, GridColumnTypes.String),
                   New ColumnInfo("manager_amount", "Средства АУ", 125, True, True, GridColumnTypes.Money),
                   New ColumnInfo("debtor_amount", "Средства должника", 125, True, True, GridColumnTypes.Money),
                   New ColumnInfo("deposit_amount", "Задатки", 125, True, True, GridColumnTypes.Money),
                   New ColumnInfo("pledge_amount", "Залоговый", 125, True, True, GridColumnTypes.Money),
                   New ColumnInfo("payer", "Контрагент", 320, True, True, GridColumnTypes.String),
                   New ColumnInfo("information_note", "Описание", 580, True, True),
                   New ColumnInfo("op", "Операция", 150, True, False),
                   New ColumnInfo("_subcategory", "Цель", 150, True, False),
                   New ColumnInfo("notes", "Примечание", 200, True, False),
                   New ColumnInfo("docnum", "Номер документа", 150, True, False),
                   New ColumnInfo("doctype", "Платёжный документ", 150, True, False),
                   New ColumnInfo("category", "Источник", 150, True, False),
                   New ColumnInfo("outcome_is_confirmed", "Подтверждённая операция", 10, True, False, GridColumnTypes.Boolean),
                   New ColumnInfo("cur_claim_id", "Идентификатор связанного текущего требования", 10, True, False),
                   New ColumnInfo("debtor_debt_id", "Идентификатор связанной записи дебиторской задолженности", 10, True, False),
                   New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean),
                   New ColumnInfo("date_created", "Дата создания денежной операции", 1, True, False, GridColumnTypes.DateTime, SortDirection.Descending, 1)}

#End Region


#Region " Состояние грида "


        ''' <summary>
        ''' Typed view of the base State. The cast fails if State holds anything other than an
        ''' AccountSummaryView.
        ''' </summary>
        Public Shadows ReadOnly Property SummaryState() As AccountSummaryView
            Get
                Return CType(Me.State, AccountSummaryView)
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh AccountSummaryView from this control each time the base class asks for
        ''' it, rather than returning the cached SummaryState.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New AccountSummaryView(Me)
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same object as SummaryState, so settings written through ContentViewState,
        ''' as LoadInterface does, land on the summary state.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return (Me.SummaryState)
            End Get
        End Property

        Protected Overrides Function GetDefaultGroups() As System.Collections.IList
            Return EmptyGrouping
        End Function

        Protected Overrides Function SelectNextRow() As System.Collections.IList
            ' Hands the base class the column table above, even though the member name refers to
            ' rows.
            Return GridColumnInfos
        End Function

        ''' <summary>
        ''' Название таблицы, которое приходит в GridSettings.
        ''' Для обеспечения уникальности следует указывать уникальное имя, включающее полный путь к форме через точку.
        ''' </summary>
        Public Overrides ReadOnly Property GridName() As String
            Get
                ' Serves as the key under which grid settings are stored; renaming it loses users'
                ' saved layouts.
                Return "AccountingSummary grid"
            End Get
        End Property


        ''' <summary>
        ''' The comparer is set before data arrives, so the first sort of docnum already uses
        ''' MailNumberComparer instead of plain string order.
        ''' </summary>
        Protected Overrides Sub OnBeforeDataLoad()
            'Для корректного сравнения номеров платежек
            ContentViewGrid.Grid.Columns("docnum").DataComparer = New MailNumberComparer()

        End Sub

        Protected Overrides Sub SelectPreviousRow()
        End Sub

        ''' <summary>
        ''' Runs once per row as the grid materialises it, so every style below is fixed at load
        ''' time and is recomputed only when rows are re-added.
        ''' </summary>
        Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)

            ' ReSharper disable once UnusedVariable
            Dim row As AccountingSummaryRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), AccountingSummaryRow)

            'Цвет ячеек с суммами
            Me.ApplyAmountBackColors(e.DataRow)

            'Курсив для неподтверждённых операций
            Me.ApplyUnconfirmedFont(e.DataRow)

            'цвет отдельной строки 
            e.DataRow.ForeColor = GetRowForeColor(e.DataRow)

            'скрываем строку вне выбранного периода
            e.DataRow.Visible = IsRowInPeriod(e.DataRow)
            ' A row hidden by the period filter could otherwise stay selected and be acted on
            ' without being seen.
            If Not e.DataRow.Visible Then
                'Иначе выделение такой строки будет некорректным
                e.DataRow.IsSelected = False
            End If

        End Sub

        ''' <summary>
        ''' Positive amounts get a tinted background. Zero, negative and DBNull amounts are reset to
        ''' white, which clears any tint left on a reused row.
        ''' </summary>
        Private Sub ApplyAmountBackColors(ByVal row As Xceed.Grid.DataRow)

            Dim amountColumns() As String = New String() {"debtor_amount",
                                                          "manager_amount",
                                                          "deposit_amount",
                                                          "pledge_amount"}

            For Each columnName As String In amountColumns

                Dim result As Xceed.Grid.Cell = row.Cells(columnName)

                If Not IsDBNull(result.Value) Then

                    ' CDec runs only after the DBNull check, because converting DBNull would
                    ' throw.
                    If CDec(result.Value) > 0 Then
                        result.BackColor = Color.FromArgb(255, 229, 255, 234)
                    Else
                        result.BackColor = Color.White
                    End If

                Else
                    result.BackColor = Color.White
                End If
            Next
        End Sub

        ''' <summary>
        ''' Shared by every row, so italics do not allocate a font per row; it is never disposed.
        ''' </summary>
        Private Shared ReadOnly UnconfirmedRowFont As New Font("Segoe UI", 10, FontStyle.Italic)

        ''' <summary>
        ''' For types other than Cancellation and Reservation the income flag is checked first:
        ''' unconfirmed income sets italics and then falls through to the outcome check, while
        ''' confirmed income leaves at once without looking at the outcome flag. Cancellation and
        ''' Reservation rows are judged only by outcome_is_confirmed. The flags are compared
        ''' late-bound, as loaded in the row.
        ''' </summary>
        Private Sub ApplyUnconfirmedFont(ByVal row As Xceed.Grid.DataRow)
            If Not (row.Cells("transaction_type").Value = AccountingTypeEnum.Cancellation OrElse
                row.Cells("transaction_type").Value = AccountingTypeEnum.Reservation) Then
                If Not row.Cells("income_is_confirmed").Value Then
                    row.Font = UnconfirmedRowFont
                Else
                    ' Ends styling for a confirmed income, so an unconfirmed outcome flag on the
                    ' same row does not make it italic.
                    Exit Sub
                End If
            End If

            If Not row.Cells("outcome_is_confirmed").Value Then
                row.Font = UnconfirmedRowFont
            End If
        End Sub


        ''' <summary>Цвет текста строки таблицы</summary>
        Private Function GetRowForeColor(ByVal row As Xceed.Grid.DataRow) As System.Drawing.Color

            ' Any missing or incomplete row data falls back to black rather than throwing.
            If row Is Nothing OrElse row.Cells Is Nothing Then Return Color.Black

            Dim idxOp = row.Cells.IndexOf("op")
            Dim idxOutcomeConfirmed = row.Cells.IndexOf("outcome_is_confirmed")
            Dim idxIncomeConfirmed = row.Cells.IndexOf("income_is_confirmed")

            ' IndexOf returns -1 when the grid lacks the column, which happens if the layout did
            ' not load these fields.
            If idxOp = -1 OrElse idxOutcomeConfirmed = -1 OrElse idxIncomeConfirmed = -1 Then Return Color.Black

            If IsDBNull(row.Cells(idxOp).Value) Then Return Color.Black
            If row.Cells(idxOutcomeConfirmed).Value Is Nothing Then Return Color.Black
            If row.Cells(idxIncomeConfirmed).Value Is Nothing Then Return Color.Black

            ' A DBNull transaction_type stays 0, which matches none of the branches below, so the
            ' row is black.
            Dim type As Integer = 0
            If Not IsDBNull(row.Cells("transaction_type").Value) Then
                type = CInt(row.Cells("transaction_type").Value)
            End If

            ' Types 2 and 3 are greyed by the outcome flag and type 1 by the income flag. For
            ' example, type 2 with outcome_is_confirmed False gives grey 128,128,128, while type 2
            ' with the flag True gives black.
            If (type = 2 OrElse type = 3) AndAlso Not row.Cells(idxOutcomeConfirmed).Value Then
                Return Color.FromArgb(128, 128, 128)
            ElseIf type = 1 AndAlso Not row.Cells(idxIncomeConfirmed).Value Then
                Return Color.FromArgb(128, 128, 128)
            Else
                Return Color.Black
            End If
        End Function

        ''' <summary>
        ''' Appends the total of amount over the rows whose category equals the group title. For
        ''' example, a group titled with a category whose rows hold 100 and 250 ends up with ": 350
        ''' руб." after that title.
        ''' </summary>
        Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)

            If Not String.IsNullOrEmpty(e.Group.Title) AndAlso e.Group.GroupBy = "category" Then
                ' The Sum runs before &= assigns, so the lambda still compares against the
                ' original title. Rows with a null category count as 0.
                e.Group.Title &= String.Format(": {0} руб.", SummaryState.DS_AccountingSummary.AccountingSummary.Sum(Function(summaryRow) If(Not summaryRow.IscategoryNull() AndAlso summaryRow.category = e.Group.Title, summaryRow.amount, 0)))
            End If

        End Sub

#End Region

#Region "Grid Content"

        ''' <summary>Вызывается при обновлении данных грида остатков (загрузка, переключение дат и т.д.)</summary>
        Private Sub OnBalanceDataSourceChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The order matters: styling first, then the height taken from the current row count,
            ' then the switcher bounds from the refreshed state.
            FormatUnconfirmedBalanceRow()
            UpdateBalanceGridHeight()
            UpdateDateSwitcher()
        End Sub

        ''' <summary>Выделяет с учетом неподтвержденных операций курсивом и серым цветом</summary>
        Private Sub FormatUnconfirmedBalanceRow()
            ' The row is found by its caption text, so this literal must stay equal to
            ' UnconfirmedOperationsCaption and to the text the data source puts in the Name
            ' column.
            For Each row As Xceed.Grid.DataRow In BalanceViewGrid.Grid.DataRows
                Dim nameCell = DirectCast(row.Cells("Name"), DataCell)
                If nameCell IsNot Nothing AndAlso nameCell.Value = "с учетом неподтвержденных операций" Then
                    Dim font As New Font(BalanceViewGrid.Grid.Font, FontStyle.Italic)
                    row.Font = font
                    row.ForeColor = Color.FromArgb(128, 128, 128)
                    nameCell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
                End If
            Next
        End Sub

        ''' <summary>
        ''' Height is the template row height times the row count plus the column header height. For
        ''' example, 3 rows of 20 px with a 24 px header give 84.
        ''' </summary>
        Private Sub UpdateBalanceGridHeight()
            'Резервируем высоту грида, чтобы не было скачков
            Dim dataRowsHeight = BalanceViewGrid.Grid.DataRowTemplate.Height * BalanceViewGrid.Grid.DataRows.Count
            Dim columnManagerHeight = 0
            If BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
                columnManagerHeight = CType(BalanceViewGrid.Grid.FixedHeaderRows(0), ColumnManagerRow).Height
            End If
            Dim height = dataRowsHeight + columnManagerHeight

            ' Stored before the extra header line is added, so OnControlResize can add or drop
            ' that line later without recounting rows.
            balanceRowsHeight = height

            ' Below the threshold the headers need a second line, so extraHeaderHeight is reserved
            ' on top.
            If PanelBalance.Width < minWidthForSingleLineHeaders Then
                height += extraHeaderHeight
            End If

            Dim gridHeight = height + BalanceViewGrid.Padding.Vertical
            ' The outer panel also holds BalanceBorder, so it is sized to the border height plus
            ' the grid.
            PanelBalance.ClientSize = New Size(PanelBalance.ClientSize.Width, BalanceBorder.Height + gridHeight)
            BalanceViewGrid.ClientSize = New Size(BalanceViewGrid.ClientSize.Width, gridHeight)
        End Sub

        ''' <summary>
        ''' The switcher spans from the period start to the latest operation date and shows the
        ''' period end as selected.
        ''' </summary>
        Private Sub UpdateDateSwitcher()
            With SummaryState
                Dim settings = SummaryState.AccountsFilterSettings
                pnlChangeBalanceDate.DateFirst = .PeriodBegin
                pnlChangeBalanceDate.DateLast = .MaxOperationDate
                pnlChangeBalanceDate.CurrentDate = .PeriodEnd
                Dim today = DateTime.Now.Date
                ' The tooltip for the jump-to-last button says "today" only when the last
                ' operation falls on today's date.
                If .LastOperationDate = today Then
                    pnlChangeBalanceDate.ToLastTooltipText = "переход на сегодняшний день"
                Else
                    pnlChangeBalanceDate.ToLastTooltipText = "переход к дате последней операции"
                End If
            End With
        End Sub

#End Region


#Region " Общение со вьюхой "


        ''' <summary>
        ''' isFirstChanged is True only on the first load for a state; later calls, such as
        ''' ApplyBalanceDate's, skip the balance grid setup and the date handler wiring.
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal isFirstChanged As Boolean)

            If isFirstChanged Then
                If pnlChangeBalanceDate IsNot Nothing Then
                    ' Removing before adding keeps OnCurrentDateChanged attached once, even when
                    ' the first-load path runs again.
                    RemoveHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf Me.OnCurrentDateChanged
                End If
                SetUpBalanceGrid()
                AddHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf Me.OnCurrentDateChanged
            End If

            MyBase.LoadInterface(isFirstChanged)

            Me.SuspendLayout()

            Panel2.Padding = New Padding(10, 0, 0, 0)
            pnlTop.Padding = New Padding(10, 0, 0, 0)

            ' Saved settings without the deposit or pledge columns would make the viewer
            ' assignments below fail on Nothing, so defaults are applied and the base load is run
            ' again to rebuild the columns.
            If ContentViewGrid.Grid.Columns("deposit_amount") Is Nothing OrElse ContentViewGrid.Grid.Columns("pledge_amount") Is Nothing Then
                ContentViewState.CurrentGridSettings = DefaultGridSettings
                MyBase.LoadInterface(isFirstChanged)
            End If

            If ContentViewGrid.Grid.Columns("transaction_date") IsNot Nothing Then
                'Чтобы этот callback срабатывал только 1 раз при обновлении состояния грида
                RemoveHandler ContentViewGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf OnDocDateSortDirectionChanged
                ' Removing first keeps one subscription, because LoadInterface can run many times
                ' on the same column.
                AddHandler ContentViewGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf OnDocDateSortDirectionChanged
            End If


            'Файл
            ' viewer, который рисует картинку
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New LinkedImageCellViewer()

            'Отображение суммы в виде "11 222,57 руб."
            ContentViewGrid.Grid.Columns("manager_amount").CellViewer = New CenteredTextViewer()
            ContentViewGrid.Grid.Columns("debtor_amount").CellViewer = New CenteredTextViewer()
            ContentViewGrid.Grid.Columns("pledge_amount").CellViewer = New CenteredTextViewer()
            ContentViewGrid.Grid.Columns("deposit_amount").CellViewer = New CenteredTextViewer()

            'Серые разделяющие линии в таблице 
            ContentViewGrid.Grid.GridLineColor = Color.FromArgb(225, 225, 225)
            ContentViewGrid.Grid.GridLineStyle = DashStyle.Solid


            'видимость столбцов информации о состоянии счетов Задатков и Залогового
            Dim currentState = SummaryState
            ' With UseShowAllSettings the stored filters are replaced by the show-all settings for
            ' display, and the stored object is left unchanged.
            Dim settings = currentState.AccountsFilterSettings
            If settings.UseShowAllSettings Then
                settings = AccountSummarySettings.GetShowAllRowsSettings()
            End If

            ContentViewGrid.Grid.Columns("manager_amount").Visible = settings.ShowManagerAccountGroup
            ContentViewGrid.Grid.Columns("debtor_amount").Visible = settings.ShowDebtorAccountGroup

            Dim hasMakingsAccount = currentState.HasMakingsAccount
            ' Deposit and pledge columns are shown only when the filter allows them and the debtor
            ' actually has that account.
            ContentViewGrid.Grid.Columns("deposit_amount").Visible = settings.ShowDepositAccountGroup AndAlso hasMakingsAccount

            Dim hasMortgageAccount = currentState.HasMortgageAccount
            ContentViewGrid.Grid.Columns("pledge_amount").Visible = settings.ShowPledgeAccountGroup AndAlso hasMortgageAccount

            UpdateFiltersDescription()

            ' The balance grid ignores the filters and follows only whether the account exists.
            BalanceViewGrid.Grid.Columns("MakingsBalanceValue").Visible = hasMakingsAccount
            BalanceViewGrid.Grid.Columns("MortgageBalanceValue").Visible = hasMortgageAccount

            pnlBodyBottom.Visible = True 'Вью может перезаписать настройки отображения, даже если не должно было

            Me.ResumeLayout()

            ' LoadDebtorInfo must run before any date change can send statistics, since
            ' OnCurrentDateChanged checks loadedDebtorId.
            LoadDebtorInfo()
            ApplyRowsFilter()

        End Sub

        ''' <summary>
        ''' When the grid is sorted only by transaction_date descending, date_created is added as a
        ''' second key, so operations on the same day keep a stable order. The single-column check
        ''' keeps repeated events from adding it twice.
        ''' </summary>
        Private Sub OnDocDateSortDirectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If ContentViewGrid.Grid.Columns("transaction_date") IsNot Nothing AndAlso ContentViewGrid.Grid.Columns("date_created") IsNot Nothing AndAlso ContentViewGrid.Grid.SortedColumns.Count = 1 Then
                Dim sCol As Xceed.Grid.Column = ContentViewGrid.Grid.SortedColumns(0)
                If sCol.FieldName = "transaction_date" AndAlso sCol.SortDirection = SortDirection.Descending Then
                    ContentViewGrid.Grid.SortedColumns.Add("date_created", False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Применяет текущий фильтр строк (нужно после обновления грида).
        ''' Кроме того, запрещает поиск, если отображаются только последние 50 операций
        ''' </summary>
        Private Sub ApplyRowsFilter()
            ' Show-all settings override the stored ones here in the same way as in LoadInterface.
            Dim settings = SummaryState.AccountsFilterSettings
            If settings.UseShowAllSettings Then
                settings = AccountSummarySettings.GetShowAllRowsSettings()
            End If

            ' In the last-50 mode no period filter applies and search is disabled and hidden.
            ' Otherwise rows are filtered by IsRowInPeriod and the previous search is restored.
            If settings.ShowFirst50Rows Then
                filterableGrid.Filter = Nothing
                m_SearchGrid.IsEnabled = False
                m_SearchGrid.Visibility = System.Windows.Visibility.Hidden
            Else
                filterableGrid.Filter = AddressOf IsRowInPeriod
                m_SearchGrid.IsEnabled = True
                m_SearchGrid.Visibility = System.Windows.Visibility.Visible
                m_SearchGrid.RestoreSearch()
            End If
        End Sub

        ''' <summary>
        ''' Only printable characters start a search; control keys such as Backspace or Enter are
        ''' ignored, and nothing happens while search is disabled.
        ''' </summary>
        Public Overrides Sub OnKeyPressSearch(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If m_SearchGrid.IsEnabled AndAlso Not Char.IsControl(e.KeyChar) Then
                m_SearchGrid.BeginSearch(e.KeyChar.ToString())
            End If
        End Sub


        ' проверка наличия значений в столбце
        Private Function HasColumnValues(ByVal columnName As String) As Boolean
            For Each item As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows()
                If Not item.Cells(columnName) Is Nothing Then
                    If Not item.Cells(columnName).Value Is Nothing Then
                        If Not item.Cells(columnName).Value.Equals(DBNull.Value) Then
                            If Not item.Cells(columnName).Value Is Nothing Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
            Return False
        End Function

        Private Sub UpdateFiltersDescription()
            ' DirectCast assumes ContentViewState is an AccountSummaryView, which holds because it
            ' returns SummaryState.
            Dim currentState As AccountSummaryView = DirectCast(ContentViewState, AccountSummaryView)
            Dim settings As AccountSummarySettings = currentState.AccountsFilterSettings

            If settings.UseShowAllSettings Then
                settings = AccountSummarySettings.GetShowAllRowsSettings()
            End If

            ' Hidden groups are collected and joined in Russian list style. With three entries A,
            ' B and C the text becomes ", кроме A, B и C"; with one entry it becomes ", кроме A".
            Dim disabledList = New List(Of String)
            Dim sb = New StringBuilder()

            If (settings.ShowFirst50Rows) Then sb.Append("Показаны последние 50 записей") Else sb.Append("Показаны все записи")
            If Not settings.ShowManagerAccountGroup Then disabledList.Add("движений средств АУ")
            If Not settings.ShowDebtorAccountGroup Then disabledList.Add("движений средств должника")
            If (currentState.HasMortgageAccount AndAlso Not settings.ShowPledgeAccountGroup) Then disabledList.Add("движений средств по залоговому")
            If (currentState.HasMakingsAccount AndAlso Not settings.ShowDepositAccountGroup) Then disabledList.Add("движений средств по задаткам")
            If Not settings.ShowIncomes Then disabledList.Add("доходов")
            If Not settings.ShowOutcomes Then disabledList.Add("расходов")

            ' The unconfirmed-outcome and bank-commission exclusions are reported only while
            ' outcomes are shown, since otherwise all outcomes are already listed as hidden.
            If (settings.ShowOutcomes AndAlso Not settings.ShowUnacceptedOutcomes) Then disabledList.Add("неподтверждённых расходов")
            If (settings.ShowOutcomes AndAlso Not settings.ShowOutcomesOnBankCommision) Then disabledList.Add("расходов на комиссию банка")

            If (disabledList.Count > 1) Then
                sb.AppendFormat(", кроме {0}", String.Join(", ", disabledList.Take(disabledList.Count - 1).ToArray()))
                sb.AppendFormat(" и {0}", disabledList.Last())
            ElseIf disabledList.Count = 1 Then
                sb.AppendFormat(", кроме {0}", disabledList(0))
            End If

            ' This reads the stored setting rather than the show-all substitute, so the period
            ' text follows the real date range.
            If Not currentState.AccountsFilterSettings.ShowForAllTime Then
                Dim begin = currentState.PeriodBegin
                Dim eEnd = currentState.PeriodEnd
                ' The same start and end day prints a single date, for example ", на 05.03.2021",
                ' and different days print a range.
                If begin.Date = eEnd.Date Then
                    sb.AppendFormat(", на {0}", begin.ToString("dd.MM.yyyy"))
                Else
                    sb.AppendFormat(", с {0} по {1}", begin.ToString("dd.MM.yyyy"), eEnd.ToString("dd.MM.yyyy"))
                End If
            Else
                sb.Append(", за всё время")
            End If

            'Меняем текст в лейбле
            lnkAccountSummaryFilters.Text = sb.ToString()
        End Sub

        ''' <summary>Настраивает столбцы грида остатков.</summary>
        Private Sub SetUpBalanceGrid()
            ' Column widths are measured, not fixed: the name column fits the italic caption, and
            ' the money columns fit a formatted -9999999999, each plus the grid's horizontal
            ' padding.
            Dim baseFont As Font = BalanceViewGrid.Grid.Font
            Dim italicFont As New Font(baseFont, FontStyle.Italic)
            Dim horizontalPadding As Integer = BalanceViewGrid.Padding.Left + BalanceViewGrid.Padding.Right

            Dim textSize As Size = TextRenderer.MeasureText("с учетом неподтвержденных операций", italicFont)
            Dim nameColumnWidth As Integer = textSize.Width + horizontalPadding
            textSize = TextRenderer.MeasureText(StringUtils.FormatCurrency(-9999999999D), italicFont)
            Dim moneyColumnWidth As Integer = textSize.Width + horizontalPadding

            Dim settings As New GridSettings("Balance Selector", "", "", True)
            GridHelper.MakeColumn(settings, "Name", "", nameColumnWidth, False)
            GridHelper.MakeMoneyColumn(settings, "ManagerBalanceValue", "Средства АУ", moneyColumnWidth, False)
            GridHelper.MakeMoneyColumn(settings, "DebtorBalanceValue", "Средства должника", moneyColumnWidth, False)
            GridHelper.MakeMoneyColumn(settings, "MakingsBalanceValue", "Задатки", moneyColumnWidth, False)
            GridHelper.MakeMoneyColumn(settings, "MortgageBalanceValue", "Залоговый", moneyColumnWidth, False)
            GridHelper.MakeMoneyColumn(settings, "CashBalanceValue", "Касса", moneyColumnWidth, False)

            Dim currentState As AccountSummaryView = SummaryState
            ' The layout is built from scratch each time and bound to the state's
            ' BalanceDataSource.
            GridHelper.SetUpGrid(BalanceViewGrid.Grid, settings, currentState.BalanceDataSource)

            For Each column As Xceed.Grid.Column In BalanceViewGrid.Grid.Columns
                If column.FieldName <> "Name" Then
                    ' Every money column gets the centred viewer; Name keeps the default
                    ' alignment.
                    column.CellViewer = New CenteredTextViewer()
                End If
            Next

            ' The date switcher sits above the name column and takes the same width.
            pnlChangeBalanceDate.Width = nameColumnWidth
            ' Called after SetUpGrid, since the header row whose cells are subscribed exists only
            ' once the grid is built.
            SubscribeHeaderCells()
        End Sub


#End Region


#Region " Конструктор "

        Const ColumnIndent As Integer = 8

        ''' <summary>Кегль шрифта по умолчанию.</summary>
        Const DefaultFontSize As Integer = 10

        Const NarrowFontSize As Integer = 10

        ''' <summary>Семейство шрифта.</summary>
        Const FontFamilyName As String = "Segoe UI"

        ''' <summary>Название строки остатка по счету, когда стоят фильтры операций отличные от умолчания.</summary>
        Public Const BalanceTitle As String = "Остаток (подтвержденный документами)"

        ''' <summary>Название строки остатка по счету с учетом неподтвержденных расходов.</summary>
        Public Const UnconfirmedOperationsCaption As String = "с учетом неподтвержденных операций"

        ''' <summary>Добавка в пикселях к высоте текста при расчете высоты строки.</summary>
        Private ReadOnly rowHeightPadding As Integer = 5

        ''' <summary>Высота строк грида остатков вместе с заголовком.</summary>
        Private balanceRowsHeight As Integer = 0

        ''' <summary>Какой должна быть ширина окна, чтобы заголовки влезли расширяя столбцы.</summary>
        Private ReadOnly minWidthForSingleLineHeaders As Integer

        ''' <summary>Высота дополнительной строки с заголовками.</summary>
        Private ReadOnly extraHeaderHeight As Integer

        ''' <summary>
        ''' Holds the debtor whose INN, OGRN and SNILS are cached below. Guid.Empty means nothing is
        ''' loaded yet, and statistics are then not sent.
        ''' </summary>
        Private loadedDebtorId As Guid

        Private debtorInn As String = String.Empty

        Private debtorOgrn As String = String.Empty

        Private debtorSnils As String = String.Empty

        Private rowsCache As List(Of Xceed.Grid.DataRow)


        ''' <summary>
        ''' Thresholds are designed for 96 DPI and scaled up on denser screens. At 144 DPI the
        ''' factor is 1.5, giving 1402 px (CInt rounds 1402.5 to even) and a 30 px extra header.
        ''' </summary>
        Public Sub New()

            Using e As Graphics = Me.CreateGraphics()
                Dim scaleCoeff As Single = e.DpiX / 96
                If e.DpiX > 96 Then
                    minWidthForSingleLineHeaders = CInt(935 * scaleCoeff)
                    extraHeaderHeight = CInt(20 * scaleCoeff)
                Else
                    minWidthForSingleLineHeaders = 935
                    extraHeaderHeight = 20
                End If
            End Using

            InitializeComponent()

        End Sub


        ''' <summary>
        ''' Row height is the measured text height plus rowHeightPadding; for example, text 17 px
        ''' tall gives 22. A missing grid gives 0.
        ''' </summary>
        Private Function MeasureGridDefaultRowHeight(ByVal grid As Xceed.Grid.GridControl) As Integer
            'Высота строки грида по умолчанию. Если шрифт не задан высота не изменяется

            If grid IsNot Nothing Then
                Return System.Windows.Forms.TextRenderer.MeasureText("Height", grid.Font).Height + rowHeightPadding
            Else
                Return 0
            End If

        End Function

        Private Sub OnCurrentDateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim controller = DirectCast(GARTAROBaseController.Instance, MainMenuController)
            ' Statistics need the debtor identifiers, so they are sent only after LoadDebtorInfo
            ' has run once.
            If (loadedDebtorId <> Guid.Empty) Then
                controller.SendDatamartStatisticForGroup(debtorInn, debtorOgrn, debtorSnils, DMStatisticSections.DMAccountSummary)
            End If
            ApplyBalanceDate(pnlChangeBalanceDate.CurrentDate)
        End Sub

        ''' <summary>
        ''' Moves only the period end to the clicked date and recomputes ShowForAllTime. It is True
        ''' when the start is unset or equals the first operation date and the end equals the last
        ''' operation date. For example, with no start and a last operation on 10.03, picking 10.03
        ''' shows everything, while picking 09.03 turns the period filter on.
        ''' </summary>
        Private Sub ApplyBalanceDate(ByVal toDateClick As DateTime)
            Dim currentState = SummaryState
            Dim settings = currentState.AccountsFilterSettings

            currentState.AccountsFilterSettings.DateEnd = toDateClick
            currentState.AccountsFilterSettings.ShowForAllTime = (Not currentState.AccountsFilterSettings.DateBegin.HasValue OrElse currentState.AccountsFilterSettings.DateBegin.Value = currentState.FirstOperationDate) AndAlso currentState.AccountsFilterSettings.DateEnd = currentState.LastOperationDate
            ' The summary is refreshed before the grid is redrawn, so the balance rows show the
            ' new date.
            currentState.RefreshSummary()
            BalanceViewGrid.Grid.Update()
            BalanceViewGrid.Grid.Refresh()

            ' In the last-50 mode the interface is reloaded so that column setup and the row
            ' filter are applied again.
            If settings.ShowFirst50Rows Then LoadInterface(False)
            ' Old search hits may point to rows now outside the period, so they are cleared before
            ' the search is restored.
            filterableGrid.ClearSearchResult()
            UpdateFiltersDescription()
            If Me.m_SearchGrid IsNot Nothing Then
                Me.m_SearchGrid.RestoreSearch()
                Me.m_SearchGrid.Update()
            End If

            'Делаем первую строку активной
            HighlightFirstRow()
        End Sub

        Private Sub HighlightFirstRow()
            ' The command is handled by the controller, by name, not by this control.
            Me.Controller.DoCommand("HighlightFirstGridRow")
        End Sub

        ''' <summary>Отфильтровывает строки, находящиеся вне выбранного периода.</summary>
        Private Function IsRowInPeriod(ByVal row As Xceed.Grid.DataRow) As Boolean
            ' ShowForAllTime bypasses the date check, so every row is visible. Otherwise a row is
            ' kept when its transaction date, without the time, lies between PeriodBegin and
            ' PeriodEnd inclusive.
            Dim filterSettings = SummaryState.AccountsFilterSettings
            Dim currentState As AccountSummaryView = (Me.SummaryState)
            Dim isVisible As Boolean = True

            If Not filterSettings.ShowForAllTime Then
                ' Value is Object and .Date is bound late, so this relies on the cell holding a
                ' date.
                Dim transactionDate = CDate(row.Cells("transaction_date").Value.Date)
                'Оставляем строки в рамках выбранного периода
                isVisible = (transactionDate >= currentState.PeriodBegin AndAlso transactionDate <= currentState.PeriodEnd)
            End If
            Return isVisible
        End Function

#End Region


#Region " Общее "

        ''' <summary>
        ''' The database is queried only when the debtor differs from the cached one. The
        ''' identifiers are cleared first, so a debtor without records, or with null fields, leaves
        ''' them empty instead of keeping the previous debtor's values.
        ''' </summary>
        Private Sub LoadDebtorInfo()
            If loadedDebtorId <> Me.GARTAROState.DebtorID Then
                debtorInn = String.Empty
                debtorOgrn = String.Empty
                debtorSnils = String.Empty
                Dim res = BO.DeptorBO.GetById(Me.GARTAROState.DebtorID)
                If res.Deptor.Count > 0 Then
                    Dim row As DeptorDS.DeptorRow = res.Deptor(0)

                    If Not row.IsinnNull() Then debtorInn = row.inn
                    If Not row.IsogrnNull() Then debtorOgrn = row.ogrn
                    ' SNILS is stored after ClearSnilsFormat, in the form sent with the
                    ' statistics.
                    If Not row.IssnilsNull() Then debtorSnils = StringUtils.ClearSnilsFormat(row.snils)
                End If
                loadedDebtorId = Me.GARTAROState.DebtorID
            End If
        End Sub

        ''' <summary>
        ''' Only records an analytics event; the date change itself arrives through
        ''' CurrentDateChanged.
        ''' </summary>
        Private Sub OnDateArrowClick(ByVal sender As Object, ByVal e As AccountHandledArgs)
            GoogleAnalytics.Instance().SendAction("Денежные операции", "Переключатель дат", "Стрелки")
        End Sub

        ''' <summary>Вызывается при нажатии на календарь. См. <see cref="pnlChangeBalanceDate"/>.</summary>
        Private Sub OnCalendarClick()
            GoogleAnalytics.Instance().SendAction("Денежные операции", "Переключатель дат", "Календарь")
        End Sub

        Private Sub OpenInstruction()
            Dim url As String = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.AccountSummary)
            OpenUrl(url)
        End Sub

        ''' <summary>
        ''' If ShellExecute throws, the error is logged and the URL is passed to iexplore.exe
        ''' instead; a failure there is not caught.
        ''' </summary>
        Private Sub OpenUrl(ByVal url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Private Sub OnInstructionLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkLabelInstruction.LinkClicked
            Me.OpenInstruction()
        End Sub


#End Region


        ''' <summary>
        ''' The hand cursor shows that balance headers are clickable; sorting is disabled on them in
        ''' SubscribeHeaderCells.
        ''' </summary>
        Private Sub OnHeaderCellMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
            Me.Cursor = Cursors.Hand
        End Sub


        Private Sub OnHeaderCellMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
            Me.Cursor = Cursors.Arrow
        End Sub

        ''' <summary>A click on a balance column's header opens the properties of that account group.</summary>
        Private Sub OnHeaderCellClick(ByVal sender As Object, ByVal e As EventArgs)
            ' Each money column maps to its account properties command. The Name column and any
            ' other field leave command as Nothing, so clicking them does nothing.
            Dim command As String = Nothing
            Select Case DirectCast(sender, Cell).FieldName
                Case "ManagerBalanceValue" : command = FormCommandNames.ManagerAccountProps
                Case "DebtorBalanceValue" : command = FormCommandNames.DebtorAccountProps
                Case "MakingsBalanceValue" : command = FormCommandNames.DepositAccountProps
                Case "MortgageBalanceValue" : command = FormCommandNames.PledgeAccountProps
                Case "CashBalanceValue" : command = FormCommandNames.CashAccountProps
            End Select
            If command IsNot Nothing Then Me.Controller.DoCommand(command)
        End Sub

        ''' <summary>
        ''' Sorting and reordering are switched off so that a header click only opens the account
        ''' properties. Without a header row nothing is subscribed.
        ''' </summary>
        Private Sub SubscribeHeaderCells()
            Dim head As ColumnManagerRow
            If Me.BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
                head = DirectCast(Me.BalanceViewGrid.Grid.FixedHeaderRows(0), ColumnManagerRow)
                head.AllowSort = False
                head.AllowColumnReorder = False

                For Each headerCell As Cell In head.Cells
                    AddHandler headerCell.MouseEnter, AddressOf OnHeaderCellMouseEnter
                    AddHandler headerCell.MouseLeave, AddressOf OnHeaderCellMouseLeave
                    AddHandler headerCell.Click, AddressOf OnHeaderCellClick
                Next
            End If
        End Sub

        Private Sub OnFiltersLinkClicked(ByVal sender As Object, ByVal e As EventArgs)
            Me.Controller.DoCommand("OpenFormAccountSummaryFiltersDialog")
        End Sub

        Private Sub ApplyAmountForeColors(ByVal aRow As Xceed.Grid.DataRow)

            Dim amountColumns() As String _
            = New String() {"debtor_amount",
                            "manager_amount",
                            "deposit_amount",
                            "pledge_amount"}

            ' Non-positive amounts take the row's text colour, so a greyed unconfirmed row keeps
            ' its amounts grey, while positive amounts are always green.
            Dim selectedColor As System.Drawing.Color = GetRowForeColor(aRow)

            For Each columnName As String In amountColumns

                If Not IsDBNull(aRow.Cells(columnName).Value) Then
                    Dim result As Xceed.Grid.Cell = aRow.Cells(columnName)

                    If CDec(result.Value) > 0 Then
                        result.ForeColor = Color.Green
                    Else
                        result.ForeColor = selectedColor
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Repeats the height rule of UpdateBalanceGridHeight on resize using the stored
        ''' balanceRowsHeight, so crossing the width threshold adds or removes the extra header line
        ''' without recounting rows.
        ''' </summary>
        Private Sub OnControlResize(ByVal sender As Object, ByVal e As EventArgs)
            Dim height As Integer = 0
            If PanelBalance.Width < minWidthForSingleLineHeaders Then
                height = balanceRowsHeight + extraHeaderHeight
            Else
                height = balanceRowsHeight
            End If

            'Выходим если изменения отсутствуют
            If BalanceViewGrid.Grid.ClientSize.Height = height Then
                Return
            End If

            Dim gridHeight = height + BalanceViewGrid.Padding.Vertical

            ' Panel and grid are resized together, just as in UpdateBalanceGridHeight, so the
            ' border stays below the grid.
            PanelBalance.ClientSize = New Size(PanelBalance.ClientSize.Width, gridHeight + BalanceBorder.Height)
            BalanceViewGrid.ClientSize = New Size(BalanceViewGrid.ClientSize.Width, gridHeight)

        End Sub

    End Class

End Namespace
