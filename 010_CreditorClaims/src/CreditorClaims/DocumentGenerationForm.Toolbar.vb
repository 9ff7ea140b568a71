' Handles the toolbar of a document generation form and syncs the facsimile signature parameters
' of a case. A button click passes its Tag string to ExecuteCommand, which checks IsCommandEnabled
' and then calls the matching archive operation. Whether a command is enabled depends on
' _pageIndex, the count of selected archive rows. UpdateToolBarState refreshes that count through
' CountSelectedRows and then re-evaluates every button, so it must run after the selection
' changes. SyncSignatureParams copies three general, context-free parameter rows between the
' generation context's parameter cache, InternalData.Props and an optional list of extra property
' tables, in a direction chosen by isChanged.
Imports System.Data.OleDb
Imports GALRIRIX.GARTARO.Data.InternalDS
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.ChangeParamTool
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model.Core
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.ServerProxy
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Dialogs.ParamValueDialog

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

#Region "events"

    ''' <summary>
    ''' Обработчик нажатия кнопки на панели инструментов
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnToolBarButtonClick(sender As Object,
      e As ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick

        ' The button's Tag carries the command name. A button without a Tag, or with a name not
        ' listed in ExecuteCommand, passes the enable check and then ends in
        ' NotSupportedException.
        ExecuteCommand(CStr(e.Button.Tag))

    End Sub

#End Region

    ''' <summary>
    ''' Добавляем или удаляем факсимиле д/у в параметры дела
    ''' </summary>
    ''' <param name="isChanged">При смене должности добавляем их. Иначе переносим параметры в evo</param>
    ''' <remarks></remarks>
    Private Sub SyncSignatureParams(ByVal isChanged As Boolean,
                             Optional ByRef propTables As ArrayList = Nothing)
        ' Any failure in either branch is logged and swallowed, so the caller carries on with
        ' whatever rows were already moved.
        Try
            ' When isChanged is False, rows go from the parameter cache into InternalData and are
            ' removed from the cache and from every table in propTables.
            If Not isChanged Then
                ' A row matches when context_name is null or empty, the name fits and the type is
                ' PARAM_GENERAL. FirstOrDefault takes only the first match, so any duplicate rows
                ' stay where they are.
                Dim htmlStampProp = (From item In _generationContext.paramCache.Props
                                     Where String.IsNullOrEmpty(item.context_name) AndAlso
                                      item.name = OAHelper.FAX_STAMP_PARAM AndAlso item.type = OAHelper.PARAM_GENERAL
                                     Select item).FirstOrDefault
                If htmlStampProp IsNot Nothing Then
                    If (From item In InternalData.Props
                        Where String.IsNullOrEmpty(item.context_name) AndAlso
                            item.name = OAHelper.FAX_STAMP_PARAM AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                        ' The values are copied through ItemArray because a DataRow that already
                        ' belongs to one DataTable cannot be added to another.
                        InternalData.Props.Rows.Add(htmlStampProp.ItemArray)
                    End If
                    ' The cache row is removed even when InternalData already had a row of that
                    ' name, so the value already in InternalData wins and the cached one is
                    ' dropped.
                    _generationContext.paramCache.Props.RemovePropsRow(htmlStampProp)
                End If
                Dim htmlFullProp = (From item In _generationContext.paramCache.Props
                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                      item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL
                    Select item).FirstOrDefault
                If htmlFullProp IsNot Nothing Then
                    If (From item In InternalData.Props
                        Where String.IsNullOrEmpty(item.context_name) AndAlso
                            item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                        InternalData.Props.Rows.Add(htmlFullProp.ItemArray)
                    End If
                    _generationContext.paramCache.Props.RemovePropsRow(htmlFullProp)
                End If
                Dim htmlReverseProp = (From item In _generationContext.paramCache.Props
                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                      item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL
                    Select item).FirstOrDefault
                If htmlReverseProp IsNot Nothing Then
                    If (From item In InternalData.Props
                        Where String.IsNullOrEmpty(item.context_name) AndAlso
                            item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                        InternalData.Props.Rows.Add(htmlReverseProp.ItemArray)
                    End If
                    _generationContext.paramCache.Props.RemovePropsRow(htmlReverseProp)
                End If
                ' Each element is cast to PropsDataTable inside its own Try. A failing element,
                ' such as one of another type, is logged, and the remaining tables are still
                ' processed.
                If propTables IsNot Nothing Then
                    For Each o In propTables
                        Try
                            Dim projectGroup As InternalDS.PropsDataTable = o
                            ' Only the first matching row in each table is removed. Here the stamp
                            ' row is found by the literal name, not by OAHelper.FAX_STAMP_PARAM.
                            If (From item In projectGroup
                                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                                        item.name = "param_fax_sign_person_stamp" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault IsNot Nothing Then
                                projectGroup.RemovePropsRow((From item In projectGroup
                                                                Where String.IsNullOrEmpty(item.context_name) AndAlso
                                                                    item.name = "param_fax_sign_person_stamp" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault)
                            End If
                            If (From item In projectGroup
                                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                                        item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault IsNot Nothing Then
                                projectGroup.RemovePropsRow((From item In projectGroup
                                                                Where String.IsNullOrEmpty(item.context_name) AndAlso
                                                                    item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault)
                            End If
                            If (From item In projectGroup
                                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                                        item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault IsNot Nothing Then
                                projectGroup.RemovePropsRow((From item In projectGroup
                                                                Where String.IsNullOrEmpty(item.context_name) AndAlso
                                                                    item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL).FirstOrDefault)
                            End If
                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                        End Try

                    Next
                End If
            Else
                ' When isChanged is True, the three rows are read from InternalData. Any of them
                ' may be Nothing, and InternalData is left unchanged in this branch.
                Dim deleteStamp = (From item In InternalData.Props
                             Where String.IsNullOrEmpty(item.context_name) AndAlso
                              item.name = "param_fax_sign_person_stamp" AndAlso item.type = OAHelper.PARAM_GENERAL
                             Select item).FirstOrDefault
                Dim deleteFull = (From item In InternalData.Props
                         Where String.IsNullOrEmpty(item.context_name) AndAlso
                          item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL
                         Select item).FirstOrDefault
                Dim deleteReverse = (From item In InternalData.Props
                           Where String.IsNullOrEmpty(item.context_name) AndAlso
                            item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL
                           Select item).FirstOrDefault

                ' A row is copied into the cache only when InternalData has it and the cache lacks
                ' it. An existing cache row keeps its value.
                If deleteStamp IsNot Nothing AndAlso (From item In _generationContext.paramCache.Props
                                  Where String.IsNullOrEmpty(item.context_name) AndAlso
                                      item.name = OAHelper.FAX_STAMP_PARAM AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                    _generationContext.paramCache.Props.Rows.Add(deleteStamp.ItemArray)
                End If
                If deleteFull IsNot Nothing AndAlso (From item In _generationContext.paramCache.Props
                                        Where String.IsNullOrEmpty(item.context_name) AndAlso
                                            item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                    _generationContext.paramCache.Props.Rows.Add(deleteFull.ItemArray)
                End If
                If deleteReverse IsNot Nothing AndAlso (From item In _generationContext.paramCache.Props
                                       Where String.IsNullOrEmpty(item.context_name) AndAlso
                                           item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing Then
                    _generationContext.paramCache.Props.Rows.Add(deleteReverse.ItemArray)
                End If
                If propTables IsNot Nothing Then
                    For Each o In propTables
                        Try
                            Dim projectGroup As InternalDS.PropsDataTable = o
                            ' Each table gets its own copy of a row only when the row is missing
                            ' there and was found in InternalData. The stamp row is looked up by
                            ' OAHelper.FAX_STAMP_PARAM.
                            If (From item In projectGroup
                                   Where String.IsNullOrEmpty(item.context_name) AndAlso
                                       item.name = OAHelper.FAX_STAMP_PARAM AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing AndAlso deleteStamp IsNot Nothing Then
                                projectGroup.Rows.Add(deleteStamp.ItemArray)
                            End If
                            If (From item In projectGroup
                                    Where String.IsNullOrEmpty(item.context_name) AndAlso
                                        item.name = "param_fax_sign_person_full" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing AndAlso deleteFull IsNot Nothing Then
                                projectGroup.Rows.Add(deleteFull.ItemArray)
                            End If
                            If (From item In projectGroup
                                      Where String.IsNullOrEmpty(item.context_name) AndAlso
                                          item.name = "param_fax_sign_person_reverse" AndAlso item.type = OAHelper.PARAM_GENERAL Select item).FirstOrDefault Is Nothing AndAlso deleteReverse IsNot Nothing Then
                                projectGroup.Rows.Add(deleteReverse.ItemArray)
                            End If
                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при добавлении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next
                End If
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при работе с факсимиле подписи АУ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработчик нажатия на кнопку панели закладок
    ''' </summary>
    ''' <param name="curCommand"></param>
    ''' <remarks></remarks>
    Private Sub ExecuteCommand(ByVal curCommand As String)

        ' The same rule that sets the buttons' Enabled state is applied again here, so a command
        ' that arrives while its selection rule fails returns silently.
        If Not Me.IsCommandEnabled(curCommand) Then
            Exit Sub
        End If

        Select Case curCommand
            Case "ChangeParam"
                Me.EditParameter()
            Case "OpenDocument"
                Me.OpenArchivedDocument()
            Case "DeleteDocument"
                Me.DeleteArchivedDocuments()
            Case "RenameDocument"
                Me.RenameArchivedDocument()
            Case "CreateMailOut"
                Me.MoveSelectedDocumentsToRegistry()
            Case "CopyDocument"
                Me.CopyArchivedDocument()
            Case "Sort"
                ' Sorts the archive newest first by last_updated.
                Me.SortDataSet(ArchiveData.DocumentArchive, "[last_updated] DESC", False)
            Case "Refresh"
                Me.LoadArchive()
            Case Else
                ' Only names that IsCommandEnabled does not list can reach this point, because
                ' every listed name is handled above.
                Throw New NotSupportedException("Unknown command")
        End Select

    End Sub

    ''' <summary>
    ''' Проверка доступности кнопки добавления
    ''' </summary>
    ''' <param name="command">Текст для идентификации кнопки</param>
    ''' <returns>Возвращает True если активная</returns>
    ''' <remarks></remarks>
    Private Function IsCommandEnabled(ByVal command As String) As Boolean
        ' _pageIndex holds the selected row count set by UpdateToolBarState. With 3 rows selected,
        ' isSelect is True and isSelectOne is False, so Open and Rename are disabled while Delete,
        ' CreateMailOut and Copy stay enabled.
        Dim isSelect As Boolean = Me._pageIndex > 0
        Dim isSelectOne As Boolean = Me._pageIndex = 1

        Dim ret As Boolean = True
        Select Case command
            Case "OpenDocument"
                ret = isSelectOne
            Case "DeleteDocument"
                ret = isSelect
            Case "RenameDocument"
                ret = isSelectOne
            Case "CreateMailOut"
                ret = isSelect
            Case "CopyDocument"
                ret = isSelect
            ' ChangeParam, Sort, Refresh and any unknown name leave ret at True, so they are
            ' enabled no matter what is selected.
            Case Else
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Проверки на доступность кнопок панели инструментов
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateToolBarState()

        ' The count must be stored before the loop, because IsCommandEnabled reads _pageIndex for
        ' every button.
        Me._pageIndex = Me.CountSelectedRows(ctlArchiveGrid)

        For Each item As ToolBarButton In Me.ctlToolBar.Buttons
            item.Enabled = Me.IsCommandEnabled(CStr(item.Tag))
        Next

    End Sub


    ''' <summary>
    ''' Возвращает кол-во выделенных строк
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CountSelectedRows(ByVal gridCase As DataGrid) As Integer
        If gridCase.DataSource IsNot Nothing Then
            ' The row count comes from the form's binding manager for the grid's data source,
            ' which is the number of bound rows rather than anything the grid displays.
            Dim rowCount As Int32 = BindingContext(gridCase.DataSource).Count
            Dim selectedCount As Int32 = 0
            For i As Int32 = 0 To rowCount - 1
                Dim isgridcase2 As Boolean = False
                ' IsSelected may throw for a row index. Any exception there is treated as the row
                ' not being selected.
                Try
                    isgridcase2 = gridCase.IsSelected(i)
                Catch
                End Try
                If isgridcase2 Then
                    selectedCount += 1
                End If
            Next

            ' With nothing highlighted but a current row set, the count becomes 1. For example, a
            ' click on a cell gives CurrentRowIndex 0 and a selected count of 0, so the result is
            ' 1 and single-document commands such as Open and Rename become available.
            If selectedCount = 0 AndAlso gridCase.CurrentRowIndex >= 0 Then
                selectedCount = 1
            End If
            Return selectedCount
        End If
        ' With no data source the count is 0, which disables every command that needs a selection.
        Return 0
    End Function
End Class
End Namespace
