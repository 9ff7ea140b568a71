' Drives the action dialog's document tab and its action-detail fields. RefreshDocumentTab picks a
' generator for the current document, merges its parameters into the shared
' _generationContext.paramCache, copies the company rows into InternalData, and adds the spouse
' and deal-sum values before binding the grid. LoadActionDetails fills the fields from ActionData
' and ViewData and arranges the tab pages by whether ItemList has documents. It then calls
' UpdateDeadlineDisplay before ValidateInputs, because validation reads the ReadOnly state that
' the display step sets. SubscribeDocuments hooks OnDocumentsChanged, which reloads the list and
' archive and can run LoadActionDetails again.
Imports Microsoft.Office.Interop
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain

Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Domain.Deals

Imports System.Security
Imports System.Security.Permissions
Imports GARTARO.Interop.ProbiliProxy
Imports GALRIRIX.GARTARO.Data.InternalDS


Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

    ''' <summary>
    ''' Only the document tab is rebuilt; any other selection just sets IsNotDocumentTab. The
    ''' context, the generator and the grid's loading state are reset before any parameters are
    ''' prepared, so nothing from the previous document is reused.
    ''' </summary>
    Private Sub RefreshDocumentTab()
        If tabProps.SelectedTab Is tabDoc Then
            _generationContext.Reinit()
            _generator = Nothing
            ActionState.StateT.Refresh()
            ctlParamGrid.StartLoading()

            If (ActionState.State.CurrentItem IsNot Nothing) Then
                Cursor.Current = Cursors.WaitCursor
                Try
                    ' The Guid id is converted to a long for DocumentChecker and ManagerSignIds,
                    ' which both take the numeric form.
                    Dim currentDocId = ActionState.StateT.CurrentItemT.Id
                    ' For documents that DocumentChecker reports as imported, no generator is
                    ' built: the cache is emptied and the grid, copy and mail boxes are hidden.
                    If DocumentChecker.ImportedDocs(Util.ConvertGuidToLong(currentDocId), CurrentGartaroState) Then
                        cbCopyFile.Visible = False
                        cbMailOut.Visible = False
                        _generationContext.paramCache.Clear()
                        ctlParamGrid.RefreshView()
                        ctlParamGrid.Visible = False
                    Else
                        ctlParamGrid.Visible = True
                        Dim doc = DocumentBO.GetById(currentDocId)
                        ' copy_file comes from the first document row; with no rows the checkbox
                        ' keeps whatever state it had.
                        If doc.Document.Count > 0 Then _
                            cbCopyFile.Checked = doc.Document(0).copy_file
                        _generationContext.paramCache.Clear()
                        ' True only for the four assembly sections listed; only the general
                        ' DocumentGenerator receives this flag, not the three specialised
                        ' generators.
                        Dim use_deal_on_page As Boolean = IIf((CurrentGartaroState.CurrentSection = "AssemblyCreditorSection" OrElse CurrentGartaroState.CurrentSection = "AssemblyCommitteeCreditorSection" OrElse CurrentGartaroState.CurrentSection = "AssemblyWorkerSection" OrElse CurrentGartaroState.CurrentSection = "AssemblyDevelopers"), True, False)
                        ' The financial analysis' documents have their own generators (the procedure's latest analysis).
                        If currentDocId = Settings.FINANALIZ_CODE_2 Then
                            _generator = New FAGeneratorNG(_procedureId, _managerId, _procedureId2, ContextId, Guid.Empty)
                        ElseIf currentDocId = Settings.FICTBANKRUPT Then
                            _generator = New FBGenerator(_procedureId, _managerId, _procedureId2, ContextId, Guid.Empty)
                        ElseIf currentDocId = Settings.VUPLAN Then
                            _generator = New VUGenerator(_procedureId, _managerId, _procedureId2, ContextId, Guid.Empty)
                        Else
                            ' Unlike the specialised generators, this one also takes the document
                            ' id, the action, the archive folder and the deal flag in its
                            ' constructor.
                            _generator = New DocumentGenerator(currentDocId, _procedureId, _managerId, _procedureId2, ContextId, ActionId, ArchiveFolderId, False, use_deal_on_page)
                        End If
                        ' PrepareParameters must run before Params is merged; since the cache was
                        ' cleared just above, it then holds only this document's parameters.
                        _generator.PrepareParameters(currentDocId)
                        _generationContext.paramCache.Merge(_generator.Params)
                        'Получения объект  должника
                        PrimaryPropRow = _generationContext.paramCache.Props.FirstOrDefault(Function(us) us.dataname = "main_company_tag")
                        'Получения объект  кредитора
                        SecondaryPropRow = _generationContext.paramCache.Props.FirstOrDefault(Function(us) us.dataname = "holder_company_tag")
                        'Получения объект  кредитора
                        TertiaryPropRow = _generationContext.paramCache.Props.FirstOrDefault(Function(us) us.dataname = "buyer_company_tag")
                        'Правливаем так как именно в том порядке в котором добавляетм я их хочу видеть отображаемыми
                        If PrimaryPropRow IsNot Nothing Then
                            ' Rows are copied by ItemArray into InternalData.Props, so later edits
                            ' to the cache rows do not reach these copies. SecondaryPropRow is
                            ' also read below to decide whether the manager-signature box is
                            ' shown.
                            InternalData.Props.Rows.Add(PrimaryPropRow.ItemArray)
                        End If
                        If SecondaryPropRow IsNot Nothing Then
                            InternalData.Props.Rows.Add(SecondaryPropRow.ItemArray)
                        End If
                        If TertiaryPropRow IsNot Nothing Then
                            InternalData.Props.Rows.Add(TertiaryPropRow.ItemArray)
                        End If

                        ' добавление параметра Супруг
                        If NeedsSpouseParam() Then
                            ' The spouse row is filled from the first Params row of a fixed
                            ' parameter id, with a fixed caption and value text; a failure is
                            ' logged and the document still loads without it.
                            Try
                                Dim sDS As ParamsDS = ParamBO.GetByParamId(New Guid("{00000333-0000-0000-0000-000000000000}"))
                                _generationContext.paramCache.Props.AddPropsRow(DocumentId, sDS.Params(0).datasource, sDS.Params(0).dataname, "Супруг", sDS.Params(0).type, "Выбрать…", sDS.Params(0).param_id, True, True)
                            Catch ex As Exception
                                _log.Error("Ошибка при добавлении параметра супруга в список параметров", ex)
                            End Try
                        End If

                        ' The deal sum is set only when DealJson is not blank and the cache has a
                        ' deal_sum row.
                        If Not String.IsNullOrWhiteSpace(DealJson) Then
                            Dim dealSumProp = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_sum")
                            If dealSumProp IsNot Nothing Then
                                Dim deal = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Сделки)(DealJson)
                                ' The point is swapped for a comma before parsing, and the sum is
                                ' read with the comma as its decimal separator: "1500.50" becomes
                                ' "1500,50", which parses as 1500.5 whatever the current culture.
                                deal.Договор.Сумма = deal.Договор.Сумма?.Replace(".", ",")
                                ' An empty sum, or one TryParse rejects, leaves the deal_sum value
                                ' as the generator prepared it.
                                If Not String.IsNullOrEmpty(deal.Договор.Сумма) Then
                                    Dim sumText As String = deal.Договор.Сумма
                                    Dim parsedSum As Double = 0
                                    ' Parsed with ru-RU and Float plus AllowThousands, then shown
                                    ' through StringUtils.FormatCurrency.
                                    If Double.TryParse(sumText, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.GetCultureInfo("ru-RU"), parsedSum) Then
                                        dealSumProp.value = StringUtils.FormatCurrency(parsedSum)
                                    End If
                                End If
                            End If
                        End If

                        ' The grid binds the DefaultView, so only rows with visible=True appear,
                        ' ordered by datasource and then dataname.
                        _generationContext.paramCache.Props.DefaultView.RowFilter = "visible=True"
                        _generationContext.paramCache.Props.DefaultView.Sort = "datasource,dataname"
                        ctlParamGrid.DataLoad(ParamGridSettings, Controller, _generationContext.paramCache.Props.DefaultView, False)
                        ctlParamGrid.EndLoading()
                        ctlParamGrid.RefreshView()
                        ' The grid and copy box appear only when at least one parameter row
                        ' exists.
                        Dim show = (_generationContext.paramCache.Props.Count > 0 AndAlso
                               (ActionState.State.CurrentItem IsNot Nothing OrElse ActionState.StateT.CurrentItemT.DocType <> DBCommon.DocumentType.Portrait))
                        ctlParamGrid.Visible = show
                        cbCopyFile.Visible = show
                        ' The mail box is shown whenever parameters were prepared, even when the
                        ' grid is hidden.
                        cbMailOut.Visible = True

                    End If

                    ' On the imported-document path SecondaryPropRow is not reassigned, so there
                    ' it holds whatever an earlier refresh set.
                    If ManagerSignIds.Contains(Util.ConvertGuidToLong(currentDocId)) OrElse SecondaryPropRow IsNot Nothing Then
                        Dim managerData As ManagerDS = ManagerBO.GetById(_managerId)

                        ' Manager(0) is read directly, so a manager row for _managerId is
                        ' expected; the box is checked and enabled only when that row has a
                        ' signature image.
                        If Not managerData.Manager(0).Issign_imageNull Then
                            cbAddManagerSign.Checked = True
                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = True
                        Else
                            cbAddManagerSign.Checked = False
                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = False
                        End If
                    Else
                        cbAddManagerSign.Checked = False
                        cbAddManagerSign.Visible = False
                    End If

                Catch notFoundEx As FileNotFoundGenerationException
                    btnOpen.Enabled = False
                    _log.Error(notFoundEx.ToString)
                Catch ex As ApplicationException
                    btnOpen.Enabled = False
                    _log.Error(ex.ToString)
                    Alert.Warning(Me, ex.Message)
                Finally
                    Cursor.Current = Cursors.Default
                End Try
            Else
                ' With no current document there is nothing to parameterise, so the grid and copy
                ' box are hidden.
                ctlParamGrid.Visible = False
                cbCopyFile.Visible = False
            End If
            IsNotDocumentTab = False
        Else
            IsNotDocumentTab = True
        End If

    End Sub

    ''' <summary>
    ''' True only when bankrupt_married is present and spouse_fio is absent; as the cache is cleared
    ''' on each refresh, the spouse row is added at most once per refresh.
    ''' </summary>
    Private Function NeedsSpouseParam() As Boolean Handles mnuSortPopup.Popup
        If (_generationContext.paramCache.Props.FirstOrDefault(Function(pr) pr.dataname = "bankrupt_married") IsNot Nothing AndAlso
            _generationContext.paramCache.Props.FirstOrDefault(Function(pr) pr.dataname = "spouse_fio") Is Nothing) Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Обновить список архива документов
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadArchive()
        ' The archive is loaded for the current procedure and action, bound to the grid, and then
        ' the toolbar is updated to match.
        ArchiveData = DocumentArchiveBO.GetListByKeys(_procedureId, ActionId)

        ctlArchiveGrid.DataSource = ArchiveData.DocumentArchive

        UpdateToolBarState()
    End Sub

    ''' <summary>
    ''' Обновить визуальное представления мероприятия
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadActionDetails()
        Dim ActionRow As ActionDS.ActionRow
        Dim isSphereChooseEnabled As Boolean = True
        ' Edit permission is checked only in enterprise mode; otherwise every editable control
        ' stays enabled.
        If Common.g_IsEnterprise Then
            isSphereChooseEnabled = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
        End If

        ' With a font taller than 14 px the description label moves below txtDeadline, and the
        ' done-date box shifts 20 px right and narrows by 20 px.
        If Me.lblDeadlineDescription.Font.Height > 14 Then
            Me.lblDeadlineDescription.Location = New System.Drawing.Point(Me.lblDeadlineDescription.Location.X, Me.txtDeadline.Location.Y + Me.txtDeadline.Height + 1)
            With Me.txtDate_Done
                .Width = Me.txtDate_Done.Width - 20
                Me.txtDate_Done.Location = New Point(Me.txtDate_Done.Location.X + 20, Me.txtDate_Done.Location.Y)
            End With
        End If
        ' The width leaves equal margins on both sides: a 400 px panel with the label at X=10
        ' gives a 380 px label.
        Me.lblDeadlineDescription.Size = New System.Drawing.Size((Me.Panel20.Width - (Me.lblDeadlineDescription.Location.X * 2)), Me.lblDeadlineDescription.Height)
        ' ActionData and ViewData are expected to hold at least one row; manproc_id is overwritten
        ' with the current procedure id.
        ActionRow = ActionData.Action(0)
        ActionRow.manproc_id = _procedureId

        CurrentAction = ViewData.ViewMngProcAction(0)

        txtName.Text = StringDBValue(ActionRow, "name", DBTypeEnum.StringType)
        chkDone.Checked = BoolDBValue(CurrentAction, "a_done")
        chkDone.Enabled = isSphereChooseEnabled
        chkHided.Checked = BoolDBValue(CurrentAction, "a_is_hided")
        chkHided.Enabled = isSphereChooseEnabled
        ' Priority 999 marks a system action: its done, deadline and hidden controls are hidden
        ' here, and its report and recommendation tabs are removed below.
        Dim systemAction = ActionRow.priority = 999

        Label4.Visible = Not systemAction
        chkDone.Visible = Not systemAction
        Label5.Visible = Not systemAction
        txtDeadline.Visible = Not systemAction
        lnkDeadlineMod.Visible = Not systemAction
        lblHided.Visible = Not systemAction
        chkHided.Visible = Not systemAction

        txtDescription.Text = StringDBValue(ActionRow, "description", DBTypeEnum.StringType)
        ' InitialDone and InitialHidden keep the loaded state for comparison with later edits.
        InitialDone = chkDone.Checked
        InitialHidden = chkHided.Checked
        txtRecomendation.Text = StringDBValue(ActionRow, "recommendations", DBTypeEnum.StringType)

        txtDate_Done.Text = StringDBValue(CurrentAction, "a_done_date", DBTypeEnum.DateType)
        txtDate_Done.Enabled = isSphereChooseEnabled

        dpDate_Done.Enabled = isSphereChooseEnabled

        Me.Text = "Мероприятие — " + txtName.Text

        chkDoneClone.Enabled = isSphereChooseEnabled
        ' The report can be edited only while the action is marked done.
        txtActionReport.ReadOnly = Not chkDone.Checked
        txtActionReport.Enabled = isSphereChooseEnabled
        txtActionReport.Text = OMGenerator.GetActionReport(chkDone.Checked, _procedureId, ActionId)
        ' The deadline starts empty with the description "not defined"; GetActionDeadline replaces
        ' them only when the procedure cache has a row.
        DeadlineEdited = False
        txtDeadline.Text = ""
        Me.lblDeadlineDescription.Text = "Не определена"

        With ProcedureCache.ManagerProcedure
            If .Count > 0 Then
                txtDeadline.Text = ViewMngProcActionBO.GetActionDeadline(CurrentAction, .Item(0), lblDeadlineDescription.Text)
            End If
        End With

        btnOpen.Enabled = ItemList.Count > 0

        RefreshActionList()
        SubscribeDocuments()
        If ItemList.Count > 0 Then
            ' A missing Parent means the document tab is absent. Report and recommendation are
            ' removed and re-added so that the order becomes document, other tabs, archive,
            ' report, recommendation.
            If tabDoc.Parent Is Nothing Then
                tabProps.TabPages.Remove(tabReport)
                tabProps.TabPages.Remove(tabRecommendation)
                tabProps.TabPages.Insert(0, tabDoc)
                tabProps.TabPages.Add(tabArchive)
                tabProps.TabPages.Add(tabReport)
                tabProps.TabPages.Add(tabRecommendation)
            End If
        Else
            If tabDoc.Parent IsNot Nothing Then
                tabProps.TabPages.Remove(tabDoc)
                tabProps.TabPages.Remove(tabArchive)
            End If
        End If
        ' This runs after the document-tab block, so a system action loses these two tabs even if
        ' they were just re-added.
        If systemAction = True Then
            tabProps.TabPages.Remove(tabReport)
            tabProps.TabPages.Remove(tabRecommendation)
        End If
        ' DeadlineModified must be set from the row before UpdateDeadlineDisplay, which reads it
        ' for cases 0 and 1.
        DeadlineModified = CurrentAction.a_deadline_modified

        'Deadline
        UpdateDeadlineDisplay()

        ' Runs last, after UpdateDeadlineDisplay has set txtDeadline.ReadOnly, which validation
        ' depends on.
        ValidateInputs()
    End Sub

    ''' <summary>
    ''' Обновляет доступность элементов редактирования согласно текущим значениям
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateInputs()

        ' A finished action cannot have its deadline changed.
        txtDeadline.Enabled = Not chkDone.Checked
        lnkDeadlineMod.Enabled = Not chkDone.Checked
        Dim validator As New ValidationContext(tipValidation)
        validator.ValidateDate(txtDate_Done)
        ' A read-only deadline is always valid. Otherwise it must be a valid date, and it is also
        ' required unless a_deadline is 2. btnOk is enabled only if every check passes.
        If txtDeadline.ReadOnly Then
            validator.MarkValid(txtDeadline)
        Else
            If CurrentAction.a_deadline <> 2 Then validator.ValidateRequired(txtDeadline)
            validator.ValidateDate(txtDeadline)
        End If

        btnOk.Enabled = validator.Validated

    End Sub

    ''' <summary>
    ''' Обновление элементов управления диалога установки срока выполнения мероприятия.
    ''' Режим может устанавливаться программно при вызове обновления представления.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateDeadlineDisplay() Handles ctlArchiveGrid.CurrentCellChanged
        ' Values other than 0, 1 and 2 skip the Select and only update the date picker's
        ' visibility and the read-only state.
        Dim deadline_type As Integer = CurrentAction.a_deadline
        Select Case deadline_type
            Case 0 'ActionMod.Default
                ' When modified, the link offers a return to the default and sits right of the
                ' date picker; otherwise it reads "Изменить", sits right of the text box, and the
                ' text is cleared.
                If (DeadlineModified = True) Then
                    lnkDeadlineMod.Text = "По умолчанию (не определена)"
                    lnkDeadlineMod.Location = New System.Drawing.Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New System.Drawing.Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = ""
                End If
            Case 1 'ActionMod.Manual
                Dim deadlineAutoDesc As String = String.Empty
                Dim deadlineAutoDate As String = String.Empty

                With ProcedureCache.ManagerProcedure
                    If .Count > 0 Then
                        ' Both values stay empty when the procedure cache has no row, so the link
                        ' would read "По умолчанию ()"; with a description "X" it reads "По
                        ' умолчанию (X)".
                        deadlineAutoDate = ViewMngProcActionBO.GetActionDeadline(CurrentAction, .Item(0), deadlineAutoDesc)
                        deadlineAutoDesc = ViewMngProcActionBO.GetDeadlineAuto(CurrentAction, .Item(0))


                    End If
                End With

                If (DeadlineModified = True) Then
                    lnkDeadlineMod.Text = "По умолчанию (" + deadlineAutoDesc + ")"
                    lnkDeadlineMod.Location = New System.Drawing.Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                    ' DeadlineCleared keeps a modified deadline empty instead of filling in the
                    ' automatic date.
                    If DeadlineCleared = True Then
                        txtDeadline.Text = ""
                    Else
                        txtDeadline.Text = deadlineAutoDate
                    End If

                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New System.Drawing.Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = deadlineAutoDesc
                End If

            ' A description-only deadline forces DeadlineModified, so the picker shows and the
            ' text is editable; the description comes from a_deadline_desc and the link is hidden.
            Case 2 'ActionMod.SetDescription
                DeadlineModified = True
                Me.lblDeadlineDescription.Text = CurrentAction.a_deadline_desc
                lnkDeadlineMod.Visible = False
        End Select

        dpDeadline.Visible = DeadlineModified
        txtDeadline.ReadOnly = Not DeadlineModified

    End Sub

    Private Sub RefreshActionList() Handles ctlArchiveGrid.DoubleClick, ctlParamGrid.DoubleClick
        ' Reloads ActionState from ItemList, passing 0.
        ActionState.Refresh(ItemList, 0)
    End Sub

    Private Sub OnDocumentsChanged()
        ' With documents, the list, state and archive are reloaded, and LoadActionDetails runs
        ' only when the document tab is absent. That call rebuilds the tabs and subscribes again.
        LoadDocumentList()

        If ItemList.Count > 0 Then
            RefreshActionList()
            LoadArchive()

            If tabProps.TabPages.IndexOf(tabDoc) = -1 Then
                LoadActionDetails()
            End If
        Else
            tabProps.TabPages.Remove(tabDoc)
            tabProps.TabPages.Remove(tabArchive)
        End If
    End Sub

    ''' <summary>
    ''' Метод подписывается на изменения коллекции документов,
    ''' а также сам проверяет факт жизни листа с документами.
    ''' Поскольку есть возможность закрыть вкладку документов
    ''' НЕ делая при этом reinit, одного подписывания на изменения
    ''' документов НЕ достаточно, необходимо проверять что лист
    ''' документов жив, а значит его действительно можно обновлять
    ''' </summary>
    ''' <remarks></remarks>
    Private Overloads Sub SubscribeDocuments()
        ' Remove before Add keeps a single handler registered, however many times
        ' LoadActionDetails calls this.
        DocumentsList.Subscribe(_procedureId2, ActionId, ShowAll)
        RemoveHandler DocumentChanges.DocumentsChangeEvent, AddressOf OnDocumentsChanged
        AddHandler DocumentChanges.DocumentsChangeEvent, AddressOf OnDocumentsChanged
    End Sub

    ''' <summary>
    ''' Each entry is cast to PropsDataTable, and the same dictionary is applied to every table.
    ''' Rows whose dataname is not a key keep their values.
    ''' </summary>
    Private Sub ApplyValuesToProps(valueForChange As Dictionary(Of String, String), changedBuyersProp As ArrayList)
        For Each dependancy As PropsDataTable In changedBuyersProp
            For Each itemDependancy As PropsRow In dependancy.Rows
                If valueForChange.ContainsKey(itemDependancy.dataname) Then
                    itemDependancy.value = valueForChange.Item(itemDependancy.dataname)
                End If
            Next
        Next
    End Sub

    Private Sub ApplyValuesToPropSets(valueForChange As List(Of Dictionary(Of String, String)), changedBuyersProps As ArrayList)
        ' Dictionaries and tables are paired by index, so changedBuyersProps needs at least as
        ' many entries as valueForChange. With 2 dictionaries and 3 tables, the third table is
        ' left untouched.
        For i As Integer = 0 To valueForChange.Count - 1
            Dim valueToChange As Dictionary(Of String, String) = valueForChange.Item(i)
            Dim changedBuyersProp = CType(changedBuyersProps(i), PropsDataTable)
            For Each itemDependancy As PropsRow In changedBuyersProp.Rows
                If valueToChange.ContainsKey(itemDependancy.dataname) Then
                    itemDependancy.value = valueToChange.Item(itemDependancy.dataname)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
