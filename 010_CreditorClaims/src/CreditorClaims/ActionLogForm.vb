' Shows the user action log one page at a time in a grid, with filters for date range, event type,
' author, procedure and section, sorting by column header, and a three-link paginator. Every
' reload goes through GetLogRecords, which asks LogsBO for one page and the total row count using
' the shared logFilter, rebinds the grid, and then redraws the paginator from currentPageNum,
' pagesCount and the numberPage1–3 window. The filter, clear and header-click handlers only change
' logFilter and the sort state before calling it, and the page links only move currentPageNum and
' the window. Opening a row shows its event in a separate ActionLogRecordForm.
Imports System.Globalization
Imports System.Windows.Forms

Imports GARTARO.Domain
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class ActionLogForm
    ''' <summary>
    ''' Rows of the current page in grid order, rebuilt on every load and copied into bsLogs;
    ''' ViewRow uses the grid row index to look a record up in bsLogs.
    ''' </summary>
    Private itemsList As List(Of ActionLogInfo) = New List(Of ActionLogInfo)
    Private bsLogs As BindingSource = New BindingSource

    ''' <summary>
    ''' Appended to closed procedures in the procedure combo and stripped again in btnFilter_Click,
    ''' so the filter receives only the "d_name p_shortname" text.
    ''' </summary>
    Private CLOSED_PROCEDURE_SUFFIX As String = " (закрыта)"

    Private logRowsCount As Integer = 0

    ''' <summary>
    ''' 1-based page shown now. numberPage1..3 are the numbers shown on the three page links, a
    ''' sliding window that the link handlers move along with it.
    ''' </summary>
    Private currentPageNum As Integer = 1
    Private pagesCount As Integer = 1

    Private numberPage1 As Integer = 1
    Private numberPage2 As Integer = 2
    Private numberPage3 As Integer = 3

    ''' <summary>
    ''' Index of the column whose header was last clicked, -1 when none; GetLogRecords uses it to
    ''' redraw the glyph and btnClear_Click to remove it.
    ''' </summary>
    Private sortColumnNumber As Integer = -1
    Private sortOrder As SortOrder = SortOrder.None
    ''' <summary>
    ''' Holds every filter and sort setting sent to LogsBO. Handlers change it and then reload, and
    ''' btnClear_Click replaces it with a new instance.
    ''' </summary>
    Private logFilter As UserActionLogFilter = New UserActionLogFilter

    Private ReadOnly MAX_ROWS_PER_PAGE As Integer = 10
    Private ReadOnly NORMAL_LINK_COLOR As Color = Color.DimGray
    Private ReadOnly ACTIVE_PAGE_LINK_COLOR As Color = Color.Blue

    Private ReadOnly DATETIME_FORMAT As String = "#yyyy-MM-dd HH:mm:ss#"

    Sub New()
        InitializeComponent()

        If Settings.Instance.ASaveLog Then
            Label6.Visible = False
        End If

        'для того, чтобы текст в ячейке переходил на новую строку
        DataGridView1.DefaultCellStyle.WrapMode = DataGridViewTriState.True

        ' Loads page 1 with the empty filter before the author and procedure combos are filled.
        GetLogRecords()

        'получение списка пользователей
        Dim dsUser As New UserDS
        Dim litreUsers As List(Of UserDS.UserRow) = UserBO.GetProUsers().User.ToList()
        Dim listUsers As List(Of UserDS.UserRow) = litreUsers.OrderBy(Function(userRow) userRow.login).ToList()
        For Each item In listUsers
            cmbAuthor.Items.Add(item.login)
        Next

        'получение списка процедур
        Dim liTemps As List(Of ManagerProcedureDS.ManagerProcedureRow) = ManagerProcedureBO.GetAll().ManagerProcedure.ToList()
        ' Ordering by the Boolean closed puts open procedures (False) before closed ones, and
        ' ThenBy sorts each group by d_name.
        Dim liTempsets As IOrderedEnumerable(Of ManagerProcedureDS.ManagerProcedureRow) = liTemps.OrderBy(Function(procRow) procRow.closed)
        Dim recItems As List(Of ManagerProcedureDS.ManagerProcedureRow) = liTempsets.ThenBy(Function(procRow) procRow.d_name).ToList()
        For Each item In recItems
            If item.closed Then
                ' The displayed text is d_name, a space and p_shortname; btnFilter_Click removes
                ' the suffix again to get the procedure name for the filter.
                cmbProcedure.Items.Add(item.d_name & " " & item.p_shortname & CLOSED_PROCEDURE_SUFFIX)
            Else
                cmbProcedure.Items.Add(item.d_name & " " & item.p_shortname)
            End If
        Next

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub


    ''' <summary>
    ''' Fetches one page and the total count with the same logFilter, so the page and the page count
    ''' agree. It then rebuilds itemsList and bsLogs from scratch and redraws the paginator.
    ''' </summary>
    Private Sub GetLogRecords()
        Me.Cursor = Cursors.WaitCursor

        Dim logs As LogsDS = LogsBO.GetLogsByPage(currentPageNum, MAX_ROWS_PER_PAGE, logFilter)
        logRowsCount = LogsBO.GetLogRowsCount(logFilter)
        ' Ceiling division: 25 rows give 25 \ 10 = 2 with remainder 5, so 3 pages; 20 rows give
        ' exactly 2; 0 rows give 0 pages, and the label then reads page 1 of 0.
        pagesCount = (logRowsCount \ MAX_ROWS_PER_PAGE)
        If (logRowsCount Mod MAX_ROWS_PER_PAGE) > 0 Then
            pagesCount += 1
        End If

        DataGridView1.Rows.Clear()
        DataGridView1.ClearSelection()
        bsLogs.Clear()
        itemsList.Clear()
        lblLogRowsCount.Text = String.Format("Страница {0} из {1}. Всего записей: {2}", currentPageNum, pagesCount, logRowsCount)

        For Each logRow In logs.Logs
            Dim item As ActionLogInfo = New ActionLogInfo()
            item.ДатаИзменения = logRow.date_change
            item.Событие = logRow.act_event
            item.Оператор = logRow._user_name
            item.Описание = logRow.description
            ' id_record may be null; idЗаписи is then left unset.
            If Not logRow.Isid_recordNull Then
                item.idЗаписи = logRow.id_record.ToString()
            End If
            item.НазваниеПроцедуры = logRow._procedure_name
            item.НазваниеРаздела = logRow.name_section
            item.НазваниеТаблицы = logRow.name_table
            item.idПроцедуры = logRow.manproc_id.ToString()

            itemsList.Add(item)
        Next

        itemsList.ForEach(Sub(obinfo)
                              bsLogs.Add(obinfo)
                          End Sub)

        DataGridView1.DataSource = bsLogs

        ' Must run after pagesCount is recomputed: enabled states first, then link texts, then
        ' colors.
        FillingPaginator()

        FillCurrentNumbers()
        SetCurrentStyle()

        ' Reapplies the remembered direction to the header, because SortingDataGridView reads the
        ' glyph to choose the next direction.
        If (sortColumnNumber > -1) Then
            DataGridView1.Columns(sortColumnNumber).HeaderCell.SortGlyphDirection = sortOrder
        End If

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub OnDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If e.RowIndex > -1 Then
            ViewRow()
        End If
    End Sub

    ''' <summary>
    ''' The first click on a column, or a click on one shown ascending, sorts descending; a click on
    ''' a descending column sorts ascending. The sort is applied by reloading through logFilter, and
    ''' the current page number is kept.
    ''' </summary>
    Private Sub SortingDataGridView(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick

        sortColumnNumber = e.ColumnIndex

        If (DataGridView1.Columns(sortColumnNumber).HeaderCell.SortGlyphDirection = SortOrder.None OrElse DataGridView1.Columns(sortColumnNumber).HeaderCell.SortGlyphDirection = SortOrder.Ascending) Then
            sortOrder = SortOrder.Descending
        Else
            sortOrder = SortOrder.Ascending
        End If

        SortLog(DataGridView1.Columns(sortColumnNumber).Name)
    End Sub


    ''' <summary>
    ''' Maps the grid column name to the server sort key; any other column falls to Нет, while the
    ''' direction is still stored in the filter.
    ''' </summary>
    Private Sub SortLog(columnName As String)
        Select Case (columnName)
            Case "DateColumn"
                logFilter.SortBy = UserActionLogSortBy.ДатаИзменения
            Case "NameManProcColumn"
                logFilter.SortBy = UserActionLogSortBy.НазваниеПроцедуры
            Case "AuthorColumn"
                logFilter.SortBy = UserActionLogSortBy.Оператор
            Case "ActEventColumn"
                logFilter.SortBy = UserActionLogSortBy.Событие
            Case "DescriptionColumn"
                logFilter.SortBy = UserActionLogSortBy.Описание
            Case "NameSectionColumn"
                logFilter.SortBy = UserActionLogSortBy.НазваниеРаздела
            Case Else
                logFilter.SortBy = UserActionLogSortBy.Нет
        End Select

        logFilter.IsSortAscending = (sortOrder = SortOrder.Ascending)
        GetLogRecords()
    End Sub

    Private Sub btnOpenRecord_Click(sender As Object, e As EventArgs) Handles btnOpenRecord.Click
        If DataGridView1.CurrentRow IsNot Nothing Then
            ViewRow()
        End If
    End Sub

    ''' <summary>
    ''' Reports the filtered section to the datamart statistics. An empty selection, or a section
    ''' not listed here, sends nothing.
    ''' </summary>
    Private Sub OnSelectedSection()
        If cmbSection.SelectedItem IsNot Nothing Then
            Dim selectedSection = cmbSection.SelectedItem.ToString()
            Dim controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)

            Select Case selectedSection
                Case "Делопроизводство"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogForManagerTasks)
                Case "Доходы/Расходы"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogIncomeConsumption)
                Case "Реестр кредиторов"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogCreditorMeetings)
                Case "Текущие требования"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogCurrentRequirements)
                Case "Реестр жилых помещений"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogFlatReestr)
                Case "Контрагенты"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogContractor)
                Case "Планирование"
                    controller.SendDatamartStatistic(DMStatisticSections.FormActionLogPlanning)
            End Select
        End If
    End Sub

    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        Dim date_begin As Date
        ' Unless the begin box holds a valid date (read as the validation reads it: Mono's
        ' MaskedTextBox has no ValidateText), both bounds are cleared, and the end date is ignored
        ' even if it is filled.
        If Validation.ValidationContext.DateIsValid(mtbDateBegin, False) Then
            date_begin = Date.MinValue
            ' Only the hour, minute and second of the time picker are added: "05.03.2021" with the
            ' picker at 14:30:15 gives 2021-03-05 14:30:15.
            If Date.TryParseExact(mtbDateBegin.Text, "dd.MM.yyyy", CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, date_begin) Then
                logFilter.DateBegin = date_begin.Date
                logFilter.DateBegin = logFilter.DateBegin.Value.AddHours(dtpTimeBegin.Value.Hour)
                logFilter.DateBegin = logFilter.DateBegin.Value.AddMinutes(dtpTimeBegin.Value.Minute)
                logFilter.DateBegin = logFilter.DateBegin.Value.AddSeconds(dtpTimeBegin.Value.Second)
            Else
                logFilter.DateBegin = Nothing
            End If

            ' The end date is parsed on its own; if it can't be parsed, DateFinish becomes Nothing
            ' and only the begin bound applies.
            Dim date_end As Date = Date.MinValue
            If Date.TryParseExact(mtbDateEnd.Text, "dd.MM.yyyy", CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, date_end) Then
                logFilter.DateFinish = date_end.Date
                logFilter.DateFinish = logFilter.DateFinish.Value.AddHours(dtpTimeEnd.Value.Hour)
                logFilter.DateFinish = logFilter.DateFinish.Value.AddMinutes(dtpTimeEnd.Value.Minute)
                logFilter.DateFinish = logFilter.DateFinish.Value.AddSeconds(dtpTimeEnd.Value.Second)
            Else
                logFilter.DateFinish = Nothing
            End If
        Else
            logFilter.DateBegin = Nothing
            logFilter.DateFinish = Nothing
        End If

        ' Each combo contributes its text only when an item is selected; otherwise that criterion
        ' is set to an empty string.
        If cmbTypeAction.SelectedIndex > -1 Then
            logFilter.ActEvent = cmbTypeAction.Text
        Else
            logFilter.ActEvent = String.Empty
        End If
        If cmbAuthor.SelectedIndex > -1 Then
            logFilter.AuthorUsername = cmbAuthor.Text
        Else
            logFilter.AuthorUsername = String.Empty
        End If
        If cmbProcedure.SelectedIndex > -1 Then
            ' For example "Name ABC (закрыта)" becomes "Name ABC", the same form that open
            ' procedures already have.
            Dim trimmText As String = cmbProcedure.Text.Replace(CLOSED_PROCEDURE_SUFFIX, String.Empty).Trim()
            logFilter.ProcedureName = trimmText
        Else
            logFilter.ProcedureName = String.Empty
        End If
        If cmbSection.SelectedIndex > -1 Then
            logFilter.NameSection = cmbSection.Text
        Else
            logFilter.NameSection = String.Empty
        End If

        ' Returns to page 1 before loading, since the filtered result may have fewer pages than
        ' the current page number.
        ReinitializeCurrentNumbers()

        GetLogRecords()

        OnSelectedSection()
    End Sub

    Private Sub ViewRow()
        ' The grid is bound to bsLogs and sorting is done by reloading, not by reordering bsLogs,
        ' so the grid row index is also the bsLogs index. The record form is opened without
        ' blocking this one.
        Dim rowIndex As Integer = DataGridView1.CurrentRow.Index
        Dim currentLog As ActionLogInfo = DirectCast(bsLogs.Item(rowIndex), ActionLogInfo)

        Dim frmRecordView As ActionLogRecordForm = New ActionLogRecordForm(currentLog.Событие, currentLog.ДатаИзменения.Value, currentLog.Оператор, currentLog.Описание)
        frmRecordView.Show()
    End Sub

    ''' <summary>
    ''' Clears the date boxes and all combos and drops filter and sort by replacing logFilter. The
    ''' glyph is removed from the previously sorted column before sortColumnNumber is reset, because
    ''' that index is needed to find it. The time pickers and the current page number are left as
    ''' they are.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        mtbDateBegin.Text = String.Empty
        mtbDateEnd.Text = String.Empty
        cmbAuthor.SelectedIndex = -1
        cmbProcedure.SelectedIndex = -1
        cmbSection.SelectedIndex = -1
        cmbTypeAction.SelectedIndex = -1

        logFilter = New UserActionLogFilter
        If (sortColumnNumber > -1) Then
            DataGridView1.Columns(sortColumnNumber).HeaderCell.SortGlyphDirection = SortOrder.None
        End If
        sortColumnNumber = -1
        sortOrder = SortOrder.None
        GetLogRecords()
    End Sub

    Private Sub linkFirstPage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkFirstPage.LinkClicked
        ReinitializeCurrentNumbers()
        GetLogRecords()
    End Sub

    ''' <summary>
    ''' Resets to page 1 and window 1-2-3 only when not already on page 1; on page 1 nothing
    ''' changes.
    ''' </summary>
    Private Sub ReinitializeCurrentNumbers()
        If currentPageNum > 1 Then
            currentPageNum = 1
            numberPage1 = 1
            numberPage2 = 2
            numberPage3 = 3
        End If
    End Sub

    Private Sub linkPreviousPage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPreviousPage.LinkClicked
        ' When the window can move down, it shifts by one unless the last page is current. Example
        ' with 5 pages: window 3-5 on page 5 gives page 4 with the window still 3-5; from page 4
        ' the window becomes 2-4 on page 3. With the window at 1-3, only the page number drops.
        If numberPage1 > 1 Then
            If currentPageNum < pagesCount Then 'текущая страница не последняя
                numberPage1 -= 1
                numberPage2 -= 1
                numberPage3 -= 1
            End If
            currentPageNum -= 1
            GetLogRecords()
        ElseIf currentPageNum > 1 Then
            currentPageNum -= 1
            GetLogRecords()
        End If
    End Sub

    Private Sub linkPage1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPage1.LinkClicked
        ' Clicking the left link centres the window on the clicked page when possible: window 3-5,
        ' click 3 gives page 3 with window 2-4. With the window at 1-3, page 1 becomes current and
        ' nothing moves.
        currentPageNum = numberPage1
        If numberPage1 > 1 Then ' страница 1 не первая 
            numberPage1 -= 1
            numberPage2 = currentPageNum
            numberPage3 = currentPageNum + 1
        End If

        GetLogRecords()
    End Sub

    Private Sub linkPage2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPage2.LinkClicked
        ' The middle link only changes the current page; the window never moves.
        currentPageNum = numberPage2

        GetLogRecords()
    End Sub

    Private Sub linkPage3_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPage3.LinkClicked
        ' Centres the window on the clicked page unless it is the last one: with 10 pages, window
        ' 1-3, click 3 gives page 3 with window 2-4. On the last page the window stays.
        currentPageNum = numberPage3
        If numberPage3 < pagesCount Then 'страница 3 не последняя 
            numberPage1 = currentPageNum - 1
            numberPage2 = currentPageNum
            numberPage3 += 1
        End If
        GetLogRecords()
    End Sub

    Private Sub linkNextPage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkNextPage.LinkClicked
        ' Example with 10 pages and window 1-3: from page 1 the window stays and page 2 becomes
        ' current; from page 2 the window becomes 2-4 on page 3. Once link 3 shows the last page,
        ' only the page number advances.
        If numberPage3 < pagesCount Then 'страница 3 не последняя 
            If currentPageNum > 1 Then
                numberPage1 += 1
                numberPage2 += 1
                numberPage3 += 1
            End If
            currentPageNum += 1
            GetLogRecords()
        ElseIf currentPageNum < pagesCount Then
            currentPageNum += 1
            GetLogRecords()
        End If
    End Sub

    Private Sub linkLastPage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkLastPage.LinkClicked
        ' Jumps to the last page and shows the last three numbers: with 7 pages the window becomes
        ' 5-7. With 2 pages the window stays 1-3, and FillingPaginator disables link 3.
        If currentPageNum < pagesCount Then
            currentPageNum = pagesCount
            If pagesCount > 2 Then ' 3 отображаемые страницы не меньше чем последняя
                numberPage1 = pagesCount - 2
                numberPage2 = pagesCount - 1
                numberPage3 = pagesCount
            End If
            GetLogRecords()
        End If
    End Sub

    Private Sub FillingPaginator()
        ' linkPage1 is never disabled. Links 2 and 3 are disabled when there are too few pages for
        ' them, but their numbers still show.
        linkFirstPage.Enabled = (currentPageNum > 1)
        linkPreviousPage.Enabled = (currentPageNum > 1)
        linkLastPage.Enabled = (currentPageNum < pagesCount)
        linkNextPage.Enabled = (currentPageNum < pagesCount)

        linkPage2.Enabled = (pagesCount > 1)
        linkPage3.Enabled = (pagesCount > 2)
    End Sub

    Private Sub FillCurrentNumbers()
        linkPage1.Text = CStr(numberPage1)
        linkPage2.Text = CStr(numberPage2)
        linkPage3.Text = CStr(numberPage3)
    End Sub

    Private Sub SetCurrentStyle()
        ' The link showing the current page is drawn dim gray and the other two blue.
        If numberPage1 = currentPageNum Then
            linkPage1.LinkColor = NORMAL_LINK_COLOR
        Else
            linkPage1.LinkColor = ACTIVE_PAGE_LINK_COLOR
        End If
        If numberPage2 = currentPageNum Then
            linkPage2.LinkColor = NORMAL_LINK_COLOR
        Else
            linkPage2.LinkColor = ACTIVE_PAGE_LINK_COLOR
        End If
        If numberPage3 = currentPageNum Then
            linkPage3.LinkColor = NORMAL_LINK_COLOR
        Else
            linkPage3.LinkColor = ACTIVE_PAGE_LINK_COLOR
        End If
    End Sub

    Private Sub OnLoad(sender As Object, e As EventArgs) Handles Me.Load
        ' Sends the form-level statistic once, when the form loads.
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.FormActionLog)
    End Sub

    ''' <summary>
    ''' When a date box is entered empty, the caret is moved to the start. It is posted with
    ''' BeginInvoke so it runs after the current focus and click messages have been processed.
    ''' </summary>
    Private Sub OnGotFocus(sender As Object, e As EventArgs) Handles mtbDateBegin.Enter, mtbDateEnd.Enter
        Dim maskedBox = TryCast(sender, MaskedTextBox)
        If maskedBox IsNot Nothing AndAlso maskedBox.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() maskedBox.Select(0, 0)))
        End If
    End Sub

End Class
End Namespace
