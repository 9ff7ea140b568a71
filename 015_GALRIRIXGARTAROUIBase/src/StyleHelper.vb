' Applies saved grid settings to Xceed grids. SetUpGrid loads the data and drops columns the
' settings don't list, and RefreshView then sets visibility, sorting and grouping and formats
' group titles. Grouping is rebuilt from scratch on each call, with one group template per grouped
' column and a white, bold header row for each.
Imports Xceed.Grid
Imports Xceed.Grid.Editors
Imports Xceed.Utils
Imports System.Drawing
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Public Class StyleHelper : Inherits GALRIRIX.Common.UI.Helpers.StyleHelper

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Установка настроек грида.
    ''' </summary>
    Public Shared Sub SetGridSettings(ByVal grid As GridControl, ByVal gridSettings As GridSettings)
        GALRIRIX.Common.UI.Helpers.GridHelper.SetUpColumns(grid, gridSettings)
    End Sub

    ''' <summary>
    ''' Устанавливаем настройки грида.
    ''' </summary>
    ''' <param name="gridSettings">Настройки грида. Определяют какие колонки видны, их порядок и ширину.</param>
    ''' <param name="source">Источник данных для грида.</param>
    Public Shared Sub SetUpGrid(ByVal grid As GridControl, ByVal gridSettings As GridSettings, ByVal source As Object)
        GridHelper.RefreshData(grid, source)
        ' Iterates a copy so that removing columns doesn't change the collection being enumerated.
        Dim c As ArrayList = New ArrayList(grid.Columns)
        For Each column As Xceed.Grid.Column In c
            If TypeOf column.CellViewer Is GridCheckBox Then
                column.CellViewer = New BooleanViewer()
            End If

            ' A column whose FieldName has no ColumnSettings entry is removed, so the settings
            ' decide which fields the grid keeps.
            Dim columnSetting As ColumnSettings = gridSettings.GetColumnSettings(column.FieldName)
            If columnSetting Is Nothing Then
                grid.Columns.Remove(column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Отрисовка грида с настройками.
    ''' </summary>
    ''' <remarks>
    ''' Используется для встраевание в UserControl.
    ''' </remarks>
    Public Shared Sub RefreshView(ByVal grid As GridControl, ByVal gridSettings As GridSettings)
        ' Grouping is applied after sorting, and titles are formatted last, once UpdateGrouping
        ' has rebuilt the groups.
        GridHelper.SetVisibleGrid(grid, gridSettings)
        GridHelper.SetSortedGrid(grid, gridSettings)
        SetGroupedGrid(grid, gridSettings)
        GridHelper.FormatGroupTitles(grid)
    End Sub

    Private Shared Sub SetGroupedGrid(ByVal grid As GridControl, ByVal gridSettings As GridSettings)
        gridSettings.ResetSortIndex()
        ' Clearing first keeps repeated calls from stacking duplicate templates.
        grid.GroupTemplates.Clear()

        ' Static means the font is created on the first call, and that same instance is then
        ' shared by every header row of every grid.
        Static FooterFont As Font = New Font("Segoe UI", 12, FontStyle.Bold)
        For Each setting As ColumnSettings In gridSettings.GetGroupedColumns()
            AddGroupTemplate(grid, setting, Color.White, FooterFont)
        Next
        grid.UpdateGrouping()
    End Sub

    ''' <summary>
    ''' Добавляет шаблон группировки.
    ''' </summary>
    Private Shared Sub AddGroupTemplate(ByVal grid As GridControl, ByVal column As ColumnSettings, ByVal backColor As Color, ByVal font As Font)
        'Шаблон для группы.
        Dim groupHeader As New CustomGroupManagerRow()
        groupHeader.Height = 33
        groupHeader.CanBeSelected = False
        groupHeader.CanBeCurrent = False
        groupHeader.TitleFormat = "%ColumnTitle%: %GroupTitle%"
        groupHeader.BackColor = backColor
        groupHeader.Font = font
        'Отступ.
        Dim groupMargin As New Xceed.Grid.GroupMargin()
        groupMargin.BackColor = backColor
        'Шаблон группировки.
        Dim groupTemplate As New Xceed.Grid.Group(groupMargin)
        groupTemplate.GroupBy = column.Name
        groupTemplate.HeaderRows.Add(groupHeader)
        groupTemplate.BackColor = backColor
        ' In Visual Basic a string compared to Nothing equals the empty string, so the title is
        ' set only when it is neither Nothing nor empty.
        If column.Title <> Nothing Then
            groupTemplate.GroupByRowTitle = column.Title
        End If

        grid.GroupTemplates.Add(groupTemplate)
    End Sub

End Class
