' Shows a section's data in a grid, restores and saves each user's grid layout and filter, and
' tracks which rows are selected. LoadData wraps InitView and RefreshView between the grid's
' StartLoading and EndLoading calls. RefreshView saves the current settings, then LoadInterface
' refills the grid through SetGridData and restores the previous position and selection.
' SetGridData resolves the grid settings, rebuilds the filter, binds the table and sets up quick
' search. Grid events copy the bound table rows into ContentViewState and raise
' ChangedSelectedRows. SaveSettings, which also runs when focus leaves the control, writes the
' layout and the filter parameters back to UserSettings.
Imports log4net
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
  ''' <summary>
  ''' Base for grid sections. A derived class can override GridName, DataSource, DefaultColumns,
  ''' DefaultGroupColumn and DefaultGroups to describe its grid, and can add steps in
  ''' OnBeforeDataLoad, OnAfterDataLoad and OnSettingsSaved.
  ''' </summary>
  Public Class GridSectionControl

#Region "Public Variables"
    Public GroupStates As New Dictionary(Of String, Boolean)

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' The same image is used for both the normal and the hover state of the collapse button.
    ''' </summary>
    Protected CollapseIcon As Image = IconList.GetImage("group_collapse.png")
    ''' <summary>
    ''' Holds the first visible row, captured at the start of LoadInterface, so
    ''' SetCurrentAndSelectedRow can scroll back to it after the grid is refilled.
    ''' </summary>
    Private m_ObjectID As GridObjectHelper

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Takes no arguments; handlers read ContentViewState to find the new selection or current row.
    ''' </summary>
    Public Delegate Sub SelectedRowsChangedHandler()

    Public Event ChangedSelectedRows As SelectedRowsChangedHandler

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Log receives errors and lists of filters; OptimizationLog receives start and end markers for
    ''' each loading stage, tagged with the concrete section type name.
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(GridSectionControl))
    Private Shared OptimizationLog As ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log

    ''' <summary>
    ''' Assigning the same icon to ActionImage and ActionImageHover means hovering does not change
    ''' how the collapse button looks.
    ''' </summary>
    Public Sub New()
      InitializeComponent()

      CollapseButton.ActionImage = CollapseIcon
      CollapseButton.ActionImageHover = CollapseIcon
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nothing means InitDefaultGridSettings creates no extra named grouping entries. Otherwise
    ''' each item is read as a GroupingInfo and supplies a settings name and a group column.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultGroups As IList
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Column used to group DefaultGridSettings and the default-named settings entry; the base
    ''' returns an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultGroupColumn As String
      Get
        Return String.Empty
      End Get
    End Property

    ''' <summary>
    ''' Column list passed to GridHelper.FillGridSettings when DefaultGridSettings is built.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultColumns As IList
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Table that SetGridData hands to ContentViewGrid.DataLoad; the base returns the table held in
    ''' ContentViewState.
    ''' </summary>
    Public Overridable ReadOnly Property DataSource As DataTable
      Get
        Return ContentViewState.DataSource
      End Get
    End Property

    ''' <summary>
    ''' Key for this section's settings in UserSettings (section, grid and filter entries), combined
    ''' with the user name; the base returns an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property GridName As String
      Get
        Return String.Empty
      End Get
    End Property

#End Region

#Region "Abstract Interface"

#Region "View"

    ''' <summary>
    ''' Runs on every LoadData. It allows extended multi-row selection and routes the grid's
    ''' current-row and selection events to the handlers further down.
    ''' </summary>
    Protected Overrides Sub InitView()

      ContentViewGrid.Grid.SelectionMode = SelectionMode.MultiExtended

      AddHandler ContentViewGrid.Grid.CurrentRowChanged, _
      AddressOf Me.ContentView_CurrentRowChanged

      AddHandler ContentViewGrid.Grid.SelectedRowsChanged, _
      AddressOf Me.ContentView_SelectedRowsChanged

    End Sub

    ''' <summary>
    ''' After the base toolbar setup, calls the parameterless overload so the collapse button
    ''' matches the groups now in the grid.
    ''' </summary>
    Public Overrides Sub InitToolbar()
      MyBase.InitToolbar()

      ContentView_SelectedRowsChanged()
    End Sub

    ''' <summary>
    ''' Parameterless overload, separate from the event handler of the same name below. The collapse
    ''' button is shown only when the grid has groups, and Panel2's left padding becomes 10 with the
    ''' button and 27 without it. pnlTop gets the same padding in both branches.
    ''' </summary>
    Private Sub ContentView_SelectedRowsChanged()
      Dim hasGroups = (ContentViewGrid IsNot Nothing AndAlso ContentViewGrid.Grid IsNot Nothing AndAlso ContentViewGrid.Grid.Groups.Count > 0)
      CollapseButton.Visible = hasGroups
      If hasGroups Then
        Panel2.Padding = New Padding(10, 0, 0, 0)
        Me.pnlTop.Padding = New Padding(30, 0, 11, 0)
      Else
        Panel2.Padding = New Padding(27, 0, 0, 0)
        Me.pnlTop.Padding = New Padding(30, 0, 11, 0)
      End If
    End Sub

    Public Sub OnCollapseButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CollapseButton.Click
      ToggleGroups()
    End Sub

    ''' <summary>
    ''' If any group is expanded, every group is collapsed; only when all are already collapsed are
    ''' they expanded. With no groups, All returns True, so the expand loop runs over an empty list
    ''' and nothing changes.
    ''' </summary>
    Public Sub ToggleGroups()
      ' Сворачиваем/разворачиваем все группы
      If Not ContentViewGrid.Grid.Groups.Cast(Of Xceed.Grid.GroupBase).All(Function(g) g.Collapsed) Then
        For Each group As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
          group.Collapse()
        Next
      Else
        For Each group As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
          group.Expand()
        Next
      End If
    End Sub

    ''' <summary>
    ''' Makes the first row in the list that is not inside a collapsed group the current row and the
    ''' only selected row, and scrolls it to the top. If every row in the list is inside a collapsed
    ''' group, selection and scrolling are left as they were.
    ''' </summary>
    Private Sub SelectNotCollapsed(ByVal rows As ArrayList)
      ' Второй проход - учитывая свернутые строки - вдруг все строки свернуты
      For Each row As Xceed.Grid.DataRow In rows
        If row.ParentGroup Is Nothing OrElse _
        row.ParentGroup.Collapsed = False Then

          ContentViewGrid.Grid.CurrentRow = row
          ContentViewGrid.Grid.SelectedRows.Clear()
          ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
          ContentViewGrid.Grid.FirstVisibleRow = ContentViewGrid.Grid.CurrentRow
          Exit For
        End If
      Next
    End Sub

    ''' <summary>
    ''' Resets each data row's background to the system window colour.
    ''' </summary>
    Private Sub ClearBackground()
      For Each item As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
        CType(item, Xceed.Grid.DataRow).BackColor = SystemColors.Window
      Next
    End Sub

#End Region

#Region "Controller"

    ''' <summary>
    ''' The loading calls bracket both the view setup and the refill, so the grid is in loading mode
    ''' while its data and handlers are set.
    ''' </summary>
    Public Overrides Sub LoadData()
      OptimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.GetType.Name)

      ContentViewGrid.StartLoading()
      InitView()
      RefreshView()
      ContentViewGrid.EndLoading()

      OptimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.GetType.Name)

    End Sub


#Region "Set To State"

    ''' <summary>
    ''' A section that depends on a procedure shows the alert and stops before any saving or
    ''' refilling when no procedure is selected. Otherwise the current layout is saved first, unless
    ''' settings are being applied, so that rebuilding the grid keeps the user's column and filter
    ''' changes. The interface is then reloaded with withSelect True.
    ''' </summary>
    Public Overrides Sub RefreshView()
      If GARTAROState.IsProcedureDependent AndAlso Not GARTAROState.IsProcedureSelected Then
        ' Не можем заполнить грид
        ShowProcedureAlert(True)
        Return
      End If

      If Not ContentViewState.ApplyingSettings Then
        SaveSettings()
      End If

      LoadInterface(True)

      ' When quick search already exists, it is refreshed against the reloaded grid.
      If m_SearchGrid IsNot Nothing Then
        m_SearchGrid.Update()
      End If
    End Sub

    ''' <summary>
    ''' Same as LoadInterface, except that False is passed through to SetGridData as withSelect.
    ''' </summary>
    Public Overridable Sub ReloadInterface()
      LoadInterface(False)
    End Sub

#Region "Set Inteface"
    ''' <summary>
    ''' Order matters. The first visible row is captured before the refill. IsLoading is raised only
    ''' while SetGridData runs. Selection is restored once the data is in place. InitToolbar then
    ''' updates the collapse button for the new groups, and related views refresh last.
    ''' </summary>
    Public Overridable Sub LoadInterface(ByVal withSelect As Boolean)
      OptimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType.Name)

      ' Get the IndexColumnName object lets us maintain our position
      m_ObjectID = GALRIRIX.GARTARO.UIBase.GridObjectHelper.Init(ContentViewGrid.Grid.FirstVisibleRow, ContentViewState.IndexColumnName)

      ShowProcedureAlert(False)
      ContentViewState.IsLoading = True
      ' Запоняем грид данными
      SetGridData(withSelect)
      ContentViewState.IsLoading = False

      SetCurrentAndSelectedRow()
      InitToolbar()

      ContentViewState.RefreshRelatedViewsIfNeeded()

      OptimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType.Name)
    End Sub

    ''' <summary>
    ''' Empty hook. SetGridData calls it right after ContentViewGrid.DataLoad and before
    ''' OnAfterDataLoad.
    ''' </summary>
    Protected Overridable Sub OnBeforeDataLoad()

    End Sub


#Region "SetGridData"

    ''' <summary>
    ''' Settings are looked up by GridName and user. When the section has no stored grid settings,
    ''' the default grouping entries are created and SavedFilter is set. Whenever
    ''' CurrentGridSettings is still empty, it takes the stored grid settings, or a freshly built
    ''' DefaultGridSettings if settings.Grid is Nothing. The section's filter is restored before the
    ''' data is loaded.
    ''' </summary>
    Private Sub SetGridData(ByVal withSelect As Boolean)
      OptimizationLog.InfoFormat("Начало загрузки грида для {0}", Me.GetType.Name)

      Dim settings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(GridName, CreditorClaims.GartaroState.UserName)

      If settings.Grid Is Nothing Then
        ' Восстанавливаем настройки грида по умолчанию
        InitDefaultGridSettings()
        '	Store the filter and the current results so we only run the filter once.
        ContentViewState.SavedFilter = True
        ContentViewState.CurrentGridSettings = settings.Grid

      End If
      If ContentViewState.CurrentGridSettings Is Nothing Then

        If settings.Grid IsNot Nothing Then
          ContentViewState.CurrentGridSettings = settings.Grid
        Else
          ContentViewState.CurrentGridSettings = DefaultGridSettings
        End If

      End If

      ' Настройки раздела
      ApplyFilterSettings(settings)


      Dim table As DataTable = Me.DataSource
      ' The table is loaded with the resolved settings, and then the two hooks run in order.
      ContentViewGrid.DataLoad(ContentViewState.CurrentGridSettings, Controller, table, True)
      OnBeforeDataLoad()
      OnAfterDataLoad()

      ContentViewGrid.RefreshView()

      ' The first load creates the quick search line. Later loads reapply its existing search text
      ' to the refilled grid.
      If m_SearchGrid Is Nothing Then
        ' Строка быстрого поиска
        m_AddQuickSearch()
      Else
        ' Устанавливаем фильтр по строке быстрого поиска
        m_SearchGrid.RestoreSearch()
      End If

      ' Фокус на гриде
      ContentViewGrid.Grid.Focus()

      OptimizationLog.InfoFormat("Конец загрузки грида для {0}", Me.GetType.Name)

    End Sub

    ' Строка быстрого поиска
    Private Sub m_AddQuickSearch()
      ' Quick search is created only when the grid enables it. The handler is removed before it is
      ' added, so repeated calls leave one KeyPress subscription.
      If ContentViewGrid.m_QSearchEnabled Then
        m_SearchGrid = New SearchGrid(ContentViewGrid)
        m_SearchGrid.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        m_SearchPanel.Child = m_SearchGrid

        RemoveHandler ContentViewGrid.Grid.KeyPress, AddressOf OnKeyPressSearch
        AddHandler ContentViewGrid.Grid.KeyPress, AddressOf OnKeyPressSearch
      End If
    End Sub

    ''' <summary>Ends the quick search: the grid shows all its rows again.</summary>
    Public Sub ResetSearch()
      If m_SearchGrid IsNot Nothing Then m_SearchGrid.ResetSearch()
    End Sub

    ' Начало быстрого поиска
    Public Overridable Sub OnKeyPressSearch(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
      ' Control characters such as Backspace or Enter are ignored. A printable key starts a search
      ' that begins with that character. This handler is attached only after m_SearchGrid has been
      ' created.
      If Not Char.IsControl(e.KeyChar) Then
        m_SearchGrid.BeginSearch(e.KeyChar.ToString)

      End If
    End Sub

#End Region

    ' Дополнительные действия при загрузки грида
    Protected Overridable Sub OnAfterDataLoad()

    End Sub

    ''' <summary>
    ''' If nothing is stored under the given key, a new DefaultGridSettings is used. In either case
    ''' a further fresh DefaultGridSettings instance is attached as the defaults, and Update is
    ''' called before the result is returned.
    ''' </summary>
    Public Function LoadGridSettings(ByVal ArbitrMenu As String) As GridSettings
      Dim ret = UserSettings.Instance.GetGridSettings(ArbitrMenu)
      If ret Is Nothing Then
        ret = DefaultGridSettings
      End If
      ret.DefaultSettings = DefaultGridSettings
      ret.Update()
      Return ret
    End Function

#End Region

    ''' <summary>
    ''' Does nothing when no grid settings are current. Otherwise it captures the grid's layout into
    ''' the current settings, attaches them to the section entry for this grid and user, stores the
    ''' filter parameters, runs the OnSettingsSaved hook and writes the settings file.
    ''' </summary>
    Public Overrides Sub SaveSettings()
      If ContentViewState.CurrentGridSettings IsNot Nothing Then
        ContentViewState.CurrentGridSettings.Save(ContentViewState.GridControl.Grid)
        Dim settings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(GridName, CreditorClaims.GartaroState.UserName)
        settings.Grid = ContentViewState.CurrentGridSettings
        ' если не получилось сохранить настройки ширины колонок, то хер с ними!
        Try
          ' Only an IOException from this save is logged and passed over, so the filter and file
          ' save still run. Any other exception leaves the method.
          settings.Grid.Save(ContentViewState.GridControl.Grid)
        Catch ex As System.IO.IOException
          Log.Error(ex)
        End Try

        SaveFilterSettings(settings)
        OnSettingsSaved()

        GALRIRIX.GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
        UserSettings.Instance.Save()
      End If
    End Sub

    ''' <summary>
    ''' Empty hook, called after the grid and filter settings are placed in the section entry and
    ''' before the file is written.
    ''' </summary>
    Public Overridable Sub OnSettingsSaved()
    End Sub

    ''' <summary>
    ''' Gets or creates the default-named entry for this grid and user, attaches defaults, calls
    ''' Update and sets its grouping. It then does the same for each GroupingInfo in DefaultGroups,
    ''' using gi.Name as the entry name and gi.Column as the group column. The file is saved after
    ''' the default entry and again after the loop.
    ''' </summary>
    Public Sub InitDefaultGridSettings()
      ' Группируем на первый уровень вложенности, по которому группируется по дефолту
      Dim res As GridSettings
      res = UserSettings.Instance.GetGridSettings(GridName, CreditorClaims.GartaroState.UserName, "По умолчанию")
      If res Is Nothing Then
        res = UserSettings.Instance.NewGridSettings(GridName, CreditorClaims.GartaroState.UserName, "По умолчанию", True)
      End If
      res.DefaultSettings = DefaultGridSettings
      res.Update()
      GridHelper.SetGroupGridInfo(res, "По умолчанию")

      If res.Name = "По умолчанию" Then
        GridHelper.SetGroupGridInfo(res, DefaultGroupColumn)
      End If
      GALRIRIX.GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
      UserSettings.Instance.Save()

      ' Evaluated as (DefaultGroups Is Nothing) = False, so the loop runs only when DefaultGroups
      ' is not Nothing. An empty list creates no entries but still triggers the second save.
      If DefaultGroups Is Nothing = False Then
        For Each gi As GroupingInfo In DefaultGroups
          res = UserSettings.Instance.GetGridSettings(GridName, CreditorClaims.GartaroState.UserName, gi.Name)

          If res Is Nothing Then
            res = UserSettings.Instance.NewGridSettings(GridName, CreditorClaims.GartaroState.UserName, gi.Name, True)
          End If

          res.DefaultSettings = DefaultGridSettings
          res.Update()
          GridHelper.SetGroupGridInfo(res, gi.Column)
        Next
        UserSettings.Instance.Save()

      End If
    End Sub

#Region "DefaultGridSettings"

    ''' <summary>
    ''' Builds a new GridSettings object on every read, so each caller gets its own instance. The
    ''' columns come from DefaultColumns and the grouping from DefaultGroupColumn.
    ''' </summary>
    Public ReadOnly Property DefaultGridSettings As GridSettings
      Get
        ' Настройки грида по умолчанию
        Dim defaultSettings As GridSettings = New GridSettings(GridName, CreditorClaims.GartaroState.UserName, "По умолчанию", True)
        ' Колонки по умолчанию

        GridHelper.FillGridSettings(defaultSettings, DefaultColumns)

        ' Группируем на первый уровень вложенности, по которому группируется по дефолту
        GridHelper.SetGroupGridInfo(defaultSettings, DefaultGroupColumn)

        Return defaultSettings
      End Get
    End Property

#End Region

#End Region

#Region "Working with Selected Row"

    ''' <summary>
    ''' Works in two steps. First it scrolls back to the row remembered in m_ObjectID, expanding its
    ''' group if that row is visible. Then, when CurrentIndex is not Guid.Empty, it finds that row
    ''' by id. The row is always selected, but it becomes the current row only if it is visible and
    ''' not inside a collapsed group.
    ''' </summary>
    Private Sub SetCurrentAndSelectedRow()
      Dim selectedRow As Xceed.Grid.Row = Nothing


      If m_ObjectID IsNot Nothing Then
        selectedRow = m_ObjectID.FindRow(ContentViewGrid.Grid)

        If selectedRow IsNot Nothing AndAlso selectedRow.Visible Then

          If selectedRow.ParentGroup IsNot Nothing Then selectedRow.ParentGroup.Expand()
          ContentViewGrid.Grid.FirstVisibleRow = selectedRow
        End If
      End If

      If ContentViewState.CurrentIndex <> Guid.Empty Then
        selectedRow = GridRowHelper.FindRowById(ContentViewGrid.Grid, ContentViewState.CurrentIndex, ContentViewState.IndexColumnName)
        ' Проверить а существует ли такая строка - может и удалили (изменили)
        If selectedRow IsNot Nothing Then
          If (selectedRow.ParentGroup Is Nothing OrElse Not selectedRow.ParentGroup.Collapsed) AndAlso selectedRow.Visible Then
            ContentViewGrid.Grid.CurrentRow = selectedRow
          End If
          ContentViewGrid.Grid.SelectedRows.Clear()
          ContentViewGrid.Grid.SelectedRows.Add(selectedRow)

          selectedRow.BringIntoView()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Runs on each grid selection change and builds a new ArrayList of the table rows bound to the
    ''' selected grid rows. While the grid has no data source, the state is not touched and
    ''' ChangedSelectedRows is not raised.
    ''' </summary>
    Private Sub ContentView_SelectedRowsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim selectedRowsList As ArrayList

      If ContentViewGrid.Grid.DataSource IsNot Nothing Then
        selectedRowsList = New ArrayList()

        For Each row As Xceed.Grid.DataRow In ContentViewGrid.Grid.SelectedRows
          If row.Index >= 0 Then
            ' The table row is the one the grid row is bound to, whatever the grid's sorting or
            ' grouping. Rows with a negative Index are skipped.
            Dim dr = CType(row.SourceObject, DataRowView).Row
            selectedRowsList.Add(dr)
          End If
        Next

        ContentViewState.SelectedRows = selectedRowsList

        CurrentSelectedRowsChanged()
      End If
    End Sub

    ' Изменения в текущей строке грида
    Private Sub ContentView_CurrentRowChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' With no current row, the selection is cleared and listeners are notified. A current row
      ' that is not a DataRow leaves ContentViewState.CurrentRow unchanged. A DataRow with a
      ' negative Index is also skipped.
      If ContentViewGrid.Grid.DataSource IsNot Nothing Then
        If ContentViewGrid.Grid.CurrentRow Is Nothing Then
          ClearSelectedRow()
          Return
        End If
        If TypeOf ContentViewGrid.Grid.CurrentRow Is Xceed.Grid.DataRow Then
          Dim dr As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
          If dr Is Nothing Then
            ClearSelectedRow()
            Return
          Else
            If dr.Index >= 0 Then
              ContentViewState.CurrentRow = CType(dr.SourceObject, DataRowView).Row
            End If
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Clears the state's current row and the grid selection, then raises ChangedSelectedRows.
    ''' ContentViewState.SelectedRows is not reset here.
    ''' </summary>
    Private Sub ClearSelectedRow()
      ' Прерываем, если произошло обновление данных (например, удалили )
      ' Если запись удалена, то грид временно выделяет последнюю строку, которой уже нет

      ContentViewState.CurrentRow = Nothing
      ContentViewGrid.Grid.SelectedRows.Clear()
      CurrentSelectedRowsChanged()

    End Sub

    ''' <summary>
    ''' The one place where ChangedSelectedRows is raised.
    ''' </summary>
    Private Sub CurrentSelectedRowsChanged()
      RaiseEvent ChangedSelectedRows()
    End Sub

#End Region

#End Region

#End Region

#Region "Select Rows"

    ' Выбрать следующую строку
    Public Sub SelectNextRow()
      ' Wraps around at the end. With 5 data rows, Index 4 moves to DataRows(0) and Index 2 moves
      ' to DataRows(3). The new current row becomes the only selected row. With no current row,
      ' nothing changes.
      Dim row As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)

      If row IsNot Nothing Then
        If row.Index = ContentViewGrid.Grid.DataRows.Count - 1 Then
          ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(0)
        Else
          ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(row.Index + 1)
        End If

        ContentViewGrid.Grid.SelectedRows.Clear()
        ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
      End If
    End Sub

    ' Выбрать предыдущую строку
    Public Sub SelectPreviousRow()
      ' Wraps around at the start. With 5 data rows, Index 0 moves to DataRows(4) and Index 3
      ' moves to DataRows(2). The new current row becomes the only selected row.
      Dim row As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)

      If row IsNot Nothing Then
        If row.Index = 0 Then
          ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(ContentViewGrid.Grid.DataRows.Count - 1)
        Else
          ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(row.Index - 1)
        End If

        ContentViewGrid.Grid.SelectedRows.Clear()
        ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
      End If
    End Sub

    ' Выбрать все
    Public Sub SelectAllRows()
      ' Replaces the selection with every data row in the grid.
      ContentViewGrid.Grid.SelectedRows.Clear()
      For Each row As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
        ContentViewGrid.Grid.SelectedRows.Add(row)
      Next
    End Sub

#End Region

#Region "Working with Filter"
    ' Восстановить фильтр
    Private Sub ApplyFilterSettings(ByVal section As SectionSettings)
      ' Rebuilds ContentViewState.CurrentFilter from the section's stored filter. It returns early
      ' when there is no stored filter or no predefined filters. Any exception shows an error box
      ' and clears the current filter.
      Dim filter As FilterSettings

      Try
        filter = section.Filter

        If filter Is Nothing Then
          Return
        Else
          If ContentViewState.PredefinedFilters Is Nothing Then
            Return
          End If

          ContentViewState.InitFilters()

          ' Объединяем системные и пользовательские фильтры
          Dim allFilters = New ArrayList(ContentViewState.PredefinedFilters)
          ' Custom filters stored in the database for this filter type are appended after the
          ' predefined ones, and the first filter name is searched in the combined list.
          Dim customFilters As ArrayList = UserFilter.Instance.GetNamedCustomDBFilters(ContentViewState.GARTAROFilterType.ToString())
          If customFilters IsNot Nothing Then
            allFilters.AddRange(customFilters)
          End If

          ' Заполняем таблицу параметров
          Dim names = filter.Name.Split(";"c)

          ' The stored name can hold two parts separated by ';'. The first part is searched among
          ' the predefined and custom filters, and the second only among SecondPredefinedFilters.
          ' For example, "A;B" looks up A and then B, while "A" leaves f2 as Nothing.
          Dim f = FilterLookup.FindFilterByName(names(0), allFilters)
          Dim f2 As NamedCustomDBFilter = Nothing

          If names.Length > 1 Then
            f2 = FilterLookup.FindFilterByName(names(1), New ArrayList(ContentViewState.SecondPredefinedFilters))
          End If

          ' When the first filter is not found, names that contain one of the fixed fragments just
          ' clear the current filter. For any other name, the error is logged, the user is warned,
          ' the custom filters that do exist are logged, and the stored filter entry is deleted by
          ' its key.
          If f Is Nothing Then
            ' Фильтр был пользовательским, но не нашел его

            If filter.Name.Contains("Четвертая очередь. ") OrElse filter.Name.Contains("Третья очередь. ") OrElse filter.Name.Contains("Собрания кредиторов") OrElse filter.Name.Contains("Собрания участников строительства") Then
              ContentViewState.CurrentFilter = Nothing
              Return
            End If

            ' Не нашел,  удаляем фильтр
            Log.Error("Среди пользовательских фильтров в базе не нашелся указанный в xml фильтр с именем '" & filter.Name & "'")
            Alert.Warning(Nothing, "При восстановлении состояния пользовательских фильтров произошла ошибка." + vbCrLf + _
                                  "Будут установлены настройки фильтров по умолчанию.")

            ' Отображаем в журнал существующие пользовательские фильтры
            Dim testlist As ArrayList = UserFilter.Instance.GetNamedCustomDBFilters(ContentViewState.GARTAROFilterType.ToString())
            If testlist IsNot Nothing Then
              For Each testitem As NamedCustomDBFilter In testlist
                Log.Error("В базе найден пользовательский фильтр с именем " & testitem.Name)
              Next
            End If

            Log.Error("Из файла xml удален пользовательский фильтр с именем '" & filter.Name & "'")
            UserSettings.Instance.DeleteFilterSettings(filter.Key)

          Else
            ' Нашел фильтр
            ContentViewState.CurrentFilter = New FilterPair
            ' When the filter is found, a new FilterPair holds the first filter and, if it was
            ' found, the second.
            ContentViewState.CurrentFilter.First = New NamedCustomDBFilter(f)

            If f2 IsNot Nothing Then
              ContentViewState.CurrentFilter.Second = New NamedCustomDBFilter(f2)
            End If
          End If

          ' Раобираем поля фильтров на параметры, затем их восстанавливаем.
          If ContentViewState.CurrentFilter IsNot Nothing Then

            ' Parameters that throw while being read or applied are collected and removed only
            ' after the loop. Removing them inside the For Each over the same collection would
            ' break the enumeration.
            Dim listOfBadParam As New List(Of FieldFilter)
            For Each ff1 As FieldFilter In ContentViewState.CurrentFilter.First.FieldFilters
              Dim pfs As FilterParamSettings
              Try
                pfs = filter.GetFilterParamSettings(ff1.id)
                FilterParams2FieldFilter(ff1, pfs)
              Catch
                ' по какой то причине параметр не созраняется в файл. Например fio_lich
                listOfBadParam.Add(ff1)
              End Try
            Next

            For Each item As FieldFilter In listOfBadParam
              ContentViewState.CurrentFilter.First.FieldFilters.Remove(item)
            Next
            ' The list is reused for the second filter, so it is emptied first.
            listOfBadParam.Clear()

            If ContentViewState.CurrentFilter.Second IsNot Nothing Then
              For Each ff2 As FieldFilter In ContentViewState.CurrentFilter.Second.FieldFilters
                Dim pf2s As FilterParamSettings
                Try
                  pf2s = filter.GetFilterParamSettings(ff2.id)
                  FilterParams2FieldFilter(ff2, pf2s)
                Catch
                  ' по какой то причине параметр не созраняется в файл. Например fio_lich
                  listOfBadParam.Add(ff2)
                End Try
              Next
              For Each item As FieldFilter In listOfBadParam
                ContentViewState.CurrentFilter.Second.FieldFilters.Remove(item)
              Next
            End If
          End If
        End If

      Catch ex As Exception
        Alert.ShowErrorBox(ex)
        ContentViewState.CurrentFilter = Nothing
      End Try

    End Sub

    ' Сохраняет фильтр, в том числе удаляет старые параметры
    Private Sub SaveFilterSettings(ByVal section As SectionSettings)
      ' Looks up the filter settings for this grid, the current filter's name and the user. It
      ' adds a parameter entry for any field id not yet stored and writes every field filter's
      ' values into them, then stores the result on the section. On any error, the section's
      ' filter is cleared.
      Try
        If ContentViewState.CurrentFilter IsNot Nothing Then

          Dim currentFilterSettings = UserSettings.Instance.GetSafeFilterSettings(GridName, ContentViewState.CurrentFilter.Name, CreditorClaims.GartaroState.UserName)

          For Each f As FieldFilter In ContentViewState.CurrentFilter.First.FieldFilters
            Dim fps = currentFilterSettings.GetFilterParamSettings(f.id)
            If (fps Is Nothing) Then
              fps = currentFilterSettings.AddFilterParamSettings(f.id)
            End If
            FieldFilter2Params(fps, f)
          Next

          If ContentViewState.CurrentFilter.Second IsNot Nothing Then
            For Each f2 As FieldFilter In ContentViewState.CurrentFilter.Second.FieldFilters
              Dim fp2s = currentFilterSettings.GetFilterParamSettings(f2.id)
              If (fp2s Is Nothing) Then
                fp2s = currentFilterSettings.AddFilterParamSettings(f2.id)
              End If
              FieldFilter2Params(fp2s, f2)
            Next
          End If
          section.Filter = currentFilterSettings
        End If
      Catch ex As Exception
        Alert.ShowErrorBox(ex)
        section.Filter = Nothing
      End Try


    End Sub

    ''' <summary>
    ''' Uses exact type checks, so a filter whose type is derived from one of these four types
    ''' matches none of them and writes nothing. Numbers and booleans are stored as ToString text. A
    ''' date marked as current is stored as today's date, for example midnight of the save day. A
    ''' boolean filter stores no compare variant.
    ''' </summary>
    Private Sub FieldFilter2Params(ByVal paramSettings As FilterParamSettings, ByVal filterItem As FieldFilter)

      If filterItem.GetType.Equals(GetType(NumberFieldFilter)) Then
        paramSettings.CompareVariant = CType(filterItem, NumberFieldFilter).CompareNumberVariant

        paramSettings.ValueToCompare = CType(filterItem, NumberFieldFilter).ValueToCompareWith.ToString()

        paramSettings.Value2ToCompare = CType(filterItem, NumberFieldFilter).Value2ToCompareWith.ToString()
      End If

      If filterItem.GetType.Equals(GetType(StringFieldFilter)) Then
        paramSettings.CompareVariant = CType(filterItem, StringFieldFilter).CompareStringVariant

        paramSettings.ValueToCompare = CType(filterItem, StringFieldFilter).ValueToCompareWith

      End If

      If filterItem.GetType.Equals(GetType(DateTimeFieldFilter)) Then
        Dim f As DateTimeFieldFilter = CType(filterItem, DateTimeFieldFilter)

        paramSettings.CompareVariant = f.CompareDateVariant

        paramSettings.ValueToCompare = CDate(IIf(f.Date1IsCurrent, Date.Now.Date, f.Date1)).ToString()
        paramSettings.Value2ToCompare = CDate(IIf(f.Date2IsCurrent, Date.Now.Date, f.Date2)).ToString()



      End If
      If filterItem.GetType.Equals(GetType(BooleanFieldFilter)) Then
        paramSettings.ValueToCompare = CType(filterItem, BooleanFieldFilter).ValueToCompareWith.ToString()

      End If
    End Sub

    ''' <summary>
    ''' The reverse of FieldFilter2Params. A matching filter is marked IsFilled and its text values
    ''' are parsed back. A value that does not parse, or a missing parameter entry, throws.
    ''' ApplyFilterSettings catches that and drops the field filter; for example, "True" becomes
    ''' True, while an empty string throws.
    ''' </summary>
    Private Sub FilterParams2FieldFilter(ByVal filterItem As FieldFilter, ByVal paramSettings As FilterParamSettings)

      If filterItem.GetType.Equals(GetType(NumberFieldFilter)) Then
        CType(filterItem, NumberFieldFilter).IsFilled = True
        CType(filterItem, NumberFieldFilter).CompareNumberVariant = paramSettings.CompareVariant
        CType(filterItem, NumberFieldFilter).ValueToCompareWith = Decimal.Parse(paramSettings.ValueToCompare)
        CType(filterItem, NumberFieldFilter).Value2ToCompareWith = Decimal.Parse(paramSettings.Value2ToCompare)
      End If

      If filterItem.GetType.Equals(GetType(StringFieldFilter)) Then
        CType(filterItem, StringFieldFilter).IsFilled = True
        CType(filterItem, StringFieldFilter).CompareStringVariant = paramSettings.CompareVariant
        CType(filterItem, StringFieldFilter).ValueToCompareWith = paramSettings.ValueToCompare

      End If

      If filterItem.GetType.Equals(GetType(DateTimeFieldFilter)) Then
        CType(filterItem, DateTimeFieldFilter).IsFilled = True
        CType(filterItem, DateTimeFieldFilter).CompareDateVariant = paramSettings.CompareVariant
        CType(filterItem, DateTimeFieldFilter).Date1 = Date.Parse(paramSettings.ValueToCompare)
        CType(filterItem, DateTimeFieldFilter).Date2 = Date.Parse(paramSettings.Value2ToCompare)

      End If
      If filterItem.GetType.Equals(GetType(BooleanFieldFilter)) Then
        CType(filterItem, BooleanFieldFilter).IsFilled = True
        CType(filterItem, BooleanFieldFilter).ValueToCompareWith = Boolean.Parse(paramSettings.ValueToCompare)

      End If
    End Sub

#End Region

#Region "Сохранение настроек при уходе фокуса с раздела"

    ''' <summary>
    ''' Saves the settings each time focus leaves the section, so layout and filter changes are kept
    ''' without an explicit refresh.
    ''' </summary>
    Private Sub OnLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
      SaveSettings()
    End Sub

#End Region

    ''' <summary>
    ''' Forwards to the base. RefreshView passes True when a procedure is required and missing, and
    ''' LoadInterface passes False before it refills the grid.
    ''' </summary>
    Public Overrides Sub ShowProcedureAlert(ByVal closeTabsForDebtors As Boolean)
      MyBase.ShowProcedureAlert(closeTabsForDebtors)
    End Sub

  End Class
End Namespace
