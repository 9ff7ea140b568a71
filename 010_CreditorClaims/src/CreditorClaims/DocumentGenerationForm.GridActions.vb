' Handles the form's two grids: editing one document-generation parameter and acting on the
' document archive. EditParameter uses the current row's "dataname" cell to pick a dialog. It
' writes the result into the shared _generationContext (recipient list, spouse parameter cache) or
' into the form's continue-reason fields, then updates the row's "value" cell. Archive actions
' read grid cells by column position (0 = archive id, 1 = name, 4 = manager-procedure id, 6 =
' document id), check Enterprise permissions first, call the archive business objects and reload
' with LoadArchive. The registry methods work out a recipient for each selected archive row and
' dispatch on its mail type to the Register... methods, returning the last ContactRef produced.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.UserPermission
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits System.Windows.Forms.Form


#Region "GridControl"

    Private Sub EditParameter()
        ' Nothing happens without a current row.
        If Not ctlParamGrid.Grid.CurrentRow Is Nothing Then
            ' The DataRow index is used to fetch the same row as a CellRow so cells can be read by
            ' name. It is also passed to MasterDialogs as the row position.
            Dim rc As Integer = CType(ctlParamGrid.Grid.CurrentRow, Xceed.Grid.DataRow).Index()
            Dim gridRow As Xceed.Grid.CellRow = CType(CType(ctlParamGrid.Grid.DataRows, Xceed.Grid.Collections.ReadOnlyDataRowList).Item(rc), Xceed.Grid.CellRow)

            ' Three keys get dedicated dialogs; every other key falls through to the generic
            ' MasterDialogs editor.
            Dim dt As String = gridRow.Cells("dataname").Value.ToString
            If dt = "report_recipient" Then
                ' ВЫДЕЛЕНИЕ ПОЛУЧАТЕЛЕЙ
                Dim dsDoc As DocumentDS = DocumentBO.GetById(ActionState.StateT.CurrentItemT.Id)
                ' The current action item's document must exist; otherwise a warning is shown and
                ' the recipient dialog never opens.
                If dsDoc.Document.Count > 0 Then
                    Dim drDoc As DocumentDS.DocumentRow = dsDoc.Document(0)
                    Dim extend As String = drDoc.extend
                    ' A null "custom" flag counts as False.
                    Dim custom As Boolean = Not drDoc.IscustomNull AndAlso drDoc.custom
                    If custom Then
                        ' For custom documents the statistic is sent before the dialog opens, so
                        ' it is counted even if the user then cancels.
                        CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.DMModelDocumentSendOptions)
                    End If

                    Dim fs As New RecipientsDialog(_procedureId)
                    ' The dialog starts from the current mailing list. Only on OK is its list
                    ' stored back in the context and summarised into the grid cell.
                    fs.m_recList = _generationContext.mailOutList
                    If fs.ShowDialog(Me) = DialogResult.OK Then
                        _generationContext.mailOutList = fs.m_recList
                        gridRow.Cells("value").Value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
                    End If
                Else
                    Alert.Warning(Me, "Документ не найден")
                End If

            ElseIf dt = "procedure_continue_reason" Then
                Dim form As GARTARO.Data.CS.ProcedureContinueReason.[Interface].IContinueReasonFormInfo
                ' The current reason and note are passed in, so the form reopens with the earlier
                ' choice; they are overwritten only on OK.
                form = GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.ShowProcedureContinueForm(DBCommon.GetProcedureType(_procedureId2), _continueReason, _continueReasonNote, Me)
                If form.DialogResult = DialogResult.OK Then
                    _continueReasonNote = form.CustomText
                    _continueReason = form.ContinueReason
                    ' A reason of 0 or an empty formulation resets the summary to the placeholder
                    ' text. Otherwise the summary shows the count, and GetNumEnding picks one of
                    ' the three noun forms to match it.
                    If form.ContinueReason = 0 OrElse String.IsNullOrEmpty(form.FormulationText) Then
                        _reasonSummary = "Выбрать…"
                    Else
                        _reasonSummary = String.Format("Выбрано: {0} {1}", form.SelectedReasonCount, StringUtils.GetNumEnding(form.SelectedReasonCount, {"причина", "причины", "причин"}))
                    End If
                    ' The cell shows the summary; the chosen reason and note stay in the form
                    ' fields for later use.
                    gridRow.Cells("value").Value = _reasonSummary
                    CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.ProcedureContinueReasonDocumentCustomText)
                End If
            ElseIf dt = "spouse.info" Then
                Dim ds As New SpouseInfoDialog(_procedureId)
                If ds.ShowDialog(Me) = DialogResult.OK Then
                    ' An OK with no spouse returned changes nothing, and the cell keeps its old
                    ' value.
                    If Not ds.Spouse Is Nothing Then
                        Dim sp As GALRIRIX.GARTARO.Domain.Debtor.Spouse
                        sp = ds.Spouse
                        ' In the parameter cache table, column 2 holds the parameter key and
                        ' column 5 its value. Each row is checked against every spouse key, and
                        ' rows with other keys are left as they are.
                        For Each row As DataRow In CType(_generationContext.paramCache.Props, DataTable).Rows
                            If CType(row(2), String) = "spouse.fullname" Then row(5) = SpouseFormatter.FullName(sp)
                            If CType(row(2), String) = "spouse.firstname_lastname" Then row(5) = SpouseFormatter.ShortName(sp)
                            If CType(row(2), String) = "spouse.fullname.rodpadezh" Then row(5) = SpouseFormatter.FullNameGenitive(sp)
                            If CType(row(2), String) = "spouse.fullname.tvorpadezh" Then row(5) = SpouseFormatter.FullNameInstrumental(sp)
                            If CType(row(2), String) = "spouse.fullname.datpadezh" Then row(5) = SpouseFormatter.FullNameDative(sp)
                            If CType(row(2), String) = "spouse.lastname.shortname" Then row(5) = SpouseFormatter.FullNameWithInitials(sp)
                            If CType(row(2), String) = "spouse.lastname.shortname.datpadezh" Then row(5) = SpouseFormatter.InstrumentalNameWithInitials(sp)

                            If CType(row(2), String) = "spouse.inn" Then row(5) = SpouseFormatter.Inn(sp)
                            If CType(row(2), String) = "spouse.address_reg" Then row(5) = SpouseFormatter.FullAddress(sp)
                            If CType(row(2), String) = "spouse.passport.series" Then row(5) = SpouseFormatter.PassportSeries(sp)
                            If CType(row(2), String) = "spouse.passport.number" Then row(5) = SpouseFormatter.PassportNumber(sp)
                            If CType(row(2), String) = "spouse.passport.given" Then row(5) = SpouseFormatter.PassportIssuer(sp)
                            If CType(row(2), String) = "spouse.passport.given_code" Then row(5) = SpouseFormatter.PassportDepartmentCode(sp)
                            If CType(row(2), String) = "spouse.passport.birthplace" Then row(5) = SpouseFormatter.BirthPlace(sp)
                            If CType(row(2), String) = "spouse.passport.birthdate" Then row(5) = SpouseFormatter.BirthDate(sp)
                            If CType(row(2), String) = "spouse.passport.full" Then row(5) = SpouseFormatter.PassportDescription(sp)

                            If CType(row(2), String) = "spouse.marriage.date" Then row(5) = SpouseFormatter.MarriageDate(sp)
                            If CType(row(2), String) = "spouse.marriage.series" Then row(5) = SpouseFormatter.MarriageCertificateSerial(sp)
                            If CType(row(2), String) = "spouse.marriage.number" Then row(5) = SpouseFormatter.MarriageCertificateNumber(sp)
                            If CType(row(2), String) = "spouse.marriage.given" Then row(5) = SpouseFormatter.MarriageCertificateIssuer(sp)
                            If CType(row(2), String) = "spouse.marriage.full" Then row(5) = SpouseFormatter.MarriageCertificateText(sp)

                            If CType(row(2), String) = "spouse.divorce.date" Then row(5) = SpouseFormatter.DivorceDate(sp)
                            If CType(row(2), String) = "spouse.divorce.series" Then row(5) = SpouseFormatter.DivorceCertificateSerial(sp)
                            If CType(row(2), String) = "spouse.divorce.number" Then row(5) = SpouseFormatter.DivorceCertificateNumber(sp)
                            If CType(row(2), String) = "spouse.divorce.given" Then row(5) = SpouseFormatter.DivorceCertificateIssuer(sp)
                            If CType(row(2), String) = "spouse.divorce.full" Then row(5) = SpouseFormatter.DivorceCertificateText(sp)
                        Next


                        ' Only the full name goes into the visible cell; the individual spouse.*
                        ' values are held in the cache rows filled above.
                        gridRow.Cells("value").Value = SpouseFormatter.FullName(sp)
                    End If
                End If
            Else

                ' The generic editor receives the context, generator, ids, row index, current cell
                ' text and the whole grid.
                Dim ds As New GALRIRIX.GARTARO.Reports.MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rc, CType(gridRow.Cells("value").Value, String), ctlParamGrid.Grid, False)
                If ds.Dialog.ShowDialog(Me) = DialogResult.OK Then
                    ' After OK, every row's value cell is restyled, not only the edited one,
                    ' because the dialog was given the whole grid.
                    RefreshParamValues()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reapplies UpdateCellStyle to the "value" cell of each parameter row, passing Nothing as the
    ''' second argument.
    ''' </summary>
    Private Sub RefreshParamValues()
        For Each row As Xceed.Grid.DataRow In ctlParamGrid.Grid.DataRows
            Me.UpdateCellStyle(row.Cells("value"), Nothing)
        Next
    End Sub


#End Region


#Region "ArchiveGridControl and Action with ArchiveGridControl"

    ''' <summary>
    ''' Открыть текущий  документ из Архива документов
    ''' </summary>
    Private Sub OpenArchivedDocument()
        ' Column 0 of the archive grid holds the archive record id.
        Dim grid As ClickEditDataGrid = ctlArchiveGrid
        Dim idx As Integer = grid.CurrentRowIndex
        ' With no current row (index -1), nothing opens and no statistics are sent; only the
        ' analytics action at the end still fires.
        If idx >= 0 Then
            ' A state of 0 skips the license checks entirely.
            Dim state As ValidationState = LicenseChecker.GetState(_procedureId)
            Dim documentArchiveId = CType(grid(idx, 0), System.Guid)
            If state <> 0 Then
                ' The archive record is assumed to exist, because its first row is read without a
                ' count check.
                Dim documentArchive As DocumentArchiveDS = DocumentArchiveBO.GetByID(documentArchiveId)
                Dim documentID As Guid = documentArchive.DocumentArchive(0).document_id
                Dim ids As IEnumerable(Of Guid) = GetAllowedDocumentIds()
                ' Restrictions apply only when the document is in the set from
                ' GetAllowedDocumentIds. WarningState warns and then opens the document; any other
                ' nonzero state shows the read-only form and leaves before opening, so no
                ' statistics or analytics are sent.
                If ids.Contains(documentID) Then
                    If state = ValidationState.WarningState Then
                        Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
                    Else
                        ReadOnlyMessageForm.ShowOwned(Me)
                        Exit Sub
                    End If
                End If
            End If

            ' isTest is True only when the manager's full name matches a fixed string exactly. It
            ' is passed to OpenDocument together with the trial flag.
            Dim isTest As Boolean = IIf(ManagerBO.GetManagerName(_managerId, False, Nothing, False).Equals("Тестов Тест Тестович"), True, False)

            GALRIRIX.GARTARO.Reports.BO.GenerationBO.OpenDocument(CType(grid(idx, 0), Guid), StartupModule.PendingConfig.IsTrial, isTest, False, "")
            ' ------------------------- Статистика

            Dim controller As MainMenuController = CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController)
            controller.SendDatamartStatistic(DMStatisticSections.OpenDocumentFromDocumentArchiveCount)
            ' Age buckets: 0 to 30 days counts as last month, 31 to 180 as last half-year, and
            ' anything older as more. For example, 30 days goes to last month and 31 to half-year.
            ' A record with no creation date returns 0, so it lands in last month.
            Dim dayCount As Long = GetDaysSinceCreated(documentArchiveId)
            If dayCount <= 30 Then
                controller.SendDatamartStatistic(DMStatisticSections.OpenDocumentFromDocumentArchiveLastMonth)
            ElseIf dayCount > 30 AndAlso dayCount <= 180 Then
                controller.SendDatamartStatistic(DMStatisticSections.OpenDocumentFromDocumentArchiveLastHalfYear)
            Else
                controller.SendDatamartStatistic(DMStatisticSections.OpenDocumentFromDocumentArchiveMoreHalfYear)
            End If
        End If
        ' Sent on every path that reaches the end, including when no row was selected.
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendAction("Документы", "Архив документов", "Открыть документ из Архива документов")
    End Sub

    Private Function GetDaysSinceCreated(id As Guid) As Long
        ' The parameter is copied into a local, and the lambda below uses that copy.
        Dim lambdaId As Guid = id

        ' The grid's bound dataset is searched first so an open archive list needs no database
        ' call.
        Dim dsArchive As DocumentArchiveDS = TryCast(ctlArchiveGrid.DataSource, DocumentArchiveDS)
        Dim drArchive As DocumentArchiveDS.DocumentArchiveRow = Nothing
        If dsArchive IsNot Nothing Then
            ' Matches on documentprofile_id. When no row matches, drArchive stays Nothing and the
            ' function returns 0.
            drArchive = dsArchive.DocumentArchive.FirstOrDefault(Function(r) r.documentprofile_id = lambdaId)

        Else
            ' When the grid is not bound to a DocumentArchiveDS, the record is loaded by id
            ' instead.
            dsArchive = DocumentArchiveBO.GetByID(lambdaId)
            If dsArchive.DocumentArchive.Count > 0 Then
                drArchive = dsArchive.DocumentArchive(0)
            End If
        End If
        If drArchive IsNot Nothing AndAlso Not drArchive.Isdate_createdNull Then
            ' Only the date parts are compared, so time of day is ignored. A record created
            ' yesterday at 23:59 gives 1.
            Return DateDiff(DateInterval.Day, drArchive.date_created.Date, Date.Now.Date)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Удаление записей из архива документов
    ''' </summary>
    Private Sub DeleteArchivedDocuments()
        ActionBO.GetById(ActionId).Action(0).manproc_id = _procedureId
        Dim ableAction As Boolean = True
        ' Outside Enterprise mode the action is always allowed; inside it, the current user needs
        ' Delete rights for the project group.
        If Common.g_IsEnterprise Then
            ableAction = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete)
        End If

        If Not ableAction Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel)
            Exit Sub
        End If
        ' A current row is required even when other rows are selected.
        If ctlArchiveGrid.CurrentRowIndex >= 0 Then
            If Alert.YesNo(Me, "Вы уверены, что хотите удалить документ(ы) из архива?") Then
                ' Each row of the bound table is checked. Rows that are selected are deleted, and
                ' so is the current row even if it is not selected.
                For i As Integer = 0 To CType(ctlArchiveGrid.DataSource, DataTable).Rows.Count - 1
                    If ctlArchiveGrid.IsSelected(i) OrElse i = ctlArchiveGrid.CurrentRowIndex Then
                        DocumentArchiveBO.Delete(CType(ctlArchiveGrid(i, 0), Guid))
                    End If
                Next
                ' The archive is reloaded once, after all deletions.
                LoadArchive()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Переименование записей из архива документов
    ''' </summary>
    Private Sub RenameArchivedDocument()
        ActionBO.GetById(ActionId).Action(0).manproc_id = _procedureId
        Dim ableAction As Boolean = True
        If Common.g_IsEnterprise Then
            ' Renaming needs the Update right in Enterprise mode.
            ableAction = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
        End If

        If Not ableAction Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel)
            Exit Sub
        End If
        Dim grid As ClickEditDataGrid = ctlArchiveGrid
        If ctlArchiveGrid.CurrentRowIndex >= 0 Then
            Dim oldDocName As String = CType(grid(grid.CurrentRowIndex, 1), String)

            ' The prompt is filled in with the current name from column 1.
            Dim newDocName As String = CType(New FormPromptParam().Show(Me, "Название документа", oldDocName, False, Nothing, False), String)
            ' In VB a Nothing string also equals String.Empty, so an empty or Nothing result stops
            ' without renaming.
            If newDocName = String.Empty Then Exit Sub

            DocumentArchiveBO.Rename(CType(grid(grid.CurrentRowIndex, 0), Guid), newDocName)
            ' The grid is reloaded so it shows the new name.
            LoadArchive()
        End If
    End Sub

    ''' <summary>
    ''' Создать документ из записи Архива документов
    ''' </summary>
    Private Sub CopyArchivedDocument()

        Dim ableAction As Boolean = True
        If Common.g_IsEnterprise Then
            ' Copying needs the Create right in Enterprise mode.
            ableAction = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
        End If

        If Not ableAction Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel)
            Exit Sub
        End If

        Dim grid As ClickEditDataGrid = ctlArchiveGrid
        If grid.DataSource IsNot Nothing Then
            If grid.CurrentRowIndex >= 0 Then
                Dim archiveId As Guid
                Dim oldDocName As String
                Dim docId As Guid
                Dim dsArch As DocumentArchiveDS
                Dim managerProcedureId As Guid

                archiveId = CType(grid(grid.CurrentRowIndex, 0), Guid)
                oldDocName = CType(grid(grid.CurrentRowIndex, 1), String)
                ' Column 4 is read as text and parsed with Util.ParseGuid rather than cast
                ' directly.
                managerProcedureId = Util.ParseGuid(grid(grid.CurrentRowIndex, 4).ToString)
                docId = CType(grid(grid.CurrentRowIndex, 6), Guid)


                dsArch = DocumentArchiveBO.GetByID(archiveId)
                ' Nothing is copied when the archive record no longer exists. The document and
                ' manager-procedure rows are then read as row 0 with no count check.
                If dsArch.DocumentArchive.Count > 0 Then
                    Dim drDoc As DocumentDS.DocumentRow = DocumentBO.GetById(docId).Document(0)
                    Dim drMP As ManagerProcedureDS.ManagerProcedureRow
                    drMP = ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure(0)
                    ' The copy is opened as Excel when the document's extend value ends with
                    ' "excel". The archived content and zipped data from the record are passed
                    ' along with the original name and ArchiveFolderId.
                    GALRIRIX.GARTARO.Reports.BO.GenerationBO.CopyAndOpen(drMP.manager_id, drMP.procedure_id, docId, drMP.deptor_id, ArchiveFolderId, dsArch.DocumentArchive(0).document, drDoc.extend.EndsWith("excel"), oldDocName, dsArch.DocumentArchive(0).zipped_data)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Метод переноса с вкладки Архив в реестр"

    'Перенесение выделенных документов:
    Private Function CreateRegistryRecords(ParentId As Guid, Optional DocumentId As Guid = Nothing, Optional useDebtorIds As Boolean = False, Optional likeOld As Boolean = False, Optional isMeetingMember As Boolean = False, Optional Expression As String = "", Optional AddressTo As String = "") As ContactRef

        Dim drMailType As Integer

        ' Stays Nothing unless at least one item is registered.
        Dim drResult As ContactRef = Nothing
        Dim recList = GetSelectedRows(ctlArchiveGrid)
        ' With nothing selected the function warns and returns Nothing.
        If Not recList.Any() Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
            Exit Function
        End If
        Dim RecipientName = String.Empty
        Dim RecipientAddress As String = String.Empty

        For Each item In recList
            ' GetRecipientData is called for each item with the mail type, name and address
            ' variables. The branches below may then replace the name and address.
            GetRecipientData(item, drMailType, RecipientName, RecipientAddress, True)

            ' With useDebtorIds, ParentId is treated as a debt id. The debtor's name and address
            ' replace the recipient, and if no debt row exists the values from GetRecipientData
            ' are kept.
            If useDebtorIds Then
                Dim dsDept As DeptorsDebtDS = DeptorDebtsBO.GetByID(ParentId)
                If dsDept.DeptorsDebt.Count > 0 Then
                    Dim dr As DeptorsDebtDS.DeptorsDebtRow = dsDept.DeptorsDebt(0)
                    RecipientName = dr.DebitorName
                    RecipientAddress = dr.DebitorAddress
                End If
            Else
                ' For a court recipient, the name is the court title and the address comes from
                ' the procedure's contact. The second address fields are used first, falling back
                ' to the first set when they produce an empty string.
                If IsRecepientCourt Then
                    RecipientName = ManagerProcedureBO.GetCourtTitle(_managerId, _procedureId2, ContextId, Nothing)
                    Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_procedureId)
                    If manProcData.ManagerProcedure.Count > 0 Then
                        ContactBO.GetById(manProcData.ManagerProcedure(0).contact_id, Nothing)
                        Dim dr As ContactDS.ContactRow = ContactBO.GetById(manProcData.ManagerProcedure(0).contact_id, Nothing).Contact(0)
                        RecipientAddress = StringUtils.Address(dr.post_index2, dr.region2, dr.city2, dr.a_address2, StringUtils.AddressForm.Simple)
                        If String.IsNullOrEmpty(RecipientAddress) Then
                            RecipientAddress = StringUtils.Address(dr.post_index, dr.region1, dr.city, dr.a_address, StringUtils.AddressForm.Simple)
                        End If
                    End If
                Else
                    ' ParentId is tried as a contact first. Its short name is preferred, then the
                    ' full name, and the address uses the same second-then-first fallback as the
                    ' court branch.
                    If ContactBO.GetById(ParentId, Nothing).Contact.Count > 0 Then
                        Dim rContact As ContactDS.ContactRow = ContactBO.GetById(ParentId, Nothing).Contact(0)
                        If rContact.IsshortnameNull OrElse String.IsNullOrEmpty(rContact.shortname) Then
                            RecipientName = rContact.ContactFullName
                        Else
                            RecipientName = rContact.shortname
                        End If
                        RecipientAddress = StringUtils.Address(rContact.post_index2, rContact.region2, rContact.city2, rContact.a_address2, StringUtils.AddressForm.Simple)
                        If String.IsNullOrEmpty(RecipientAddress) Then
                            RecipientAddress = StringUtils.Address(rContact.post_index, rContact.region1, rContact.city, rContact.a_address, StringUtils.AddressForm.Simple)
                        End If
                    ElseIf isMeetingMember Then
                        RecipientName = Expression
                        RecipientAddress = AddressTo
                    Else
                        ' In the last case ParentId is assumed to be an assembly representative
                        ' with at least one row.
                        Dim dr As AssemblyRepresentativeDS.AssemblyRepresentativeRow = AssemblyRepresentativeBO.GetByID(ParentId).AssemblyRepresentative.Item(0)
                        RecipientName = dr.name
                        RecipientAddress = dr.address

                    End If
                End If
            End If

            ' A failed validation stops the loop and returns the result so far; items already
            ' registered stay registered.
            If Not ValidateDocumentName(drMailType, RecipientName, RecipientAddress, item.OwnerName, False) Then Return drResult

            ' Mail type 4 goes to RegisterOrderDocument, 2 to RegisterOutgoingDocument and 5 to
            ' RegisterOtherDocument. Any other value registers nothing for that item.
            Select Case drMailType
                Case 4
                    drResult = RegisterOrderDocument(item.OwnerId, item.OwnerName, item.ModifiedAt, recList.Count)

                Case 2
                    ' A non-empty DocumentId replaces the item's owner id for outgoing records.
                    ' The item's Label is passed as the name, and the caller's likeOld flag is
                    ' used.
                    If Not DocumentId.Equals(Guid.Empty) Then
                        drResult = RegisterOutgoingDocument(DocumentId, RecipientName, RecipientAddress, item.Label, item.ModifiedAt, recList.Count, item.SourceId, likeOld)
                    Else
                        drResult = RegisterOutgoingDocument(item.OwnerId, RecipientName, RecipientAddress, item.Label, item.ModifiedAt, recList.Count, item.SourceId, likeOld)
                    End If

                Case 5
                    drResult = RegisterOtherDocument(item.OwnerId, item.OwnerName, item.ModifiedAt, recList.Count)
            End Select

        Next
        ' Returns only the last ContactRef created; results from earlier items are not kept.
        Return drResult
    End Function

    Private Function MoveSelectedDocumentsToRegistry() As ContactRef
        Dim drMailType As Integer
        Dim drResult As ContactRef = Nothing
        ' In Enterprise mode, moving to the registry needs the Create right.
        ActionBO.GetById(ActionId).Action(0).manproc_id = _procedureId
        Dim ableAction As Boolean = True
        If Common.g_IsEnterprise Then
            ableAction = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
        End If

        If Not ableAction Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel)
            Return drResult
        End If

        Dim recList = GetSelectedRows(ctlArchiveGrid)
        If Not recList.Any() Then
            Alert.Warning(Me, "Нет документов для создания записи в реестре.")
        Else
            ' One confirmation covers the whole batch.
            If Not Alert.YesNo(Me, "Перенести выбранные документы в реестр?") Then Return drResult

            Dim RecipientName As String = String.Empty
            Dim RecipientAddress As String = String.Empty

            For Each item In recList
                ' Unlike CreateRegistryRecords, the recipient here comes only from
                ' GetRecipientData, with no overrides.
                GetRecipientData(item, drMailType, RecipientName, RecipientAddress, True)

                ' A failed validation returns at once; items processed before it are already
                ' registered.
                If Not ValidateDocumentName(drMailType, RecipientName, RecipientAddress, item.OwnerName, False) Then Return drResult

                Select Case drMailType
                    Case 4
                        drResult = RegisterOrderDocument(item.OwnerId, item.OwnerName, item.ModifiedAt, recList.Count)
                    Case 2
                        ' Outgoing records here use the item's OwnerName as the name, and the last
                        ' argument is always True.
                        drResult = RegisterOutgoingDocument(item.OwnerId, RecipientName, RecipientAddress, item.OwnerName, item.ModifiedAt, recList.Count, item.SourceId, True)
                    Case 5
                        drResult = RegisterOtherDocument(item.OwnerId, item.OwnerName, item.ModifiedAt, recList.Count)
                End Select
            Next
        End If
        ' Nothing when there was no selection or no item matched a handled mail type; otherwise
        ' the last ContactRef created.
        Return drResult
    End Function

    Private Function MoveDocumentToRegistry() As ContactRef
        Dim drResult As ContactRef = Nothing
        Dim ableAction As Boolean = True
        If Common.g_IsEnterprise Then
            ableAction = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
        End If

        If Not ableAction Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel)
            Return drResult
        End If
        ' This path checks permission and asks for confirmation, but needs no archive selection;
        ' it uses the current action item.
        If Not Alert.YesNo(Me, "Перенести выбранный документ в реестр?") Then Return drResult

        ' The current item's document is assumed to exist, because row 0 is read without a count
        ' check.
        Dim doc As DocumentDS.DocumentRow = DocumentBO.GetById(ActionState.StateT.CurrentItemT.Id).Document(0)

        Dim val As Integer = 0

        ' A null mail_type becomes 0.
        If Not doc.Ismail_typeNull Then val = CInt(doc.mail_type)
        ' Here any value other than 4 or 5, including 0, is registered as outgoing. Each record
        ' uses an empty owner id, the current time and a count of 1.
        Select Case val
            Case 4
                drResult = RegisterOrderDocument(Guid.Empty, doc.name, DateTime.Now, 1)
            Case 5
                drResult = RegisterOtherDocument(Guid.Empty, doc.name, DateTime.Now, 1)
            Case Else
                ' Outgoing records get an empty recipient name and address, with the document's
                ' own id as the source.
                drResult = RegisterOutgoingDocument(Guid.Empty, "", "", doc.name, DateTime.Now, 1, doc.document_id, True)
        End Select

        Return drResult
    End Function

#End Region
End Class
End Namespace
