''' <summary>
''' Shows a settlement search window: on load it restores the saved window geometry, binds the
''' region list to the region filter box and builds the grid's column layout. Applying the filter
''' replaces SearchContext with a new search result and binds the grid to its Settlements table.
''' UpdateLeftPanelState runs after every selection or data change. It counts the selected rows and
''' records the current row's ID, and these two values enable the menu items and guard the edit and
''' delete actions. Buttons, menu items, double-click and keys all route to the same three private
''' new, edit and delete actions.
''' </summary>
Public Class MainForm

#Region "Fields"
    ''' <summary>
    ''' Stays False until Load has applied the stored geometry, so the SizeChanged and
    ''' LocationChanged events raised by those assignments do not write half-restored values back to
    ''' AppSettings.
    ''' </summary>
    Dim m_AllowSaveWindowState As Boolean = False
    ''' <summary>
    ''' Holds the latest search result. Each filter apply replaces it, and the grid is bound to its
    ''' Settlements table.
    ''' </summary>
    Dim SearchContext As Directory
    ''' <summary>
    ''' Set only by UpdateLeftPanelState. It is 0 while the grid has no data source.
    ''' </summary>
    Dim m_SelectedRowsCount As Integer
    Dim BaseCtx As Directory

#End Region

#Region "Constructors"
    ' Конструктор класса.
    Public Sub New()
        MyBase.New()

        ' Вызов метода InitializeComponent обязателен для конструктора класса.
        InitializeComponent()

    End Sub

#End Region

#Region "Form Message Handlers"

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Перед инициализацией элеметов загружаем состояние окна
        Me.Width = AppSettings.Instance.WindowWidth
        Me.Height = AppSettings.Instance.WindowHeight
        Me.Left = AppSettings.Instance.WindowLeft
        Me.Top = AppSettings.Instance.WindowTop

        ' Maximized is applied after the normal bounds, so un-maximizing later returns the window
        ' to the stored normal size and position.
        If AppSettings.Instance.WindowMaximized Then
            Me.WindowState = FormWindowState.Maximized
        End If

        m_AllowSaveWindowState = True

        ' Kept in a field because the region combo stays bound to its Regions table for the life
        ' of the form.
        BaseCtx = RegionCatalog.LoadRegions()

        cmbFilterRegion.DataSource = BaseCtx.Regions
        cmbFilterRegion.DisplayMember = "FullName"
        ConfigureGridColumns()

        UpdateLeftPanelState()
    End Sub

    ''' <summary>
    ''' While minimized, WindowMaximized is left as it was, so a window minimized from maximized
    ''' reopens maximized. Bounds are saved only in Normal state, so the maximized size never
    ''' overwrites the stored normal bounds.
    ''' </summary>
    Private Sub FormMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged, MyBase.LocationChanged
        If m_AllowSaveWindowState Then
            If Me.WindowState <> FormWindowState.Minimized Then
                AppSettings.Instance.WindowMaximized = (Me.WindowState = FormWindowState.Maximized)
            End If
            If Me.WindowState = FormWindowState.Normal Then
                AppSettings.Instance.WindowWidth = Me.Width
                AppSettings.Instance.WindowHeight = Me.Height
                AppSettings.Instance.WindowLeft = Me.Left
                AppSettings.Instance.WindowTop = Me.Top
            End If
        End If
    End Sub

    Private Sub ctlGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlGrid.DoubleClick
        mnuSettingEdit_Click()
    End Sub

    Private Sub ctlGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlGrid.MouseDown
        UpdateLeftPanelState()
    End Sub

    Private Sub ctlGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ctlGrid.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Only a bare Enter opens the editor. For example, Ctrl+Enter or Shift+Enter does
                ' nothing here.
                If Not e.Alt And Not e.Control And Not e.Shift Then
                    mnuSettingEdit_Click()
                End If
            Case Keys.Insert
                mnuSettingNew_Click()
            Case Keys.Delete
                mnuSettingDelete()
        End Select
    End Sub

    Private Sub ctlGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlGrid.CurrentCellChanged
        UpdateLeftPanelState()
    End Sub

#End Region

    Private Sub btnFilterApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterApply.Click
        Dim RegionName As String = cmbFilterRegion.Text
        Dim SubRegionName As String = cmbFilterSubRegion.Text
        Dim SettlementName As String = txtFilterName.Text
        Dim SettlementIndex As String = txtFilterIndex.Text

        ' The filter texts are passed exactly as typed, including the empty strings left by Reset.
        SearchContext = SettlementRepository.SearchSettlements(RegionName, SubRegionName, SettlementName, SettlementIndex)

        ' И обновляем таблицу.
        ctlGrid.DataSource = SearchContext.Settlements

        ' Обновляем заголовок таблицы
        ctlGrid.CaptionText = "Найдено записей: " & SearchContext.Settlements.Count
        ' The grid's data source has just changed, so the old selection count and current ID no
        ' longer apply and must be recomputed.
        UpdateLeftPanelState()

    End Sub

    ''' <summary>
    ''' Only the filter inputs are cleared. The grid keeps showing the last result until Apply is
    ''' pressed again.
    ''' </summary>
    Private Sub btnFilterReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterReset.Click
        cmbFilterRegion.Text = ""
        cmbFilterSubRegion.Text = ""
        txtFilterName.Text = ""
        txtFilterIndex.Text = ""
    End Sub

#Region "Setting list actions: new, edit, delete"

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        mnuSettingNew_Click()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        mnuSettingEdit_Click()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        mnuSettingDelete()
    End Sub

    Private Sub mnuSettlementNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettlementNew.Click
        mnuSettingNew_Click()
    End Sub

    Private Sub mnuSettlementProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettlementProps.Click
        mnuSettingEdit_Click()
    End Sub

    Private Sub mnuSettlementDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettlementDelete.Click
        mnuSettingDelete()
    End Sub

    ''' <summary>
    ''' -1 means there is no current row, and the edit action returns without opening a form when it
    ''' sees this value.
    ''' </summary>
    Private m_mnuCurrentSettingID As Long = -1

    ' Обновляем состояние панели. Вызываем этот метод каждый раз как меняется выделение в списке.
    Private Sub UpdateLeftPanelState()
        ' Узнаем кол-во выделенных строк в таблице.
        m_SelectedRowsCount = 0

        ' Before the first search the grid is unbound, so the count stays 0 and both Props and
        ' Delete are disabled.
        If Not ctlGrid.DataSource Is Nothing Then
            ' The form's currency manager for the bound table supplies the row count and the
            ' current row view.
            With Me.BindingContext.Item(ctlGrid.DataSource)
                Dim LastItem As Integer = .Count - 1
                Dim SelectedRows As Integer = 0

                ' Между прочим, выделения как такового в DataGrid нет. И мы не можем
                ' просто перебрать выделенные строки, а перебираем все строки
                ' и проверяем, не выделена ли она в списке.

                ' Проверяем кол-во выделенных строк.
                For curitem As Integer = 0 To LastItem
                    ' Every row is tested by position because DataGrid exposes no collection of
                    ' selected rows.
                    If ctlGrid.IsSelected(curitem) Then
                        SelectedRows += 1
                    End If
                Next

                ' Если мы ничего не выделили, но у нас есть активная строка,
                ' то значит у нас была выделена только 1 запись.
                If SelectedRows = 0 AndAlso ctlGrid.CurrentRowIndex >= 0 AndAlso LastItem >= 0 Then
                    SelectedRows = 1
                End If

                ' Сохраняем значение уже после всех проверок.
                m_SelectedRowsCount = SelectedRows

                ' Если у нас есть выделенная строка, то сохраняем её ID.
                ' Mono's DataGrid keeps CurrentRowIndex 0 for an empty list (.NET's is -1).
                If ctlGrid.CurrentRowIndex >= 0 AndAlso LastItem >= 0 Then
                    Dim CurrentRow As DataRowView = CType(.Current, DataRowView)
                    ' The current row view's ID column is cast to Long, and the edit form is later
                    ' opened with this value.
                    m_mnuCurrentSettingID = CType(CurrentRow("ID"), Long)
                Else
                    ' В противном случае обнуляем ID активной записи.
                    m_mnuCurrentSettingID = -1
                End If
            End With
        End If

        ' Не забываем, что нельзя редактировать сразу несколько записей,
        ' а так же нельзя редактировать запись, если ничего не выбрано.
        btnEdit.Enabled = (m_SelectedRowsCount = 1)
        ' Editing requires exactly one row, while deleting accepts one or more, so selecting 3
        ' rows enables Delete but disables Props.
        mnuSettlementProps.Enabled = (m_SelectedRowsCount = 1)
        mnuSettlementDelete.Enabled = (m_SelectedRowsCount > 0)
    End Sub

    Private Sub mnuSettingNew_Click()
        ' The dialog result is not checked, so the grid is not re-searched after this dialog
        ' closes.
        Using frm As New SettlementForm
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuSettingEdit_Click()
        ' Если нет выделения, то нечего и редактировать.
        If m_mnuCurrentSettingID = -1 Then
            Return
        End If

        ' The form receives the ID captured by the last UpdateLeftPanelState call, not a value
        ' re-read from the grid.
        Using frm As New SettlementForm(m_mnuCurrentSettingID)

            If frm.ShowDialog(Me) = DialogResult.OK Then
                ' On OK the search is rerun with the current filter text, so the grid shows the
                ' saved changes and the selection state is recomputed.
                btnFilterApply_Click(Me, EventArgs.Empty)
            End If
        End Using
    End Sub

    Private Sub mnuSettingDelete()
        ' Если нет выделения, то нечего и удалять.
        If m_SelectedRowsCount = 0 Then
            Return
        End If

        Program.ShowNotImplemented()
    End Sub

#End Region

    ''' <summary>
    ''' The table style is rebuilt from scratch on each call, so calling it again does not duplicate
    ''' styles or columns.
    ''' </summary>
    Public Sub ConfigureGridColumns()
        ' Возвращаем таблицу на место.
        ctlGrid.Dock = DockStyle.Fill
        ctlGrid.Visible = True

        ' Настраиваем внешний вид таблицы.
        ctlGrid.TableStyles.Clear()

        ' This empty typed table is created only to read its table and column names, so the style
        ' and its columns follow the dataset's naming.
        Dim Settlements As New Directory.SettlementTable
        Dim dgs As DataGridTableStyle
        ' The style is created for the settlement table's name, which is the table the grid is
        ' bound to after a search.
        dgs = GridColumnFactory.CreateTableStyle(ctlGrid, Settlements.TableName)
        ' Any columns the factory may have added are removed, so the grid shows just the six
        ' columns added below, in this order.
        dgs.GridColumnStyles.Clear()

        GridColumnFactory.AddTextColumn(dgs, "Тип", Settlements.abbreviationColumn.ColumnName, 60)
        GridColumnFactory.AddTextColumn(dgs, "Наименование", Settlements.nameColumn.ColumnName, 150)
        GridColumnFactory.AddTextColumn(dgs, "Район", Settlements.SubRegionFullNameColumn.ColumnName, 150)
        GridColumnFactory.AddTextColumn(dgs, "Регион", Settlements.RegionFullNameColumn.ColumnName, 150)
        GridColumnFactory.AddTextColumn(dgs, "Индекс", Settlements.post_indexColumn.ColumnName, 50)
        GridColumnFactory.AddTextColumn(dgs, "Полное наименование", Settlements.SettlementFullNameColumn.ColumnName, 250)
        Settlements = Nothing

    End Sub

End Class
