' Builds, fills and saves the manager procedure dialog. The constructors resolve the manager,
' procedure and debtor ids and choose creating or editing mode. The Load handler wires the measure
' list and subsidiary tab and loads an existing record, and SaveProcedure writes the result back.
' Several tabs are embedded browsers that exchange their content as JSON through getContentFromTab
' and setContentForTab scripts, and PrepareMoveTabs uses this to rewrite them when a procedure is
' transferred into a new one. Flags computed on load from the procedure type and its parent type
' decide which tabs are removed and what is copied on save. SaveProcedure creates or updates the
' row inside one transaction, then does the folder, account, copy and fee accrual work after the
' commit.
#Region " Imports "

Imports System.IO
Imports GARTARO.UserPermission.PermissionChecker
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.UserPermission
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.FA
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports Newtonsoft.Json

#End Region ' Imports

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm

#Region "ManagerProcedureDuplicator"

    ''' <summary>
    ''' Loads the stored record by its id and takes the manager, procedure, debtor and record ids
    ''' from its row 0, so the id must match an existing record. Mode becomes Creating when the
    ''' procedure or debtor id is empty and Editing otherwise. In enterprise mode the project group
    ''' is looked up by the same record id.
    ''' </summary>
    Public Sub New(ByVal manproc_id As Guid)
        Me.New()

        Dim manprocDs = ManagerProcedureBO.GetByManProcId(manproc_id)
        _managerId = manprocDs.ManagerProcedure(0).manager_id
        _procedureId = manprocDs.ManagerProcedure(0).procedure_id
        _deptorId2 = manprocDs.ManagerProcedure(0).deptor_id
        _manProcId = manprocDs.ManagerProcedure(0).manproc_id

        If (_procedureId = Guid.Empty OrElse _deptorId2 = Guid.Empty) Then
            _formMode = DialogType.Creating
        Else
            _formMode = DialogType.Editing
        End If

        ' MRO for procedure.
        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Builds the form from the three ids and resolves the record id from them. In enterprise mode
    ''' an empty resolved id falls back to the default project group instead of a lookup by id.
    ''' </summary>
    Public Sub New(ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid)
        Me.New()

        _managerId = manager_id
        _procedureId = procedure_id
        _deptorId2 = deptor_id

        _manProcId = ManagerProcedureBO.GetManProcID(_managerId, _procedureId, _deptorId2, Nothing)

        ' Same rule as the single-id constructor: an empty procedure or debtor id means a new
        ' procedure is being created.
        If (_procedureId = Guid.Empty OrElse _deptorId2 = Guid.Empty) Then
            _formMode = DialogType.Creating
        Else
            _formMode = DialogType.Editing
        End If

        ' MRO for procedure.
        If Common.g_IsEnterprise Then
            If _manProcId <> Guid.Empty Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
            Else
                _projectGroup = ProjectGroupController.Instance.GetDefaultProjectGroup()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Конструктор для установки начальной закладки.
    ''' </summary>
    ''' <param name="manproc_id"></param>
    ''' <remarks>
    ''' Закладка выбирается на форме открытой по двойному клику на элементе дерева.
    ''' </remarks>
    Public Sub New(ByVal manproc_id As Guid, ByVal tabName As String)
        Me.New(manproc_id)
        ' Every tab is disabled first, then only the named one is enabled and selected. A name not
        ' listed here leaves all tabs disabled and the selection unchanged. An empty or null name
        ' skips all of this and leaves every tab enabled.
        If Not String.IsNullOrEmpty(tabName) Then
            For Each t As TabPage In tabProps.TabPages
                t.Enabled = False
            Next
            Select Case tabName
                Case "MainTab"
                    tabPropsGeneral.Enabled = True
                    tabProps.SelectedTab = tabPropsGeneral
                Case "ManagerTeamTab"
                    tabTeam.Enabled = True
                    tabProps.SelectedTab = tabTeam
                Case "AppealsTab"
                    tabAbuse.Enabled = True
                    tabProps.SelectedTab = tabAbuse
                ' AdditionalTab and OtherTab both open the same tab page.
                Case "AdditionalTab"
                    tabOther.Enabled = True
                    tabProps.SelectedTab = tabOther
                Case "MeasureTab"
                    tabMeasure.Enabled = True
                    tabProps.SelectedTab = tabMeasure
                Case "OtherTab"
                    tabOther.Enabled = True
                    tabProps.SelectedTab = tabOther
                Case "MemoTab"
                    tabMemo.Enabled = True
                    tabProps.SelectedTab = tabMemo
                Case "PublishInfo"
                    tabPublishInfo.Enabled = True
                    tabProps.SelectedTab = tabPublishInfo
            End Select
        End If
    End Sub

    Public Sub New(ByVal manproc_id As Guid, ByVal tabName As String, ByVal focused As String)
        Me.New(manproc_id, tabName)
        ' Searches all nested controls for the given name and focuses it as a TextBox. If nothing
        ' is found, the cast gives Nothing and Focus throws; if the control is not a TextBox, the
        ' cast throws. Either way the error is only logged and the form still opens.
        Try
            Dim textTocus As TextBox = CType(Me.Controls.Find(focused, True).FirstOrDefault(), TextBox)
            textTocus.Focus()
        Catch ex As Exception
            _log.ErrorFormat("Не удалось выбрать поле: {0}", focused)
        End Try
    End Sub



    ''' <summary>
    ''' Runs on form load. The measure list events are routed to the form's measure handlers, and a
    ''' clone is opened with the same handler as an edit.
    ''' </summary>
    Private Sub InitializeProcedureForm(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Обработчики событий от списка мероприятий.
        AddHandler MeasureList.NewMeasureEvent, AddressOf AddMeasure
        AddHandler MeasureList.EditMeasureEvent, AddressOf EditMeasure
        AddHandler MeasureList.DeleteMeasureEvent, AddressOf DeleteMeasure
        AddHandler MeasureList.CloneMeasureEvent, AddressOf EditMeasure

        AddHandler MeasureList.OpenMailOutPropsEvent, AddressOf AddLinkedMeasure

        AddHandler MeasureList.OpenNewMailInFormEvent, AddressOf AddMeasureOfType

        AddHandler MeasureList.OpenMailInPropsEvent, AddressOf EditMeasureOfType

        'Получаем e-mail  из реестра
        lnkSendEmail.Text = Settings.Instance.InfoEmail

        ' For an existing procedure, each tab flag is set from the procedure type id or, when the
        ' row has a parent, from the parent type. For example, a Temp procedure sets
        ' _isGeneralTabLoaded, and so does any procedure whose parent is InitProtection. The flags
        ' must be set before LoadExistingProcedure below, which removes the subsidiary tab when
        ' none of the general, publish, team and appeals flags is set. In Creating mode the flags
        ' keep their previous values.
        If Not _formMode = DialogType.Creating Then
            Dim mp_cntrl As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            _isGeneralTabLoaded = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Temp) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.InitProtection) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.InitProtection))
            ' внешнее управление
            _isPublishTabLoaded = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExtControl) OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Removal) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Removal))
            _hasRdPlan = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy))
            ' The team flag matches ConcourseComplete on the procedure itself or Concourse on the
            ' parent. The appeals flag matches Inexistent on the procedure itself or Control on
            ' the parent.
            _isTeamTabLoaded = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ConcourseComplete) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Concourse))
            _isAppealsLoaded = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Inexistent) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Control))
            _isMeasuresLoaded = _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Restructure) OrElse (Not mp_cntrl.Isp_parent_idNull AndAlso mp_cntrl.p_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Restructure))
        End If

        Me.UpdateOtherInfoLabel()

        Select Case _formMode
            Case DialogType.Editing
                LoadExistingProcedure()
        End Select

        ' -- MRO -- 
        If Not Common.g_IsEnterprise Then
            lblProjectGroupTitleLabel.Visible = False
            lblProjectGroupTitle.Visible = False
            btnChangerProcedureProjectGroup.Visible = False
            lblAdvert1.Visible = True
            lblAdvert2.Visible = True
            lblAdvert3.Visible = True
            lnkAboutEnterprise.Visible = True
            lnkSendEmail.Visible = True
        Else
            lblProjectGroupTitleLabel.Visible = True
            lblProjectGroupTitle.Visible = True
            btnChangerProcedureProjectGroup.Visible = True
            lblAdvert1.Visible = False
            lblAdvert2.Visible = False
            lblAdvert3.Visible = False
            lnkAboutEnterprise.Visible = False
            lnkSendEmail.Visible = False
        End If
        ' -- MRO -- 

        Using g = Me.CreateGraphics
            ' The scale factor is the screen DPI divided by 96, and it is changed only above 96.
            ' For example, 144 DPI gives 1.5, so AutoScaleDimensions becomes 144 by 144 and a tab
            ' item size of 100 by 24 becomes 150 by 36. At 96 DPI or less, _progressPercent keeps
            ' the value it already had.
            Dim dpi = CInt(g.DpiX)
            If dpi > 96 Then
                _progressPercent = dpi / 96.0
            End If
        End Using

        Me.AutoScaleDimensions = New SizeF(CSng(_progressPercent * 96), CSng(_progressPercent * 96))
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi

        ' Общий коэффициент для высоты шрифта вкладок из-за проблем с вертикальной центровкой букв
        Dim hCoeff = CSng(tabProps.ItemSize.Height * _progressPercent)
        Dim wCoeff = CSng(tabProps.ItemSize.Width * _progressPercent)
        tabProps.ItemSize = New Size(CInt(wCoeff), CInt(hCoeff))

        ' Initializes measures list.
        MeasureList.Init(_appealsBindingSource)

        ' The subsidiary tab works on the shared database connection and the current record id.
        ' Its ContentUpdated event reloads the subsidiary flag, and its opening event runs
        ' ValidateDeclarationDate.
        Dim m_rdpActions As New SubsidiaryBridge()
        SubsidiaryTab.Init(DB.g_Connection, _manProcId, m_rdpActions)
        AddHandler SubsidiaryTab.ContentUpdated, AddressOf LoadSubsidiaryFlag
        AddHandler SubsidiaryTab.SubsidiaryFormOpenning, AddressOf ValidateDeclarationDate

        ' -- MRO -- 
        If (Common.g_IsEnterprise And Not IsNothing(_projectGroup)) Then
            lblProjectGroupTitle.Text = _projectGroup.Title
        Else
            ' Used outside enterprise mode and whenever no project group was resolved in the
            ' constructor.
            lblProjectGroupTitle.Text = "Неизвестно"
        End If
        ' -- MRO -- 

        Call InitializeScripting()

        ' Устанавливаем _isDateFixed если не указано
        If _managerProcedureData.ManagerProcedure(0).IsmanagerfeeNull Then
            ' Reads row 0 of _managerProcedureData, which LoadExistingProcedure fills in editing
            ' mode. _isDateFixed is forced True when the stored fee is null or zero and is
            ' otherwise left as it was. SaveProcedure clears it again if the fee is still zero on
            ' save.
            _isDateFixed = True
        Else
            If _managerProcedureData.ManagerProcedure(0).managerfee = 0 Then
                _isDateFixed = True
            End If
        End If
        ' Устанавливаем _extensionDate если не указано
        If _managerProcedureData.ManagerProcedure(0).Isprocedure_continueNull Then
            ' A missing continuation date is kept as the default DateTime, which SaveProcedure
            ' compares against the saved continuation date to detect a change.
            _extensionDate = New DateTime
        Else
            _extensionDate = _managerProcedureData.ManagerProcedure(0).procedure_continue
        End If

        ' Выключаем кнопку сохранения до корректировки данных.
        btnOk.Enabled = IsValidationPassed()

    End Sub

    ''' <summary>
    ''' Replaces the loaded dataset with a fresh row that carries over only project_group_id, then
    ''' rewrites the tabs for the transfer. Every other value of the old row is dropped from the
    ''' form's dataset.
    ''' </summary>
    Private Sub ResetProcedureForMove(currentMoveData As ManProcMoveProcedure)
        ' Сохрание тип деятельности для новой процедуры.
        Dim m_bind = Me._managerProcedureData.ManagerProcedure(0)
        Dim procedure_type_id As Guid = m_bind.project_group_id

        Me._managerProcedureData = New ManagerProcedureDS
        Dim newManagerProcedure = ManagerProcedureBO.NewManagerProcedureRow(
            Me._managerProcedureData)
        Me._managerProcedureData.ManagerProcedure.AddManagerProcedureRow(newManagerProcedure)
        newManagerProcedure.project_group_id = procedure_type_id

        PrepareMoveTabs(currentMoveData)

        ' Ставим первую вкладку на форме
        Me.tabProps.SelectedIndex = 0

        Me._projectGroupId = Me._managerId
    End Sub


    Private Sub PrepareMoveTabs(currentMoveData As ManProcMoveProcedure)

        ' In Merge mode without the measures flag, the collected measures are cleared.
        If Me._formMode = DialogType.Merge AndAlso Not Me._isMeasuresLoaded Then
            Me._measures = New List(Of MeasureInfo)
        End If
        ' Здесь заполняем текст в шаблоне
        Dim procedureDs = ProcedureBO.GetById(Me._currentProcedureRow.procedure_id, Nothing)
        Dim manager = ManagerBO.GetById(Me._managerId)
        Dim debitor = DeptorBO.GetById(Me._deptorId2)

        Dim manager_row As ManagerDS.ManagerRow = manager.Manager(0)

        Me.Text = "Перевод процедуры"

        Try
            ' Each browser tab is rewritten with the same round trip: its content is read as JSON
            ' through getContentFromTab, deserialized, changed and written back through
            ' setContentForTab. The three blocks fail independently, so an error is only logged
            ' and the next tab is still processed.
            Dim bookmarks As String = CStr(BrowserExtension.InvokeScript(Me.wbMainInfo, "return window.getContentFromTab();"))
            Me._generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(bookmarks)

            'Ставим дату введения в РТ процедуры в РД в качестве даты начала процедуры
            Me._generalTab.BeginFoundation = currentMoveData.BeginFoundation
            Me._generalTab.ManagerAssingFoundation = currentMoveData.ManagerAssingFoundation

            'Ставим дату окончания процедуры из вкладки "Процедура РД"
            Me._generalTab.FinishDate = currentMoveData.FinishDate

            Me._generalTab.CourtMeetingDate = currentMoveData.CourtMeetingDate
            Me._generalTab.CourtMeetingTime = currentMoveData.CourtMeetingTime

            'Передаем вид процедуры.
            Me._generalTab.ProcedureType = currentMoveData.NewProcedureType

            ' The continuation date is cleared so the new procedure starts without one.
            Me._generalTab.ContinueDate = String.Empty

            BrowserExtension.InvokeVoidScript(Me.wbMainInfo, "window.setContentForTab", JsonConvert.SerializeObject(Me._generalTab))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try

        Try
            Dim bookmarks As String = CStr(BrowserExtension.InvokeScript(Me.wbPublishInfo, "return window.getContentFromTab();"))
            Dim publicData As ManProcPublishInfoTab = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(bookmarks)

            ' Publication numbers and dates are blanked so the new procedure starts with no
            ' publication details.
            publicData.FedresursMessageNumber = String.Empty
            publicData.FedresursPublishDate = String.Empty
            publicData.NewsPaperMessageNumber = String.Empty
            publicData.NewsPaperNumber = String.Empty
            publicData.NewsPaperPublishDate = String.Empty

            BrowserExtension.InvokeVoidScript(Me.wbPublishInfo, "window.setContentForTab", JsonConvert.SerializeObject(publicData))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при заполнении данных на вкладке 'Сведения о публикации': {0}", ex)
        End Try

        Try
            Dim bookmarks As String = CStr(BrowserExtension.InvokeScript(Me.wbAdditionalInfo, "return window.getContentFromTab();"))
            Me._additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(bookmarks)

            'Заполняем дату вознаграждения
            Dim managerFeeDate = String.Empty

            ' The fee date is the first non-empty value of: the manager appointment resolution
            ' date, its document date, the beginning resolution date, then the beginning document
            ' date. For example, with no appointment resolution date but an appointment document
            ' date, the document date is used; with all four empty, the fee date is cleared. This
            ' reads _generalTab, so it depends on the first block having set it.
            If Not String.IsNullOrEmpty(Me._generalTab.ManagerAssingFoundation.ResoluteDate) Then
                managerFeeDate = Me._generalTab.ManagerAssingFoundation.ResoluteDate
            ElseIf Not String.IsNullOrEmpty(Me._generalTab.ManagerAssingFoundation.DocDate) Then
                managerFeeDate = Me._generalTab.ManagerAssingFoundation.DocDate
            ElseIf Not String.IsNullOrEmpty(Me._generalTab.BeginFoundation.ResoluteDate) Then
                managerFeeDate = Me._generalTab.BeginFoundation.ResoluteDate
            ElseIf Not String.IsNullOrEmpty(Me._generalTab.BeginFoundation.DocDate) Then
                managerFeeDate = Me._generalTab.BeginFoundation.DocDate
            End If

            Me._additionalTab.ManagerFeeDate = managerFeeDate

            'Обновляем размер вознаграждения
            If currentMoveData.NewProcedureType.Title.ToLower = "внешнее управление" Then
                Me._additionalTab.ManagerFee = "45000"
            ElseIf currentMoveData.NewProcedureType.Title.ToLower = "конкурсное производство" Then
                Me._additionalTab.ManagerFee = "30000"
            ElseIf currentMoveData.NewProcedureType.Title.ToLower = "отсутствующий должник" Then
                Me._additionalTab.ManagerFee = "10000"
            End If

            Me._additionalTab.NewsPaperPublishDate = String.Empty
            Me._additionalTab.CreditorRegistryCloseDate = String.Empty

            BrowserExtension.InvokeVoidScript(Me.wbAdditionalInfo, "window.setContentForTab", JsonConvert.SerializeObject(Me._additionalTab))
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при заполнении данных на вкладке 'Дополнительная информация': {0}", ex)
        End Try

        ' After the rewrite the dirty flags are cleared, the move, close and package buttons are
        ' hidden, and the team and representative tabs are removed. The subsidiary tab is removed
        ' under the same four-flag rule as in LoadExistingProcedure.
        btnMove.Visible = False
        btnClose.Visible = False
        btnPackageRequests.Visible = False
        _isDirtyTeam = False
        _isDirtyGeneral = False
        _selectedIds.Add(procedureDs.Procedure(0).procedure_id)

        tabProps.TabPages.Remove(tabTeam)
        tabProps.TabPages.Remove(tabPropsRep)
        If Not _isGeneralTabLoaded AndAlso Not _isPublishTabLoaded AndAlso Not _isAppealsLoaded AndAlso Not _isTeamTabLoaded Then
            tabProps.TabPages.Remove(tabSubsidiary)
        End If

        tabProps.SelectedTab = tabPropsGeneral
    End Sub

    ''' <summary>
    ''' Prepares the form for a new procedure. It sets the title, loads representatives for the
    ''' current record id, hides the move, close and package buttons that LoadExistingProcedure
    ''' shows, and removes the team, representative and subsidiary tabs.
    ''' </summary>
    Private Sub ShowNewProcedure()
        Dim proceduresDs = ProcedureBO.GetAll()
        Dim managerDs = ManagerBO.GetById(Me._managerId)
        If managerDs.Manager.Rows.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = managerDs.Manager(0)

        End If

        Me.Text = String.Format("Новая процедура по {0}", "предприятию")

        listRepr.Init(Me._manProcId)

        Me.btnMove.Visible = False
        Me.btnClose.Visible = False
        Me.btnPackageRequests.Visible = False

        Me.tabProps.TabPages.Remove(tabTeam)

        Me.tabProps.TabPages.Remove(tabPropsRep)
        Me.tabProps.TabPages.Remove(tabSubsidiary)

        Me.tabProps.SelectedTab = tabPropsGeneral


    End Sub

    Private Sub LoadExistingProcedure()
        Me.btnMove.Visible = True
        Me.btnClose.Visible = True
        ' The package button is shown only for procedures that DBCommon.ProcedureWithPacketRequest
        ' accepts.
        Me.btnPackageRequests.Visible = DBCommon.ProcedureWithPacketRequest(Me.ProcedureId)

        '' Заполняем данные по текущей процедуре.
        Me._managerProcedureData = ManagerProcedureBO.GetById(Me._managerId, Me._procedureId, Me._deptorId2)
        If Me._managerProcedureData.ManagerProcedure.Count = 0 Then
            Return
        End If

        Me._currentProcedureRow = Me._managerProcedureData.ManagerProcedure(0)

        ' The title is built from the d_name and p_shortname columns, each read as a required
        ' string.
        Me.Text = "Свойства процедуры — " & _
            DBCommon.StringDBValue(Me._currentProcedureRow, "d_name", DBCommon.DBTypeEnum.RequiredString) & _
            ", " & _
            DBCommon.StringDBValue(Me._currentProcedureRow, "p_shortname", DBCommon.DBTypeEnum.RequiredString)

        ' The close button toggles: a closed procedure offers to reopen it, and an open one offers
        ' to close it.
        Me.btnClose.Text = CStr(IIf(Me._currentProcedureRow.closed, "Вернуть", "Закрыть"))

        Me.txtDescription.Text = DBCommon.StringDBValue(Me._currentProcedureRow, "description", DBCommon.DBTypeEnum.RequiredString)
        Me.txtNote.Text = DBCommon.StringDBValue(Me._currentProcedureRow, "notes", DBCommon.DBTypeEnum.RequiredString)

        listRepr.Init(Me._manProcId)

        ' Заполняем заявителей
        Me.LoadAppeals(Me._currentProcedureRow.appeals)

        '' Отображаем данные по мероприятиям.
        Me.LoadMeasures(Me._currentProcedureRow.measure)

        ' The subsidiary tab stays only when at least one of the general, publish, team or appeals
        ' flags set on load is true.
        If Not Me._isGeneralTabLoaded AndAlso Not Me._isPublishTabLoaded AndAlso Not Me._isTeamTabLoaded AndAlso Not Me._isAppealsLoaded Then

            Me.tabProps.TabPages.Remove(Me.tabSubsidiary)

        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh ValidationContext on the tipValidation tooltip and returns its Validated
    ''' result. It is called on load and after each focus change to enable or disable the OK button.
    ''' </summary>
    Private Function IsValidationPassed() As Boolean

        Dim result = New ValidationContext(tipValidation)
        Return result.Validated

    End Function

    ''' <summary>
    ''' Adds an error for the fee change date box only when the box has text and the date is later
    ''' than the end or extension date; an equal date passes. valueLabel is inserted into the
    ''' message to name which fee value is meant.
    ''' </summary>
    Private Sub ValidateManagerFeeDate(ByVal context As ValidationContext, ByVal feeDateBox As TextBox, _
                                                                          ByVal feeDate As DateTime, _
                                                                          ByVal beginDate As DateTime, _
                                                                          ByVal endDate As DateTime, ByVal valueLabel As String)
        If Not (feeDateBox.Text = String.Empty) Then
            context.ValidateIf(feeDateBox, feeDate > endDate, "Дата изменения размера вознаграждения АУ на " & valueLabel & " значение " & vbCrLf & "не может быть больше даты окончания/продления процедуры")
        End If
    End Sub

    ''' <summary>
    ''' Проверяет правильность изменения текста в выбранном текстовом поле.
    ''' </summary>
    ''' <param name="sender">Это текстовое поле.</param>
    ''' <param name="e"></param>
    Private Sub OnInputFocused(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any listed control type that can take focus sets _isSubsidiaryLoaded. The OK button is
        ' then re-evaluated regardless of the sender's type.
        If (TypeOf (sender) Is TextBox AndAlso DirectCast(sender, TextBox).CanFocus) OrElse _
           (TypeOf (sender) Is RadioButton AndAlso DirectCast(sender, RadioButton).CanFocus) OrElse _
           (TypeOf (sender) Is LinkLabel AndAlso DirectCast(sender, LinkLabel).CanFocus) OrElse _
           (TypeOf (sender) Is UCObjectPicker AndAlso DirectCast(sender, UCObjectPicker).CanFocus) OrElse _
           (TypeOf (sender) Is DateTimePicker AndAlso DirectCast(sender, DateTimePicker).CanFocus) Then
            _isSubsidiaryLoaded = True
        End If
        Me.btnOk.Enabled = IsValidationPassed()
    End Sub

    ''' <summary>
    ''' Saves on OK. Setting DialogResult to None keeps the dialog open, and every failed check
    ''' below relies on that.
    ''' </summary>
    Private Sub SaveProcedure(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click

        Try
            ' In enterprise mode the user needs the Update permission on the procedure's project
            ' group. An error during the check is treated the same as a denial.
            If Common.g_IsEnterprise AndAlso Not IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.ManagerProcedure.Update) Then
                Alert.Warning(Me, NotEnoughEmplAccessLevel())
                Me.DialogResult = Windows.Forms.DialogResult.None
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, NotEnoughEmplAccessLevel())
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End Try

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim TRN As System.Data.IDbTransaction = Nothing
        Try
            ' Обновляем данные.
            Dim manproc As ManagerProcedureDS.ManagerProcedureRow = _
                _managerProcedureData.ManagerProcedure(0)

            ' Сохраняем данные с закладок.
            LoadTabContents()

            ' Если последняя проверка не прошла, то останавливаем сохранение.
            If Not AreAllTabsValid() Then
                ' Returning here still runs the Finally block, which restores the cursor.
                Return
            End If

            ' A transfer with the measures flag takes a separate path: the row is filled and
            ' MoveRIToRD does the move without the transaction below. The move is refused when the
            ' target folder already exists in file storage, and file move errors are reported
            ' through ShowFileMoveError.
            If Me._formMode = DialogType.Merge AndAlso Me._isMeasuresLoaded Then
                FillProcedureRow(manproc)

                Dim deptor_path As String = FileStorageBO.GetProcedureFolderPath(manproc.manager_id,
                                                                                 manproc.deptor_id,
                                                                                 manproc.procedure_id,
                                                                                 Nothing)

                If Directory.Exists(deptor_path) Then
                    Dim message As String =
                        String.Format(
                            "Папка с файлами по процедуре РД ""{0}"" уже существует в файловом хранилище, переименуйте папку и повторите перевод процедуры",
                            deptor_path)

                    Alert.Warning(Me, message)
                    DialogResult = Windows.Forms.DialogResult.None
                    Return
                End If

                ManagerProcedureBO.MoveRIToRD(Me._managerProcedureData, GartaroState.CurrentUser,
                                              AddressOf ShowFileMoveError)

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Return
            End If


            ' переводим ли получателя вознаграждения в новом управляющем
            Dim migrate_recipient As Boolean = False
            Dim correctManagerID As Guid = Guid.Empty
            ' In editing mode, migrate_recipient is True when the manager picked on the general
            ' tab differs from the manager on the row as loaded. FillProcedureRow runs only after
            ' this comparison, and correctManagerID keeps the loaded manager id for
            ' EnsureProcedureFolders.
            If Me._formMode = DialogType.Editing Then
                migrate_recipient = Me._generalTab.Manager.ContactId <> manproc.manager_id
                correctManagerID = manproc.manager_id
            End If

            ' A Rosreestr entry with an INN but no contact id gets a contact found or created
            ' before the transaction starts. This step is therefore outside the rollback.
            If Me._additionalTab.Rosreestr.ContactId = Guid.Empty AndAlso Not String.IsNullOrEmpty(Me._additionalTab.Rosreestr.INN) Then
                'Создаем контакт-Росреестр
                FindOrCreateContact(Me._additionalTab.Rosreestr)
            End If

            TRN = DB.g_Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)

            manproc = FillProcedureRow(manproc)
            ' ProjectGroupId holds the record id from before saving. Create below replaces
            ' _manProcId, and this old id is the source for the duplication and copy steps
            ' afterwards.
            Dim ProjectGroupId As Guid = _manProcId

            If Me._formMode = DialogType.Creating OrElse Me._formMode = DialogType.Merge Then

                ' Сохраняем данные в БД.
                _manProcId = ManagerProcedureBO.Create(Me._managerProcedureData, GartaroState.CurrentUser, TRN)

                ' A data exchange entry is created for each new record id.
                DataExchangeBO.CreateNew(_manProcId)

            Else
                ' Изменяем данные в БД.
                ManagerProcedureBO.Update(Me._managerProcedureData, TRN)

                ' Пересохраняем встречи, чтобы обновились данные в календаре.
                AppointmentBO.UpdateAppointmentsByManagerProcedure(manproc, Nothing)
            End If
            TRN.Commit()
            ' Clearing TRN after the commit keeps the Catch block from rolling back a committed
            ' transaction. Any later error is shown, but the saved row stays.
            TRN = Nothing

            If Me._formMode = DialogType.Creating OrElse Me._formMode = DialogType.Merge Then

                Try
                    ' A failure to create accounts only warns, since the procedure is already
                    ' committed.
                    CreateDefaultAccounts(ProjectGroupId, _manProcId)
                Catch ex As Exception
                    _log.Error("Ошибка при создании счетов учета", ex)
                    Alert.Warning(Me, "Ошибка при создании счетов учета")
                End Try
            End If

            ' A transfer then duplicates related data from the old record to the new one, closes
            ' the old procedure, and copies subsidiary data and attached files. The photo copy and
            ' the FinanalizBO move run only when _deptorId is non-empty, and photos are copied
            ' only when _cancelMoveOnMissingPhotos is set.
            If Me._formMode = DialogType.Merge Then
                ManagerProcedureBO.DuplicateRelated(ProjectGroupId, _manProcId)
                If _deptorId <> Guid.Empty Then
                    If _cancelMoveOnMissingPhotos Then
                        PhotoBO.CopyFotosToNewProcFolder(_managerId, _managerProcedureId, _deptorId, _deptorId2)
                    End If
                    FinanalizBO.MoveAll(ProjectGroupId, _manProcId)
                End If
                ManagerProcedureBO.CloseProcedure(_projectGroupId, _managerProcedureId, _deptorId2, True)
                If _isGeneralTabLoaded OrElse _isTeamTabLoaded OrElse _isPublishTabLoaded OrElse _isAppealsLoaded Then
                    CopySubsidiaryData(ProjectGroupId, _manProcId)
                End If
                CopyAttachedFiles(ProjectGroupId, _manProcId)
            End If

            Try
                EnsureProcedureFolders(manproc, migrate_recipient, correctManagerID)
            Catch ex As Exception
                _log.Error("Ошибка при создании каталогов в файловом хранилище", ex)
                Alert.Warning(Me, "Ошибка при создании каталогов в файловом хранилище")
            End Try

            ' Fee accrual is triggered when a saved continuation date differs from the one loaded,
            ' or none was loaded, while the fee is non-zero. An empty fee counts as 0, and fee
            ' text that is not a number makes CDec throw into the Catch after the commit. For
            ' example, loading with no continuation date, setting one and keeping a fee of 30000
            ' sets _isLoading.
            If Not manproc.IsNull("procedure_continue") Then

                If _extensionDate = Nothing OrElse
                    Not _extensionDate.CompareTo(manproc.procedure_continue) = 0 Then

                    If CDec(IIf(Not String.IsNullOrEmpty(Me._additionalTab.ManagerFee), Me._additionalTab.ManagerFee, 0)) <> 0 Then

                        _isLoading = True
                    End If

                End If
            End If


            ' An _isDateFixed set on load survives only while the fee is non-zero. A fee that is
            ' still empty or 0 clears it, so it triggers no accrual.
            If _isDateFixed Then
                With _managerProcedureData
                    If CDec(IIf(Not String.IsNullOrEmpty(Me._additionalTab.ManagerFee), Me._additionalTab.ManagerFee, 0)) = 0 Then
                        _isDateFixed = False
                    End If
                End With
            End If

            ' Если нужно генерировать мероприятие по смене вознаграждения

            If _isLoading = True Or _isDateFixed = True Then

                ' Monthly claims are accrued unless DBCommon.ProcedureForPhysical returns True for
                ' the procedure type.
                If Not DBCommon.ProcedureForPhysical(manproc.procedure_id) Then

                    AccrueMonthlyClaims(manproc)

                End If

            ElseIf Me._formMode = DialogType.Merge Then

                ' Otherwise, a transfer still accrues when it carries a non-zero fee.
                If Not DBCommon.ProcedureForPhysical(manproc.procedure_id) Then

                    If CDec(IIf(Not String.IsNullOrEmpty(Me._additionalTab.ManagerFee), Me._additionalTab.ManagerFee, 0)) <> 0 Then

                        AccrueMonthlyClaims(manproc)

                    End If

                End If
            End If

            ' The current manager is stored in GartaroState before the dialog closes with OK.
            GartaroState.Manager_ID = _managerId

            Me.DialogResult = Windows.Forms.DialogResult.OK
            _continueDateChanged = False
            Close()

        Catch exc As Exception
            ' Rolls back only when the error came before the commit, because TRN is Nothing
            ' afterwards.
            If TRN IsNot Nothing Then
                TRN.Rollback()
                TRN = Nothing
            End If
            Alert.ShowErrorBox(exc)
            Me.DialogResult = Windows.Forms.DialogResult.None
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Callback passed to MoveRIToRD. The new path comes first in the parameters, but the message
    ''' shows the old folder as the source and the new folder as the target, with {2} inserting line
    ''' breaks.
    ''' </summary>
    Private Sub ShowFileMoveError(ByVal newPath As String, ByVal oldPath As String)
        Dim message As String = String.Format("Произошла ошибка при переносе файлов по процедуре из папки{2}""{0}""{2}в папку{2}""{1}"".{2}{2}Скопируйте файлы вручную.", oldPath, newPath, vbCrLf)
        Alert.Warning(Me, message)
    End Sub

#End Region

End Class
End Namespace
