' Handles four groups of work on the procedure form: sorting the bound grids, the package-requests
' button, the appeals list and the measures list. Appeals live in _appeals, are shown as text
' lines in lstAppeals, and after each toolbar command are serialized into the appeals column of
' the procedure row. Measures are held in _appealsBindingSource, which feeds the measure list
' control. _measures keeps the user's own measures, sorted and numbered, ahead of
' _documentMeasures. The row's measure field holds those own measures as JSON and is the source
' that LoadMeasures reads back. In enterprise mode, actions that create or delete first check the
' user's rights for _projectGroup.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GARTARO.UserPermission
Imports Newtonsoft.Json

Namespace CreditorClaims
    Partial Public Class ManagerProcedureForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Compares the header text with the column headers of the first table style and sorts by
        ''' the mapping name of the first match. A header that matches nothing is ignored unless it
        ''' is empty, in which case ApplySort's fallback runs. The grid's DataSource must be a
        ''' DataTable for the cast to succeed.
        ''' </summary>
        Private Sub SortByColumnHeader(ByVal grid As ClickEditDataGrid, ByVal headerText As String)
            Dim tableStyle As System.Windows.Forms.DataGridTableStyle = grid.TableStyles(0)
            Dim columnStyle As System.Windows.Forms.DataGridColumnStyle
            For Each columnStyle In tableStyle.GridColumnStyles
                If columnStyle.HeaderText = headerText Then
                    ApplySort(CType(grid.DataSource, DataTable), columnStyle.MappingName)
                    Return
                End If
            Next
            If String.IsNullOrEmpty(headerText) Then
                ApplySort(CType(grid.DataSource, DataTable), String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Sorts the DataView that the form's BindingContext uses for the table, so every control
        ''' bound through this form sees the same order. Repeated calls toggle: with Sort at Amount,
        ''' a call with Amount sets [Amount] DESC; the next call finds the text no longer equal to
        ''' Amount and sets it back to ascending. With toggleDescending False the sort is always
        ''' ascending.
        ''' </summary>
        Private Sub ApplySort(ByVal table As DataTable, ByVal sortColumn As String, Optional ByVal toggleDescending As Boolean = True)
            Dim dataView As DataView
            dataView = CType(CType(BindingContext(table), CurrencyManager).List, DataView)

            ' An empty column only supplies a fallback: the first table column is used when no
            ' sort exists yet, and an existing sort is kept.
            If String.IsNullOrEmpty(sortColumn) Then
                If String.IsNullOrEmpty(dataView.Sort) Then
                    dataView.Sort = table.Columns(0).ColumnName
                End If
            Else
                If dataView.Sort = sortColumn AndAlso toggleDescending Then
                    ' The bracketed form is what CheckSortMenuItem expects when it pulls the
                    ' column name back out.
                    dataView.Sort = String.Format("[{0}] DESC", sortColumn)
                Else
                    dataView.Sort = sortColumn
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ticks the context menu entry whose text equals the header of the column now sorted, and
        ''' clears the tick from the others.
        ''' </summary>
        Private Sub CheckSortMenuItem(ByVal mnuColumns As ContextMenu, ByVal grid As DataGrid)
            Dim Sort As String = CType(CType(BindingContext(grid.DataSource), CurrencyManager).List, DataView).Sort

            ' A descending sort is stored as [Name] DESC, so the name between the brackets is cut
            ' out: for [Amount] DESC, IndexOf finds the bracket at 7 and Substring(1, 6) gives
            ' Amount. An ascending sort has no brackets and is compared as it is.
            If Sort.StartsWith("[") Then
                Sort = Sort.Substring(1, Sort.IndexOf("]"c) - 1)
            End If

            Dim tableStyle As System.Windows.Forms.DataGridTableStyle = grid.TableStyles(0)
            Dim column As System.Windows.Forms.DataGridColumnStyle
            If (tableStyle IsNot Nothing) Then
                For Each column In tableStyle.GridColumnStyles
                    ' Ticks change only when some column maps to the sort; if none does, the menu
                    ' keeps its current ticks.
                    If column.MappingName = Sort Then
                        Dim iItem As System.Windows.Forms.MenuItem = New System.Windows.Forms.MenuItem
                        For Each iItem In mnuColumns.MenuItems
                            iItem.Checked = (iItem.Text = column.HeaderText)
                        Next
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Opens the debtor properties dialog for the current debtor and procedure.
        ''' </summary>
        Private Sub OnDeptorLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            Dim dlg As New DebtorPropertiesForm(_managerId, _deptorId2, _procedureId)
            ' Builder status and the procedure row are read before the dialog opens, so the status
            ' from before the edit can be compared with the one read after it.
            Dim isBuilder As Boolean = DeptorBO.IsBuilder(_deptorId2, Nothing)
            Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            Dim dateMKD As String = Util.GetDate(ManagerProcedureBO.GetRegistryDateClosed(procedureRow), Util.DateFormat.ddMMyyyy)

            If dlg.ShowDialog(Me) = DialogResult.OK Then

                Dim isBuilderAfterChanging As Boolean = DeptorBO.IsBuilder(_deptorId2, Nothing)

                If Not (_procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.BuseCase) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObsDefSeal)) Then

                    If Not procedureRow.Ispublication_dateNull Then

                        If procedureRow.publication_date.Year > 1900 Then

                            If isBuilder <> isBuilderAfterChanging Then
                                If isBuilderAfterChanging Then
                                    If procedureRow.publication_date.AddMonths(2).ToShortDateString = dateMKD Then
                                    End If
                                End If
                                If isBuilder Then
                                    If procedureRow.publication_date.AddMonths(3).ToShortDateString = dateMKD Then
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If

                ' Set only on OK; a cancelled dialog leaves LastCommand unchanged.
                LastCommand = ProcedureEvent.DeptorChanged
            End If
        End Sub

        ''' <summary>
        ''' Handles the package requests button. In order, it checks the Create right, reads the
        ''' general tab's content from the embedded browser and asks for a missing declaration date.
        ''' It then saves the procedure if validation passes and opens the packet request form.
        ''' </summary>
        Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles btnPackageRequests.Click

            ' If the permission check itself throws, the exception is logged and the method
            ' carries on as if the operation were denied. The same pattern is used by every other
            ' permission check in this class.
            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                   GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Try

                ' If the tabs are not all ready, the general tab exchange is skipped, but
                ' validation, statistics and the packet request form below still run.
                If Not Me._isAllTabsReady Then
                    Return
                End If

                ' The page script returns the general tab as a JSON string, which is read into
                ' _generalTab. A script or parse failure goes to the outer Catch and is only
                ' logged.
                Dim jsonData As String = CStr(wbMainInfo.InvokeScript("return window.getContentFromTab();"))

                _generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(jsonData)

                Dim courtNumCaseNum As String = _generalTab.CourtCaseNumber
                Dim acceptDate As String = _generalTab.BeginFoundation.DocDate
                Dim declarationDate As String = _generalTab.DeclarationDate

                ' Only an empty declaration date brings up the prompt. On OK the entered date goes
                ' to three places: the tab object, the declaration_date column of the procedure
                ' row (saved at once), and back into the page through setContentForTab.
                If String.IsNullOrEmpty(declarationDate) Then

                    Dim isDeclarationDateNotEmpty As Boolean = True
                    Dim dialog As New DeclarationDateDialog(courtNumCaseNum, acceptDate, declarationDate, isDeclarationDateNotEmpty)

                    If dialog.ShowDialog(Me) = DialogResult.OK Then
                        Try
                            _generalTab.DeclarationDate = dialog.txtDate.Text

                            DBCommon.SetDbValue(_managerProcedureData.ManagerProcedure(0), "declaration_date", dialog.txtDate.Text, DBCommon.DBTypeEnum.DateUniversal)
                            ManagerProcedureBO.Update(_managerProcedureData, Nothing)

                            wbMainInfo.InvokeVoidScript("window.setContentForTab", JsonConvert.SerializeObject(_generalTab))
                        Catch
                            _log.ErrorFormat("Ошибка при установке даты приёма заявления о банкротстве")
                        End Try
                    End If
                End If

            Catch
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")
            End Try

            ' Validation runs whether or not the tab exchange succeeded. The procedure is saved
            ' only when validation passes and _isSubsidiaryLoaded is set.
            Dim isValid As Boolean = IsValidationPassed()

            If isValid Then
                If Me._isSubsidiaryLoaded Then
                    Me.SaveProcedure(Me, Nothing)
                End If
            End If

            ' The controller singleton is cast to MainMenuController. The packet requests section
            ' is counted only when the publish tab has been loaded.
            Dim auc = CType(GARTAROBaseController.Instance, MainMenuController)
            auc.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.sectionManagerProcedure)

            If Me._isPublishTabLoaded Then
                auc.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.sectionPacketRequests)
            End If

            ' The packet request form opens even when validation failed. On OK the form closes
            ' with LastCommand set to PacketRequest.
            Dim prequest As New PacketRequestForm(_manProcId, _managerId, _deptorId2, _procedureId, PartyRole.Debtor, Nothing)
            If prequest.ShowDialog(Me) = DialogResult.OK Then
                LastCommand = ProcedureEvent.PacketRequest
                Close()
            End If

            ' An invalid procedure closes the form once the packet request form returns, whatever
            ' its result.
            If Not isValid Then
                Close()
            End If
        End Sub

        ''' <summary>
        ''' Reads the appeals JSON into _appeals and redraws the list. Null or empty text returns
        ''' early and leaves _appeals as it was. Malformed JSON is rethrown as a BOException with
        ''' the parse error as its inner exception.
        ''' </summary>
        Private Sub LoadAppeals(ByVal appeals As String)
            If appeals Is Nothing Or [String].IsNullOrEmpty(appeals) Then
                Return
            End If
            Try
                _appeals = JsonConvert.DeserializeObject(Of List(Of AppealItem))(appeals)
                RefreshAppealsList()
            Catch e As Exception
                Throw New BOException("Ошибка при получении жалоб АУ", e)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds lstAppeals from _appeals with one line per appeal, so list positions match
        ''' _appeals indexes; EditAppeal and DeleteAppeal rely on that match.
        ''' </summary>
        Private Sub RefreshAppealsList()
            lstAppeals.Items.Clear()
            For Each appeal As AppealItem In _appeals
                Dim appealDesc As String = [String].Empty
                If [String].IsNullOrEmpty(appeal.СведенияОЗаявителе) = False Then
                    appealDesc += appeal.СведенияОЗаявителе
                    appealDesc += ", "
                End If
                If [String].IsNullOrEmpty(appeal.Статья) = False Then
                    appealDesc += appeal.Статья
                    appealDesc += ", "
                End If
                If [String].IsNullOrEmpty(appeal.ДатаРассмотрения) = False Then
                    appealDesc += appeal.ДатаРассмотрения
                    appealDesc += ", "
                End If
                ' Each non-empty part is followed by a comma and a space, and the trailing ones
                ' are trimmed off: parts A, empty, D give 'A, D, ' and then 'A, D'.
                appealDesc = appealDesc.Trim(" "c, ","c)
                ' When all three parts are empty a numbered placeholder is used. Because the list
                ' was cleared first, Items.Count + 1 is the appeal's 1-based position, so the
                ' third appeal shows number 3.
                If [String].IsNullOrEmpty(appealDesc) Then
                    appealDesc = "Жалоба на действия (бездействие) АУ №" & (lstAppeals.Items.Count + 1).ToString()
                End If
                lstAppeals.Items.Add(appealDesc)
            Next
        End Sub

        ''' <summary>
        ''' Runs on double-click. With nothing selected, SelectedIndex is -1 and no dialog opens.
        ''' </summary>
        Private Sub OnAppealSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstAppeals.DoubleClick
            If lstAppeals.SelectedIndex <> -1 Then
                EditAppeal(lstAppeals.SelectedIndex)
            End If
        End Sub

        ''' <summary>
        ''' Each toolbar button's Tag holds the command key that ExecuteCommand dispatches on.
        ''' </summary>
        Private Sub OnToolBarButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbAppeals.ButtonClick
            Call ExecuteCommand(CStr(e.Button.Tag))
        End Sub

        ''' <summary>
        ''' Runs one appeals command. Then, outside form modes 1 and 3, it serializes the whole
        ''' _appeals list into the appeals column and saves the procedure.
        ''' </summary>
        Private Sub ExecuteCommand(ByVal commandKey As String)
            Try
                Select Case commandKey
                    Case "AddAppeal"
                        AddAppeal()
                    Case "EditAppeal"
                        EditAppeal(lstAppeals.SelectedIndex)
                        Exit Select
                    Case "DeleteAppeal"
                        DeleteAppeal(lstAppeals.SelectedIndex)
                        Exit Select
                    Case Else
                        Throw New System.NotSupportedException("Unknown command")
                End Select
                ' The save follows any command that returned normally, including a cancelled
                ' dialog or a denied right, so the stored JSON is rewritten from the current list
                ' each time.
                If Me._formMode <> 1 AndAlso Me._formMode <> 3 Then
                    DBCommon.SetDbValue(_managerProcedureData.ManagerProcedure(0), "appeals", New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(_appeals), DBCommon.DBTypeEnum.String4k)
                    ManagerProcedureBO.Update(_managerProcedureData, Nothing)
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Removes the appeal at the index at once, with no confirmation prompt; -1 (no selection)
        ''' does nothing. Users without the Delete right get a warning and the list stays as it is.
        ''' </summary>
        Private Sub DeleteAppeal(ByVal appealIndex As Integer)

            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            If appealIndex <> -1 Then
                _appeals.RemoveAt(appealIndex)
                RefreshAppealsList()
            End If
        End Sub

        ''' <summary>
        ''' After the Create check, opens an empty appeal dialog in edit mode. On OK the new appeal
        ''' is appended, so it shows last in the list.
        ''' </summary>
        Private Sub AddAppeal()
            Dim IsViewMode As Boolean = False
            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim dlg As New AppealDialog(IsViewMode, Nothing)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                _appeals.Add(dlg.EditedAppeal)
                dlg.Close()
                RefreshAppealsList()
            End If
        End Sub

        ''' <summary>
        ''' Unlike add and delete, a missing Update right does not refuse the action. The dialog
        ''' opens read-only instead, and a failing check is treated the same way.
        ''' </summary>
        Private Sub EditAppeal(ByVal appealIndex As Integer)
            If appealIndex <> -1 Then
                Dim IsViewMode As Boolean = False
                Try
                    If Common.g_IsEnterprise Then

                        Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)

                        If Not isOperationPermitted Then
                            IsViewMode = True
                        End If
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                    IsViewMode = True
                End Try

                ' dlg.EditedAppeal is expected to carry the edited appeal, and it replaces the item at the
                ' same index.
                Dim dlg As New AppealDialog(IsViewMode, _appeals(appealIndex))
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    _appeals(appealIndex) = dlg.EditedAppeal
                    dlg.Close()
                    RefreshAppealsList()
                End If
            End If
        End Sub

        ''' <summary>
        ''' A new measure is added to the binding source. SortMeasures then copies the binding
        ''' source into _measures, and RebuildMeasureList refills the binding source from _measures.
        ''' Without SortMeasures first the new item would be lost, because the rebuild clears the
        ''' binding source.
        ''' </summary>
        Private Sub AddMeasure()
            Dim IsViewMode As Boolean = False
            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim dlg As New MeasureDialog(_procedureId, IsViewMode, Nothing)

            If dlg.ShowDialog(Me) = DialogResult.OK Then
                _appealsBindingSource.Add(dlg.EditedMeasure)
                SortMeasures()
                dlg.Close()
                RebuildMeasureList()
            End If
        End Sub

        ''' <summary>
        ''' Measures whose ИзДелопроизводства flag is set are not opened here. Nothing is assigned
        ''' back from the dialog, so on OK the list is re-sorted and renumbered from the item
        ''' objects it already holds.
        ''' </summary>
        Private Sub EditMeasure(ByVal measure As MeasureInfo)
            If measure.ИзДелопроизводства = False Then
                Dim IsViewMode As Boolean = False
                Try
                    If Common.g_IsEnterprise Then

                        Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)

                        If Not isOperationPermitted Then
                            IsViewMode = True
                        End If
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                    IsViewMode = True
                End Try

                Dim dlg As New MeasureDialog(_procedureId, IsViewMode, measure)
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    SortMeasures()
                    RebuildMeasureList()
                End If
            End If
        End Sub

        ''' <summary>
        ''' The Delete check comes first. Flagged measures are skipped, and the user must confirm
        ''' before the item leaves the binding source. The sort and rebuild then drop it from
        ''' _measures and from the row's measure text.
        ''' </summary>
        Private Sub DeleteMeasure(ByVal measure As MeasureInfo)

            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            If measure.ИзДелопроизводства = False Then
                If Alert.YesNo(Me, "Удалить меру?") Then
                    _appealsBindingSource.Remove(measure)
                    SortMeasures()
                    RebuildMeasureList()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the unflagged measures from the binding source into _measures and orders them by
        ''' ПринятаяМера, then ДатаПринятойМеры. They are then converted by ToReportItems and
        ''' written as JSON into the row's measure field. The row changes only in memory, since no
        ''' Update is called here.
        ''' </summary>
        Private Sub SortMeasures()
            _measures.Clear()

            For i As Integer = 0 To _appealsBindingSource.Count - 1
                If CType(_appealsBindingSource(i), MeasureInfo).ИзДелопроизводства = False Then
                    _measures.Add(CType(_appealsBindingSource(i), MeasureInfo))
                End If
            Next

            _measures = (From e4 In _measures Order By e4.ПринятаяМера Ascending, e4.ДатаПринятойМеры).ToList

            _managerProcedureData.ManagerProcedure(0).measure = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(Me.ToReportItems(_measures))
        End Sub

        ''' <summary>
        ''' Opens the dictionary measure dialog for the given type and rebuilds the list on OK; no
        ''' permission check is made.
        ''' </summary>
        Private Sub AddLinkedMeasure(ByVal measureTypeId As System.Guid)
            Dim dlg As New MailIn.DictionaryMeasureDialog(ManProcId, measureTypeId, GartaroState.CurrentUser.Id, Nothing, False, False)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                RebuildMeasureList()
            End If
        End Sub

        ''' <summary>
        ''' After the Create check, opens the mail-in properties form with an empty Guid and the
        ''' given measure type. On OK the measures are reloaded from the row's measure JSON before
        ''' the list is rebuilt.
        ''' </summary>
        Private Sub AddMeasureOfType(ByVal measureTypeId As System.Guid)
            Try
                If Common.g_IsEnterprise Then

                    Dim isOperationPermitted = PermissionChecker.IsOperationAvailable(
                            GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)

                    If Not isOperationPermitted Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim dlg As New MailIn.MailInPropsForm(ManProcId, Guid.Empty, GartaroState.CurrentUser.Id, measureTypeId, False)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                LoadMeasures(_managerProcedureData.ManagerProcedure(0).measure)
                RebuildMeasureList()
            End If
        End Sub

        ''' <summary>
        ''' Passes measureTypeId as the second argument, where AddMeasureOfType passes Guid.Empty,
        ''' and Nothing for the type. It rebuilds on OK and makes no permission check.
        ''' </summary>
        Private Sub EditMeasureOfType(ByVal measureTypeId As System.Guid)
            Dim dlg As New MailIn.MailInPropsForm(ManProcId, measureTypeId, GartaroState.CurrentUser.Id, Nothing, False)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                RebuildMeasureList()
            End If
        End Sub

        ''' <summary>
        ''' Refills the binding source with the user's own measures first and the document measures
        ''' after them, numbering all of them in one run.
        ''' </summary>
        Private Sub RebuildMeasureList()
            Dim shMeas As Integer

            ' In form mode 2 the list is first reloaded from the row's measure JSON. The unflagged
            ' items are then taken back out, written to the row again and saved to the database.
            ' Other modes use _measures as it stands.
            If Me._formMode = 2 Then
                Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = Me._managerProcedureData.ManagerProcedure(0)

                LoadMeasures(procedureRow.measure)

                _measures.Clear()

                For i As Integer = 0 To _appealsBindingSource.Count - 1
                    If CType(_appealsBindingSource(i), MeasureInfo).ИзДелопроизводства = False Then
                        _measures.Add(CType(_appealsBindingSource(i), MeasureInfo))
                    End If
                Next

                procedureRow.measure = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(Me.ToReportItems(_measures))

                ManagerProcedureBO.Update(_managerProcedureData, Nothing)
            End If

            ' From here on the binding source holds only what _measures and _documentMeasures
            ' contain, so an item added to the binding source but not yet copied into _measures is
            ' dropped.
            _appealsBindingSource.Clear()
            _measures = (From e4 In _measures Order By e4.ПринятаяМера Ascending, e4.ДатаПринятойМеры).ToList

            ' Numbering runs on across both lists: three own measures get 1 to 3, and two document
            ' measures then get 4 and 5.
            shMeas = 1

            For Each meas In _measures
                meas.Номер = shMeas
                shMeas += 1
            Next

            _measures.ForEach(AddressOf _appealsBindingSource.Add)

            For Each meas In _documentMeasures
                meas.Номер = shMeas
                shMeas += 1
            Next

            _documentMeasures.ForEach(AddressOf _appealsBindingSource.Add)

            ' The list control is refreshed from the binding source after every rebuild.
            Me.MeasureList.UpdateMeasureList(_appealsBindingSource)
            MeasureList.UpdateLayout()
        End Sub

        ''' <summary>
        ''' Parses the measure JSON into _measures, sorts them and numbers them from 1. It then
        ''' refills the binding source with them, followed by _documentMeasures, whose numbers are
        ''' left unchanged here.
        ''' </summary>
        Private Sub LoadMeasures(ByVal measuresAddStr As String)
            Try
                'Меры по обеспечению сохранности
                If measuresAddStr Is Nothing Or [String].IsNullOrEmpty(measuresAddStr) Then
                    ' Null or empty text gives an empty list rather than Nothing, so the Count and
                    ' sorting below still work.
                    _measures = New List(Of MeasureInfo)()
                Else
                    _measures = JsonConvert.DeserializeObject(Of List(Of MeasureInfo))(measuresAddStr)
                End If

                Me.FillMeasureInfos(_measures.Count)

                Me._appealsBindingSource.Clear()
                Me._measures = (From e4 In _measures Order By e4.ПринятаяМера Ascending, e4.ДатаПринятойМеры).ToList
                For i As Integer = 0 To _measures.Count - 1
                    _measures(i).Номер = i + 1
                Next

                _measures.ForEach(AddressOf _appealsBindingSource.Add)
                _documentMeasures.ForEach(AddressOf _appealsBindingSource.Add)
            Catch e As Exception
                Throw New BOException("Ошибка при получении мер по обеспечению сохранности", e)
            End Try
        End Sub

    End Class
End Namespace
