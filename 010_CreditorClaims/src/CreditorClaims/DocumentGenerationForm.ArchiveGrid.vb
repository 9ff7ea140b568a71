Imports GALRIRIX.Common.USettings
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

    Private _archiveSort As String = String.Empty

    ''' <summary>The columns of the parameter grid: the parameter's name and value, its dataname hidden.</summary>
    Private Sub InitStateGridBin()
        ParamGridSettings = New GridSettings("DocumentParams", "", "", True)
        GridHelper.MakeColumn(ParamGridSettings, "name", "Параметр", 280, True)
        GridHelper.MakeColumn(ParamGridSettings, "value", "Значение", 320, True)
        GridHelper.MakeColumn(ParamGridSettings, "dataname", "dataname", 0, True, False)
    End Sub

    ''' <summary>
    ''' The columns of the archive grid, in the order the form reads cells by: 0 row_id, 1 document_name,
    ''' 4 manproc_id, 6 document_id (the ids hidden).
    ''' </summary>
    Private Sub InitGridArchive()
        Dim style As DataGridTableStyle = GridColumnFactory.CreateTableStyle(ctlArchiveGrid, ArchiveData.DocumentArchive.TableName)
        GridColumnFactory.AddFormattedColumn(style, "row_id", "row_id", 0, DBCommon.DBTypeEnum.ID)
        GridColumnFactory.AddFormattedColumn(style, "Документ", "document_name", 330, DBCommon.DBTypeEnum.String)
        GridColumnFactory.AddFormattedColumn(style, "Изменён", "last_updated", 110, DBCommon.DBTypeEnum.DateTime)
        GridColumnFactory.AddFormattedColumn(style, "Создан", "date_created", 110, DBCommon.DBTypeEnum.DateTime)
        GridColumnFactory.AddFormattedColumn(style, "manproc_id", "manproc_id", 0, DBCommon.DBTypeEnum.ID)
        GridColumnFactory.AddFormattedColumn(style, "action_id", "action_id", 0, DBCommon.DBTypeEnum.ID)
        GridColumnFactory.AddFormattedColumn(style, "document_id", "document_id", 0, DBCommon.DBTypeEnum.ID)
    End Sub

    ''' <summary>One item per visible column of the grid; a click calls the handler, the item's Tag the column.</summary>
    Private Sub AttachContextMenu(ByVal grid As DataGrid, ByVal menu As ContextMenu, ByVal handler As EventHandler)
        For Each column As DataGridColumnStyle In grid.TableStyles(0).GridColumnStyles
            If column.Width > 0 Then menu.MenuItems.Add(New MenuItem(column.HeaderText, handler) With {.Tag = column.MappingName})
        Next
    End Sub

    Private Sub OnSortMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        SortDataSet(ArchiveData.DocumentArchive, "[" & CStr(CType(sender, MenuItem).Tag) & "]", True)
    End Sub

    ''' <summary>
    ''' Puts the rows of the table in the order of sort, so that a row's index in the grid is its
    ''' index in the table; with toggle, a sort asked for twice in a row goes the other way.
    ''' </summary>
    Private Sub SortDataSet(ByVal table As DataTable, ByVal sort As String, ByVal toggle As Boolean)
        If toggle AndAlso sort = _archiveSort Then sort &= " DESC"
        _archiveSort = sort
        Dim values As List(Of Object()) = table.Select("", sort).Select(Function(row) row.ItemArray).ToList()
        table.Rows.Clear()
        For Each rowValues As Object() In values
            table.Rows.Add(rowValues)
        Next
        table.AcceptChanges()
    End Sub
End Class
End Namespace
