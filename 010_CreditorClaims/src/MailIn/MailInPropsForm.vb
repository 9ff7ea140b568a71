' Edits one incoming letter of a procedure: its number, sender, document name, dates, notes,
' report text, attached files, and an optional link to the outgoing letter it answers. The
' constructor stores the ids and decides from the procedure type whether the mail section is
' shown. Load either builds a fresh MailIn row with defaults or loads the stored one, then loads
' the candidate outgoing letters. It fills the controls and only then wires SaveData to every edit
' control. From that point each valid edit is copied straight into _mailInRow. btnOk_Click updates
' flags on the linked outgoing letter, builds the change-log text, persists the row, writes the
' log, saves new files and sends statistics; btnContinue_Click runs that path first and then opens
' a follow-up form chosen by the request type.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS.UserPermission
Imports Interop.Datamart
Imports System.IO
Imports log4net
Imports CreditorClaims
Imports Hashing
Imports App.Mail
Imports Correspondence

Namespace MailIn
Partial Public Class MailInPropsForm
    ''' <summary>
    ''' Shared logger for every instance; used where a permission check or an icon load throws.
    ''' </summary>
    Private Shared ReadOnly LOGGER As ILog = LogManager.GetLogger(GetType(MailInPropsForm))

    ''' <summary>
    ''' Prefix of the report wording that SetInReportText and btnSetEmptyReplyText_Click build on;
    ''' SetTextInReportOnClick treats text equal to this bare header as replaceable without asking.
    ''' </summary>
    Private Const InReportRHeader As String = "Получен ответ, содержащий следующие сведения: "
    ''' <summary>
    ''' Grey placeholder shown in txtMeasureText while it is empty; SaveData stores it as an empty
    ''' string and the log builders treat it as no text, so it never reaches the database.
    ''' </summary>
    Private Const FillMeasureText As String = "Формулировка для отчета АУ"
    ''' <summary>
    ''' Grey placeholder for txtNotes, handled the same way as FillMeasureText by SaveData,
    ''' GetNewMsg and GetNotINMessage.
    ''' </summary>
    Private Const FillNotes As String = "Заметки"
    Private Const FillCreditorrClaimInReport As String = "Заявление о включении в реестр требований кредиторов"
    ''' <summary>
    ''' This and the next two warnings are chosen by UpdateReplyIncludeReport according to which of
    ''' the two report flags a new letter turns on for its linked outgoing letter: measures only,
    ''' other data only, or both.
    ''' </summary>
    Private Const WarningAboutIncludeReport As String = "Внимание! В Отчете АУ в таблице «Меры по обеспечению сохранности имущества должника» у связанного исходящего добавится автоматически сгенерированная формулировка."
    Private Const WarningAboutIncludeReportOtherData As String = "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» у связанного исходящего добавится автоматически сгенерированная формулировка"
    Private Const WarningAboutIncludeReportWhenBothIsSet As String = "Внимание! В Отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции» у связанного исходящего добавится автоматически сгенерированная формулировка."

    ''' <summary>
    ''' Loaded only in enterprise mode; otherwise it stays Nothing, and every permission check tests
    ''' g_IsEnterprise first, so it is not read then.
    ''' </summary>
    Private ReadOnly _manProcProjectGroup As GARTARO.Domain.ProjectGroup
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' True when the caller passed Guid.Empty as the letter id; fixed for the whole life of the
    ''' form and decides between create and update on OK.
    ''' </summary>
    Private ReadOnly _isNewMailIn As Boolean
    ''' <summary>
    ''' Starts as the caller's id; for a new letter Load replaces it with the generated row id, and
    ''' for a preview btnOk_Click does so, so that GetMailFolder and the closing handler refer to
    ''' the saved row.
    ''' </summary>
    Private _mailInId As Guid
    Private _prevMailInId As Guid
    ''' <summary>
    ''' The single row being edited; SaveData overwrites its fields on every valid edit, so it
    ''' always holds the last valid state of the controls.
    ''' </summary>
    Private _mailInRow As MailDS.MailInRow
    Private _mailDS As MailDS
    ''' <summary>
    ''' Copy of the row as it was loaded, kept only for existing letters so GetNotINMessage can
    ''' compare the edited controls against it.
    ''' </summary>
    Private _tempDS As MailDS
    ''' <summary>
    ''' Outgoing letters offered for linking; _replyOutWithoutReplyDS is the variant list that
    ''' cbWithOutReply and Load switch to.
    ''' </summary>
    Private _replyDS As New MailOutDS
    Private _replyOutWithoutReplyDS As New MailOutDS
    ''' <summary>
    ''' Outgoing letter id passed by the caller; Guid.Empty means none was given, and Load may fill
    ''' it from the row's reply_id.
    ''' </summary>
    Private _prevReplyID As Guid = Guid.Empty
    Private _replyMailOutRow As MailOutDS.MailOutRow
    ''' <summary>
    ''' Guard for the select-search event handlers: SetControlValues sets it False while it pushes
    ''' the stored number and id into the search box, so those events do not clear or overwrite the
    ''' fields being loaded.
    ''' </summary>
    Private _replyRowLoaded As Boolean = True
    ''' <summary>
    ''' Files added in this session, or in preview mode the files found in the source folder;
    ''' btnOk_Click saves them into the mail folder and then clears the list, which the closing
    ''' handler checks.
    ''' </summary>
    Private _listItemListFile As New List(Of ItemListFile)
    Private _isUsePreview As Boolean = False
    ''' <summary>
    ''' Contact picked through linkSender; SaveData writes its contact_id only while the sender text
    ''' still equals the contact's full name, and clears contact_id otherwise.
    ''' </summary>
    Private _contactInfo As ContactDS.ContactRow
    ''' <summary>
    ''' Set by the constructor only when logging is enabled; otherwise it stays empty.
    ''' </summary>
    Private _logHeader As String = String.Empty
    Private _nMsgContent As String = String.Empty
    ''' <summary>
    ''' Descriptions of files added and deleted in this session, appended one after another with no
    ''' separator, for the change-log text.
    ''' </summary>
    Private _docStrAdd As String = String.Empty
    Private _docStrDeleted As String = String.Empty
    ''' <summary>
    ''' Set by GetNewMsg and GetNotINMessage when they find something to report; Logs writes nothing
    ''' while it is False.
    ''' </summary>
    Private _nMsgValueChanged As Boolean = False
    ''' <summary>
    ''' State of the other-data checkbox after loading, so btnOk_Click sends the statistic only when
    ''' the flag goes from off to on.
    ''' </summary>
    Private _refValueInReportOtherData As Boolean = False
    ''' <summary>
    ''' Defaults to True and is overwritten in the constructor by the setting that matches the
    ''' procedure type.
    ''' </summary>
    Private ReadOnly _showMailsSection As Boolean = True
    ''' <summary>
    ''' Whether the letter is linked to an outgoing letter; recomputed from the search box by the
    ''' select-search handlers and set again by SaveData when a selection exists.
    ''' </summary>
    Private _hasInMailSection As Boolean = False
    ''' <summary>
    ''' True when the selected outgoing letter's document name contains the phrase about the
    ''' debtor's spouse; it changes the generated document name and the text produced by
    ''' btnSetEmptyReplyText_Click.
    ''' </summary>
    Private _isResponceMortage As Boolean = False
    ''' <summary>
    ''' Lazy caches behind ManProcRow and DebtorRow; each is loaded on first access and reused
    ''' afterwards.
    ''' </summary>
    Private _manProcRow As ManagerProcedureDS.ManagerProcedureRow
    Private _debtorRow As DeptorDS.DeptorRow
    ''' <summary>
    ''' Lazy cache behind ReplyColumnTitle.
    ''' </summary>
    Private _REPLY_COLUMN_TITLE As String()
    ''' <summary>
    ''' Report flags of the row as loaded, captured before any edit; btnOk_Click passes them to
    ''' UpdateReplyIncludeReport as the previous state.
    ''' </summary>
    Private _hasInReportItem As Boolean
    Private _hasInOtherData As Boolean

    ''' <summary>
    ''' Created in Load from the procedure id and its parent; UpdateReplyIncludeReport checks it for
    ''' Nothing before use.
    ''' </summary>
    Private Property MailMeasureHelper As RequestDescriptionBuilder

    ''' <summary>
    ''' The first access queries the procedure by _manProcId and takes row 0, so it relies on the
    ''' query returning at least one row; later accesses reuse the cached row.
    ''' </summary>
    Private ReadOnly Property ManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            If _manProcRow Is Nothing Then
                _manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            End If
            Return _manProcRow
        End Get
    End Property

    ''' <summary>
    ''' Loaded through ManProcRow.deptor_id on first access and cached, so the procedure row is
    ''' loaded first.
    ''' </summary>
    Private ReadOnly Property DebtorRow As DeptorDS.DeptorRow
        Get
            If _debtorRow Is Nothing Then
                _debtorRow = DeptorBO.GetById(ManProcRow.deptor_id).Deptor(0)
            End If
            Return _debtorRow
        End Get
    End Property

    Private ReadOnly Property IsBuilderDebtor As Boolean
        Get
            Return DeptorBO.IsBuilder(DebtorRow)
        End Get
    End Property

    ''' <summary>
    ''' Display pattern passed to _selectSearchReply.Init together with ReplyColumnTitle; its four
    ''' placeholders match the four column names listed there.
    ''' </summary>
    Private ReadOnly Property ReplyFormatTitle As String
        Get
            Return "№ {0}. {1} от {2} {3}"
        End Get
    End Property

    ''' <summary>
    ''' Column names handed to the search control along with ReplyFormatTitle; the array is built
    ''' once and reused.
    ''' </summary>
    Private ReadOnly Property ReplyColumnTitle As String()
        Get
            If _REPLY_COLUMN_TITLE Is Nothing Then
                _REPLY_COLUMN_TITLE = {"mail_number", "document_name", "send_date", "sender"}
            End If
            Return _REPLY_COLUMN_TITLE
        End Get
    End Property

    ''' <summary>
    ''' Designer-only constructor; the public constructor chains to it so the controls exist before
    ''' any field or control is set.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' An omitted replyId is Nothing, which for a Guid is Guid.Empty, so it means no outgoing
    ''' letter was given.
    ''' </summary>
    Public Sub New(manProcId As Guid, mailInId As Guid, prevMailInId As Guid, Optional replyId As Guid = Nothing,
                   Optional isUsePreview As Boolean = False)
        Me.New()
        _manProcId = manProcId
        _mailInId = mailInId
        _prevMailInId = prevMailInId
        _prevReplyID = replyId
        ' An empty letter id is what marks creation; an existing id means editing, even when
        ' isUsePreview is set.
        _isNewMailIn = mailInId = Guid.Empty
        _isUsePreview = isUsePreview
        If Settings.Instance.ASaveLog Then
            If _isNewMailIn Then
                _logHeader = "Создана запись "
            Else
                _logHeader = "Изменена запись "
            End If
        End If
        ' Default sender lookup; comboTypeRequest_SelectedIndexChanged replaces it with a filter
        ' set matching the selected request type.
        linkSender.Init(New LookupSettings("Выбор отправителя", LSuiteFilters.CreditorsContactsAndDebtors, TypeLookup.Single), False)
        If Common.g_IsEnterprise Then
            _manProcProjectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
        ' Maps the procedure type to its short name, and each known name reads its own show-mails
        ' setting. For example, "КП" reads ManReportKPShowMailsSection. An unknown name hides the
        ' include-in-mail-section panel and forces the flag to False.
        Dim procedureName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProcRow.procedure_id))
        Select Case procedureName
            Case "Н"
                _showMailsSection = Settings.Instance.ManReportNShowMailsSection
            Case "КП"
                _showMailsSection = Settings.Instance.ManReportKPShowMailsSection
            Case "ОД"
                _showMailsSection = Settings.Instance.ManReportODShowMailsSection
            Case "РД"
                _showMailsSection = Settings.Instance.ManReportRDShowMailsSection
            Case "РИ"
                _showMailsSection = Settings.Instance.ManReportRIShowMailsSection
            Case Else
                flpIncludeInMailSection.Visible = False
                _showMailsSection = False
        End Select
    End Sub

    ''' <summary>
    ''' The order here matters: the row and the candidate lists must exist before SetControlValues
    ''' fills the controls, and SaveData is attached only afterwards so that loading does not write
    ''' back into the row.
    ''' </summary>
    Private Sub FormMailInProps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The parent id is passed as Guid.Empty when the procedure has no parent.
        Me.MailMeasureHelper = New RequestDescriptionBuilder(Me.ManProcRow.procedure_id,
            If(Me.ManProcRow.Isp_parent_idNull, Guid.Empty, Me.ManProcRow.p_parent_id))
        ' Display and value members are set before SetControlValues assigns the DataSource, so
        ' SelectedValue returns the catalogue key.
        Me.comboTypeRequest.Items.Clear()
        comboTypeRequest.DisplayMember = "Value"
        comboTypeRequest.ValueMember = "Key"

        ' New letters and previews both start from a fresh row; a preview also takes over the
        ' files already in the folder of the given id, so they are saved under the new row on OK.
        If _isNewMailIn OrElse _isUsePreview Then
            _mailDS = New MailDS
            _mailInRow = MailInBO.NewMailInRow(_mailDS)
            If _isUsePreview Then

                _listItemListFile.AddRange(LoadFiles(GetMailFolder(False)))
                Me.lstItems.Items.AddRange(_listItemListFile.ToArray)

            Else
                ' A new letter adopts the generated id at once, so GetMailFolder and GetMailId
                ' already refer to the row that will be created.
                _mailInId = _mailInRow.mail_id
            End If
            ' Defaults for a fresh row are written as strings and typed through DBTypeEnum: the
            ' next free number for the procedure, today as receipt date, empty texts, an empty
            ' reply id and no report flag.
            DBCommon.SetDbValue(_mailInRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_mailInRow, "mail_number", MailInBO.GetNextMailInNumber(_manProcId, Nothing), DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "sender", String.Empty, DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "document_name", String.Empty, DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "send_date", String.Empty, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_mailInRow, "receipt_date", Date.Now.ToShortDateString, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(_mailInRow, "notes", String.Empty, DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "reply_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_mailInRow, "include_report", CStr(False), DBCommon.DBTypeEnum.Bool)
            DBCommon.SetDbValue(_mailInRow, "report_string", String.Empty, DBCommon.DBTypeEnum.Memo)
            ' The row must be in the table for MailInBO.Create to insert it.
            _mailDS.MailIn.AddMailInRow(_mailInRow)

        Else
            ' An existing letter is reloaded and snapshotted into _tempDS for change logging; its
            ' stored files are only listed and are not added to _listItemListFile, so OK does not
            ' save them again.
            _mailDS = MailInBO.GetById(_mailInId)
            _mailInRow = _mailDS.MailIn(0)

            _tempDS = New MailDS
            _tempDS.MailIn.ImportRow(_mailInRow)

            Me.lstItems.Items.AddRange(LoadFiles(GetMailFolder(False)).ToArray())

        End If
        ' Captured before any edit or forced change, as the previous state for
        ' UpdateReplyIncludeReport.
        _hasInReportItem = _mailInRow.include_report
        _hasInOtherData = _mailInRow.include_report_other_data

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        ' The letter counts as linked when the caller passed a reply id or the stored row already
        ' has one.
        _hasInMailSection = (_prevReplyID <> Nothing AndAlso _prevReplyID <> Guid.Empty) Or Not _mailInRow.Isreply_idNull
        ' Used as a month offset: the send-date queries below receive Date.Now.AddMonths(-6), a
        ' moment six months before now.
        Dim hasNewInMailSection As Integer = -6
        If _hasInMailSection Then
            ' A reply id from the caller takes priority; only without one does the row's own
            ' reply_id become _prevReplyID.
            If _prevReplyID = Guid.Empty Then
                _prevReplyID = IIf(_mailInRow.Isreply_idNull = False, _mailInRow.reply_id, Guid.Empty)
            End If

            ' The chosen outgoing id is written into the row, and both candidate lists are loaded
            ' by that id.
            DBCommon.SetDbValue(_mailInRow, "reply_id", Util.FormatGuid(_prevReplyID), DBCommon.DBTypeEnum.Guid)
            _replyDS = MailOutBO.GetByManProcIdAndMailId(_manProcId, _prevReplyID)
            _replyOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndMailId(_manProcId, _prevReplyID)
        Else
            If Not _isNewMailIn AndAlso Not _mailInRow.Isreply_idNull Then
                'Если изменяем входящий (звонок/письмо)
                _replyDS =
                MailOutBO.GetByManProcIdAndSendDateOrMailId(_manProcId, Date.Now.AddMonths(hasNewInMailSection),
                    _mailInRow.reply_id)
                _replyOutWithoutReplyDS =
                MailOutBO.GetWithoutReplyByManProcIdAndSendDateOrMailId(_manProcId, Date.Now.AddMonths(
                hasNewInMailSection), _mailInRow.reply_id)
            Else
                ' Without a link, both lists are loaded only by the six-months-back send date.
                _replyDS = MailOutBO.GetByManProcIdAndSendDate(_manProcId, Date.Now.AddMonths(hasNewInMailSection))
                _replyOutWithoutReplyDS = MailOutBO.GetWithoutReplyByManProcIdAndSendDate(_manProcId,
                Date.Now.AddMonths(hasNewInMailSection))
            End If
        End If

        ' When linked or in preview, the full list is offered; otherwise the list of letters
        ' without replies is used.
        _selectSearchReply.Init(IIf(_hasInMailSection OrElse _isUsePreview, _replyDS, _replyOutWithoutReplyDS),
            ReplyFormatTitle, ReplyColumnTitle)

        ' Reads row 0 of _replyDS, so a linked letter expects at least one outgoing row; if that
        ' letter is in the report, the incoming row is forced into it as well.
        If _hasInMailSection AndAlso _replyDS.MailOut(0).include_report Then
            _mailInRow.include_report = True
        End If

        ' The measures checkbox only makes sense with a linked outgoing letter.
        If Not _hasInMailSection Then
            Me.cbInReportMeasures.Enabled = False
        End If

        ' Runs before the handlers are attached, so filling the controls does not call SaveData.
        SetControlValues()

        btnOk.Enabled = IsDataValid()

        ' From here on every edit calls SaveData, which validates all fields and, if they pass,
        ' copies every field into _mailInRow again.
        AddHandler txtMailNumber.TextChanged, AddressOf SaveData
        AddHandler comboTypeRequest.SelectedIndexChanged, AddressOf SaveData
        AddHandler txtDocumentName.TextChanged, AddressOf SaveData
        AddHandler linkSender.txtText.TextChanged, AddressOf SaveData
        AddHandler mtbSendDate.TextChanged, AddressOf SaveData
        AddHandler mtbReceiptDate.TextChanged, AddressOf SaveData
        AddHandler cbInReportMeasures.CheckStateChanged, AddressOf SaveData
        AddHandler cbInReportOtherData.CheckStateChanged, AddressOf SaveData
        AddHandler txtNotes.TextChanged, AddressOf SaveData
        AddHandler txtMeasureText.TextChanged, AddressOf SaveData

        AddHandler Me._selectSearchReply.ChangeSelectItemEvent, AddressOf UCSelectSearch_ChangeSelectItemEvent
        AddHandler Me._selectSearchReply.TextChange, AddressOf UCSelectSearch_TextChange
        AddHandler Me._selectSearchReply.SelectItemCommit, AddressOf UCSelectSearch_SelectItemCommit

        ' The help icon next to the disabled checkbox shows only when the mail section is hidden;
        ' failing to load its image is logged and otherwise ignored.
        If Not _showMailsSection Then
            Try
                iconQuestionCheckboxDisabled.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                LOGGER.Error("Ошибка при добавлении иконки с подсказкой", ex)
            End Try
        Else
            iconQuestionCheckboxDisabled.Enabled = False
        End If

        ' Initial focus: a new linked letter with measures checked gets generated report text
        ' first; then focus goes to the sender if it is empty, else to the report text or the
        ' notes.
        If _hasInMailSection Then
            If _isNewMailIn AndAlso cbInReportMeasures.Checked Then
                txtMeasureText.ForeColor = Control.DefaultForeColor
                SetInReportText()
            End If
            If linkSender.txtText.Text = String.Empty Then
                linkSender.txtText.Select()
            Else
                If cbInReportMeasures.Checked Then
                    SelecttextBoxMeasureInReport()
                Else
                    SelecttextBoxNotesInReport()
                End If

            End If
        Else
            ' Unlinked letters start in the reply box, and the TAB keystroke moves focus on to the
            ' next control.
            comboReply.Select()
            SendKeys.Send("{TAB}")
        End If
    End Sub

#Region "Кнопки добавления удаления файлов"

    Private Sub lblAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.Click
        Try
            ' A failed permission check is logged, and the action stops.
            If Common.g_IsEnterprise AndAlso
            Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _manProcProjectGroup,
            CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            LOGGER.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        ' Each chosen file is appended to the session list, saved on OK, and described in
        ' _docStrAdd for the log; the last added item is selected so its preview shows.
        Dim dlg As New OpenFileDialog With {.Multiselect = True}
        If dlg.ShowDialog = DialogResult.OK Then
            For Each objfilename As String In dlg.FileNames
                Dim item As New ItemListFile(objfilename)
                _listItemListFile.Add(item)
                _docStrAdd &= "файл с именем " & item.FileName & ", расположен: " & item.FilePath
                Me.lstItems.Items.Add(item)
            Next
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Deletion removes the file from disk at once, not on OK; for a new letter it happens without
    ''' confirmation, for an existing one only after the user agrees.
    ''' </summary>
    Private Sub lblDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.Click
        Try
            If Common.g_IsEnterprise AndAlso
            Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _manProcProjectGroup,
            CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            LOGGER.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        If lstItems.SelectedItem IsNot Nothing Then
            If _isNewMailIn Then
                Dim listFile As ItemListFile = DirectCast(lstItems.SelectedItem, ItemListFile)
                lstItems.Items.Remove(listFile)
                _docStrDeleted &= listFile.FullFilePath
                System.IO.File.Delete(listFile.FullFilePath)
            Else
                If Alert.YesNo(Me, $"Удалить файл {CType(lstItems.SelectedItem, ItemListFile).FileName} из файлового хранилища?") Then
                    Dim listFile As ItemListFile = DirectCast(lstItems.SelectedItem, ItemListFile)
                    lstItems.Items.Remove(listFile)
                    _docStrDeleted &= listFile.FullFilePath
                    System.IO.File.Delete(listFile.FullFilePath)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The four hover handlers swap each label between its normal and its highlighted icon and
    ''' colour.
    ''' </summary>
    Private Sub lblAdd_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.MouseEnter
        Dim label As Label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TAddElement2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblAdd_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblAdd.MouseLeave
        Dim label As Label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TAddElement.png")
        label.ForeColor = Control.DefaultForeColor
    End Sub

    Private Sub lblDelete_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseEnter
        Dim label As Label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TDelete2.png")
        label.ForeColor = Color.DarkGray
    End Sub

    Private Sub lblDelete_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseLeave
        Dim label As Label = DirectCast(sender, Label)
        label.Image = IconList.GetImage("TDelete.png")
        label.ForeColor = Control.DefaultForeColor
    End Sub

    ''' <summary>
    ''' Images are previewed directly; any other file type gets a generic preview icon.
    ''' </summary>
    Private Sub lstItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstItems.SelectedIndexChanged
        Dim lstItems As ListBox = DirectCast(sender, ListBox)
        If lstItems.SelectedItem IsNot Nothing Then
            Dim listFile As ItemListFile = CType(lstItems.SelectedItem, ItemListFile)
            If listFile.FileType = ItemListFile.FileTypes.Image Then
                PreviewBox.Image = listFile.AFile
            Else
                PreviewBox.Image = IconList.GetImage("preview.png")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the file with the program the shell associates with it.
    ''' </summary>
    Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem IsNot Nothing Then
            System.Diagnostics.Process.Start(CType(lstItems.SelectedItem, ItemListFile).FullFilePath)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fires while the user edits the reply box; outside loading it clears the sender, type and
    ''' document name taken from a previous selection, and recomputes the link from whether a
    ''' non-empty item is selected.
    ''' </summary>
    Private Sub UCSelectSearch_TextChange()
        If _replyRowLoaded Then
            linkSender.txtText.Text = String.Empty
            comboTypeRequest.SelectedIndex = 0
            txtDocumentName.Text = String.Empty
            _hasInMailSection = _selectSearchReply.ComboBox.SelectedIndex >= 0 AndAlso
            _selectSearchReply.ComboBox.SelectedItem.ToString.Length > 0
            cbInReportMeasures.Visible = _hasInMailSection
            SetBtnSetEmptyReplyText()
        End If
    End Sub

    ''' <summary>
    ''' Fills the fields from the outgoing row once the user commits a selection.
    ''' </summary>
    Private Sub UCSelectSearch_SelectItemCommit(ByVal mailRow As DataRow)
        SetControlValues(mailRow)
    End Sub

    ''' <summary>
    ''' Copies data from the chosen outgoing row into the controls. For the registration-permission
    ''' type the sender is built from the debtor's name and the debtor's manager rather than read
    ''' from the row.
    ''' </summary>
    Private Sub SetControlValues(ByVal mailRow As DataRow)
        comboTypeRequest.SelectedValue = LetterCatalog.NormalizeRequestType(DBCommon.IntDBValue(mailRow, "type_request", 0))
        If comboTypeRequest.SelectedValue = DBCommon.RequestTypeEnum.Request_For_Registration_Permission Then
            linkSender.txtText.Text = $"{DebtorRow.name}, {DeptorBO.GetDebtorManagerFullName(DebtorRow)}"
        Else
            linkSender.txtText.Text = DBCommon.StringDBValue(mailRow, "sender", DBCommon.DBTypeEnum.Memo)
        End If
        ' Spouse phrase depends on the debtor's sex flag. For example, a name "Запрос по супругу
        ' должника" contains it and becomes "Ответ на запрос по супругу должника". The first
        ' letter is lowered and the rest kept. The Contains test makes sure the name is long
        ' enough for the Substring calls.
        Dim r As String = $" по {IIf(DebtorRow.sex, "супруге", "супругу")} должника"
        _isResponceMortage = mailRow("document_name").ToString.Contains(r)
        If _isResponceMortage Then
            Dim message As String = mailRow("document_name").ToString
            txtDocumentName.Text = "Ответ на " & message.Substring(0, 1).ToLower _
            & message.Substring(1, message.Length - 1)
        ElseIf comboTypeRequest.SelectedIndex < 1 Then
            txtDocumentName.Text = "Ответ на запрос"
        End If

        ' Both report flags follow the outgoing letter, which in turn triggers the checkbox
        ' handlers that generate report text.
        cbInReportMeasures.Checked = mailRow("include_report")
        cbInReportOtherData.Checked = mailRow("include_report_other_data")
        _hasInMailSection = _selectSearchReply.ComboBox.SelectedIndex >= 0 AndAlso
        _selectSearchReply.ComboBox.SelectedItem.ToString.Length > 0
        If linkSender.txtText.Text = String.Empty Then
            linkSender.Select()
        Else
            SelecttextBoxNotesInReport()
        End If
        SetBtnSetEmptyReplyText()
    End Sub

    ''' <summary>
    ''' Same filling as SetControlValues(mailRow), but ignored while loading; when the selection is
    ''' valid it also enables the measures checkbox and, if checked, writes the generated report
    ''' text and focuses it.
    ''' </summary>
    Private Sub UCSelectSearch_ChangeSelectItemEvent(ByVal mailRow As DataRow)
        If _replyRowLoaded Then
            comboTypeRequest.SelectedValue = LetterCatalog.NormalizeRequestType(DBCommon.IntDBValue(mailRow, "type_request", 0))
            If comboTypeRequest.SelectedValue = DBCommon.RequestTypeEnum.Request_For_Registration_Permission Then
                linkSender.txtText.Text = $"{DebtorRow.name}, {DeptorBO.GetDebtorManagerFullName(DebtorRow)}"
            Else
                linkSender.txtText.Text = DBCommon.StringDBValue(mailRow, "sender", DBCommon.DBTypeEnum.Memo)
            End If
            If comboTypeRequest.SelectedIndex < 1 Then
                txtDocumentName.Text = "Ответ на запрос"
            End If
            _hasInMailSection = _selectSearchReply.ComboBox.SelectedIndex >= 0 AndAlso
            _selectSearchReply.ComboBox.SelectedItem.ToString.Length > 0
            If _hasInMailSection Then
                Me.cbInReportMeasures.Enabled = True
                cbInReportMeasures.Checked = mailRow("include_report")
                SetVisibilityTxtMeasureText()
                Dim r As String = $" по {IIf(DebtorRow.sex, "супруге", "супругу")} должника"
                _isResponceMortage = mailRow("document_name").ToString.Contains(r)
                If _isResponceMortage Then
                    Dim message As String = mailRow("document_name").ToString
                    txtDocumentName.Text = "Ответ на " & message.Substring(0, 1).ToLower _
                    & message.Substring(1, message.Length - 1)
                End If

                If cbInReportMeasures.Checked Then
                    txtMeasureText.ForeColor = Control.DefaultForeColor
                    SetInReportText()
                    SelecttextBoxMeasureInReport()
                Else
                    SelecttextBoxNotesInReport()
                End If
            Else
                SelecttextBoxNotesInReport()
            End If
            SetBtnSetEmptyReplyText()
        End If
    End Sub

    ''' <summary>
    ''' Fills every control from the stored state. A new letter reads its own in-memory row, while
    ''' an existing one is read again from the database, so only mail_number comes from _mailInRow.
    ''' </summary>
    Private Sub SetControlValues()
        Dim row As MailDS.MailInRow

        If _isNewMailIn Then
            row = _mailDS.MailIn(0)
        Else
            row = MailInBO.GetById(_mailInId).MailIn(0)
        End If

        txtMailNumber.Text = _mailInRow.mail_number
        linkSender.txtText.Text = row.sender
        Dim idxTypeReply As Integer = DBCommon.IntDBValue(row, "type_reply", 0)

        ' The catalogue becomes the data source before the stored type_reply value is selected; a
        ' missing value defaults to 0.
        comboTypeRequest.DataSource = LetterCatalog.ResponseLabels
        comboTypeRequest.SelectedValue = idxTypeReply

        txtDocumentName.Text = row.document_name
        ' The guard is off while the search box receives the stored number and id, and it is
        ' turned back on once the checkbox states are set.
        _replyRowLoaded = False

        _selectSearchReply.SetText(DBCommon.StringDBValue(row, "number_reply", DBCommon.DBTypeEnum.Memo))

        ' A stored link selects that outgoing letter; for a new letter its data is also copied
        ' into the fields, and the without-reply switch is hidden so the list cannot be swapped
        ' away from it.
        If Not row.Isreply_idNull Then
            _selectSearchReply.SetMailId(row.reply_id)
            If _isNewMailIn Then SetControlValues(DirectCast(_selectSearchReply.ComboBox.SelectedItem, SelectSearch).Item)
            cbWithOutReply.Visible = False
        End If

        _hasInMailSection = Not row.Isreply_idNull
        cbInReportMeasures.Checked = row.include_report

        If _hasInMailSection Then
            SetVisibilityTxtMeasureText()
        Else
            cbInReportMeasures.Enabled = False
            btnSetEmptyReplyText.Enabled = False

        End If
        cbInReportOtherData.Checked = row.include_report_other_data
        _refValueInReportOtherData = cbInReportOtherData.Checked

        ' When the mail section is hidden, the other-data flag keeps its stored value but cannot
        ' be changed.
        If Not _showMailsSection Then
            cbInReportOtherData.Enabled = False
        End If
        _replyRowLoaded = True
        'Устанавливаем дату
        If row.Issend_dateNull Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = row.send_date.ToShortDateString
        End If
        If row.Isreceipt_dateNull Then
            mtbReceiptDate.Text = String.Empty
        Else
            mtbReceiptDate.Text = row.receipt_date.ToShortDateString
        End If
        'Вставляем текст заметок
        txtNotes.Text = row.notes
        ' Empty notes show the grey placeholder; SaveData turns it back into an empty string.
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = FillNotes
            txtNotes.ForeColor = Color.Gray
        End If
        txtMeasureText.Text = row.report_string
        ' The report-text placeholder is shown only for a linked letter with at least one report
        ' flag set; otherwise the empty-reply button is disabled.
        If _hasInMailSection AndAlso (cbInReportMeasures.Checked Or cbInReportOtherData.Checked) Then
            SetVisibilityTxtMeasureText()
            If String.IsNullOrEmpty(txtMeasureText.Text) Then
                txtMeasureText.Text = FillMeasureText
                txtMeasureText.ForeColor = Color.Gray
            Else
                txtMeasureText.ForeColor = Control.DefaultForeColor
            End If
        Else
            btnSetEmptyReplyText.Enabled = False
        End If

        SetVisibilityTxtMeasureText()

    End Sub

    ''' <summary>
    ''' Number, sender and document name are required, and both dates go through date validation. As
    ''' side effects it enables OK and refreshes the claim link, so every SaveData call updates
    ''' both.
    ''' </summary>
    Private Function IsDataValid() As Boolean
        Dim dv As New GALRIRIX.GARTARO.Common.Validation.ValidationContext(tolValidation)
        dv.ValidateRequired(txtMailNumber, -1, False)
        dv.ValidateRequired(linkSender.txtText, -1, False)
        dv.ValidateRequired(txtDocumentName, -1, False)
        dv.ValidateDate(mtbSendDate, False)
        dv.ValidateDate(mtbReceiptDate, False)
        btnOk.Enabled = dv.Validated
        SetCreditorClaimLabel()
        Return dv.Validated
    End Function

    ''' <summary>
    ''' Writes nothing while any field is invalid, so the row keeps the last valid values. IsReply
    ''' True is the save-with-empty-outgoing choice from btnOk_Click; it clears number_reply and
    ''' unlinks the row.
    ''' </summary>
    Private Sub SaveData(sender As Object, e As EventArgs, Optional IsReply As Boolean = False)
        If IsDataValid() Then
            DBCommon.SetDbValue(_mailInRow, "mail_number", Me.txtMailNumber.Text, DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "document_name", Me.txtDocumentName.Text, DBCommon.DBTypeEnum.Memo)
            DBCommon.SetDbValue(_mailInRow, "sender", linkSender.txtText.Text, DBCommon.DBTypeEnum.Memo)
            ' The contact link holds only while the text equals the contact's full name. For
            ' example, a contact shown by its short name has text that differs from its full name,
            ' so contact_id is set to null.
            If _contactInfo IsNot Nothing Then
                If ContactBO.GetFullName(_contactInfo) = linkSender.txtText.Text Then
                    DBCommon.SetDbValue(_mailInRow, "contact_id", _contactInfo.contact_id.ToString, DBCommon.DBTypeEnum.Guid)
                Else
                    _mailInRow.Setcontact_idNull()
                End If
            End If

            If IsReply Then
                DBCommon.SetDbValue(_mailInRow, "number_reply", String.Empty, DBCommon.DBTypeEnum.Memo)
            Else
                DBCommon.SetDbValue(_mailInRow, "number_reply", _selectSearchReply.ComboBox.Text, DBCommon.DBTypeEnum.Memo)
            End If

            DBCommon.SetDbValue(_mailInRow, "type_reply", CStr(comboTypeRequest.SelectedValue), DBCommon.DBTypeEnum.Int)

            If IsReply Then
                _mailInRow.Setreply_idNull()
            Else
                ' A selected outgoing item links the row and marks it linked; without a selection,
                ' a False link flag clears reply_id.
                Dim selSearch As SelectSearch = DirectCast(_selectSearchReply.ComboBox.SelectedItem, SelectSearch)
                If selSearch IsNot Nothing Then
                    DBCommon.SetDbValue(_mailInRow, "reply_id", selSearch.Item("mail_id").ToString, DBCommon.DBTypeEnum.Guid)
                    _hasInMailSection = True
                End If
            End If

            If Not _hasInMailSection Then
                _mailInRow.Setreply_idNull()
            End If
            ' An invalid or empty date box stores null instead of the text.
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(_mailInRow, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_mailInRow, "send_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If
            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                DBCommon.SetDbValue(_mailInRow, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.Date)
            Else
                DBCommon.SetDbValue(_mailInRow, "receipt_date", Nothing, DBCommon.DBTypeEnum.Date)
            End If

            DBCommon.SetDbValue(_mailInRow, "include_report", cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Bool)
            DBCommon.SetDbValue(_mailInRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Bool)
            ' Placeholders are stored as empty strings, so the grey hints never reach the
            ' database.
            If txtNotes.Text = FillNotes Then
                DBCommon.SetDbValue(_mailInRow, "notes", String.Empty, DBCommon.DBTypeEnum.Memo)
            Else
                DBCommon.SetDbValue(_mailInRow, "notes", txtNotes.Text, DBCommon.DBTypeEnum.Memo)
            End If
            If txtMeasureText.Text = FillMeasureText Then
                DBCommon.SetDbValue(_mailInRow, "report_string", String.Empty, DBCommon.DBTypeEnum.Memo)
            Else
                DBCommon.SetDbValue(_mailInRow, "report_string", txtMeasureText.Text, DBCommon.DBTypeEnum.Memo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty list for an empty path or a missing folder; otherwise one item for each
    ''' file directly in the folder, without subfolders.
    ''' </summary>
    Private Function LoadFiles(folderPath As String) As List(Of ItemListFile)
        Dim lst As New List(Of ItemListFile)
        If Not String.IsNullOrEmpty(folderPath) Then
            Dim dir As New DirectoryInfo(folderPath)
            If dir.Exists Then
                Dim d As FileInfo() = dir.GetFiles
                For Each f As FileInfo In d
                    lst.Add(New ItemListFile(f.FullName))
                Next
            End If
        End If
        Return lst
    End Function

    ''' <summary>
    ''' A contact row shows its short name or full name and is remembered for SaveData; a debtor row
    ''' shows its full name and drops the contact; any other row type leaves the sender empty.
    ''' </summary>
    Private Sub PutContactToForm(ctrl As UCObjectPicker, pickedRow As DataRow) Handles linkSender.Selected
        Dim sInfo As String = String.Empty
        _contactInfo = Nothing
        If TypeOf pickedRow Is ContactDS.ContactRow Then
            Dim cntRow As ContactDS.ContactRow = DirectCast(pickedRow, ContactDS.ContactRow)
            sInfo = ConvertToString(cntRow)
            _contactInfo = cntRow
        ElseIf TypeOf pickedRow Is DeptorDS.DeptorRow Then
            sInfo = DirectCast(pickedRow, DeptorDS.DeptorRow).fullname
            _contactInfo = Nothing
        End If
        linkSender.txtText.Text = sInfo
        IsDataValid()
    End Sub

    ''' <summary>
    ''' Prefers a non-empty short name and falls back to the full name from ContactBO.
    ''' </summary>
    Private Function ConvertToString(ByVal cntRow As ContactDS.ContactRow) As String
        ' Если поле сокращённого имени не пустое, берём его, иначе полное имя
        If cntRow.IsshortnameNull OrElse String.IsNullOrEmpty(cntRow.shortname) Then
            Return ContactBO.GetFullName(cntRow)
        Else
            Return cntRow.shortname
        End If
    End Function

    ''' <summary>
    ''' Clears the items first so Init starts from an empty box, then switches between the list
    ''' without replies and the full list.
    ''' </summary>
    Private Sub cbWithOutReply_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbWithOutReply.CheckedChanged
        _selectSearchReply.ComboBox.Items.Clear()
        If cbWithOutReply.Checked Then
            _selectSearchReply.Init(_replyOutWithoutReplyDS, ReplyFormatTitle, ReplyColumnTitle)
        Else
            _selectSearchReply.Init(_replyDS, ReplyFormatTitle, ReplyColumnTitle)
        End If
    End Sub

    ''' <summary>
    ''' Сохранение входящей корреспонденции
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' Order: permission check, update of the linked outgoing letter, handling of typed but
        ' unselected reply text, log text, final SaveData, persist, log, files, statistics.
        ' Setting DialogResult to None keeps the dialog open.
        Dim isReply As Boolean
        Try
            If Common.g_IsEnterprise AndAlso
            Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _manProcProjectGroup,
            CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
        Catch ex As Exception
            LOGGER.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End Try
        ' Gets the flags captured at load and the current checkbox states; it runs before the
        ' final SaveData, so it sees the row as the last valid edit left it.
        UpdateReplyIncludeReport(_isNewMailIn, _hasInMailSection, _hasInReportItem, _hasInOtherData,
                                 cbInReportMeasures.Checked, cbInReportOtherData.Checked, False)
        isReply = False
        Dim customResult As FormCustomDialog.CustomDialogResults
        If _isNewMailIn OrElse _isUsePreview Then
            ' Text typed into the reply box without choosing an item: the user either saves with
            ' the link emptied (isReply True) or goes back to the form.
            If Not String.IsNullOrEmpty(_selectSearchReply.ComboBox.Text) AndAlso _selectSearchReply.ComboBox.SelectedIndex < 0 Then
                Dim customDialog As New FormCustomDialog("Не выбрано исходящее",
                    "Выберите исходящее из выпадающего списка или оставьте поле ""Исходящее"" пустым",
                    "Сохранить и оставить поле пустым", "Вернуться на форму исходящего",
                    SystemIcons.Information, 545, 0, True, True)
                customDialog.ShowDialog(Me)
                customResult = customDialog.CustomDialogResult
                If customResult = FormCustomDialog.CustomDialogResults.First Then
                    isReply = True
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If
            ' A new letter or preview logs a full description, while an existing one logs only its
            ' differences from the snapshot; both read the controls before SaveData.
            _nMsgContent = GetNewMsg()
        Else
            _nMsgContent = GetNotINMessage()
        End If
        ' Сохранение входящей корреспонденции 
        SaveData(sender, e, isReply)
        If _isNewMailIn OrElse _isUsePreview Then
            If _isUsePreview Then
                ' A preview switches to the new row's id here, so the files below are saved into
                ' the new letter's folder.
                _mailInId = _mailInRow.mail_id
            End If
            MailInBO.Create(_mailDS)
        Else
            MailInBO.Update(_mailDS, Nothing)
        End If
        ' The change log is written only when logging is enabled and the licence sets no debtor limit.
        If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then
            Logs()
        End If
        ' Files go into the mail folder, which is created if needed; the list is then cleared,
        ' which lets the closing handler update the pinned-file flag.
        For Each listFile As ItemListFile In _listItemListFile
            listFile.Save(GetMailFolder(True))
        Next
        _listItemListFile.Clear()
        ' One statistic for every newly created letter and one when the other-data flag was
        ' switched on in this session.
        Dim controller As MainMenuController = CType(GARTAROBaseController.Instance, MainMenuController)
        If _isNewMailIn Then
            controller.SendDatamartStatistic(DMStatisticSections.MailIn)
        End If
        If Not _refValueInReportOtherData AndAlso cbInReportOtherData.Checked Then
            controller.SendDatamartStatistic(DMStatisticSections.MailInReportOtherData)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the linked outgoing letters in step with this letter's report flags; isSilent is not
    ''' read. The first block handles the other-data flag being switched off. The second handles a
    ''' new letter switching a flag on.
    ''' </summary>
    Private Sub UpdateReplyIncludeReport(isNew As Boolean, hasReply As Boolean, hadInReport As Boolean,
                                         hadInOtherData As Boolean, inReport As Boolean, inOtherData As Boolean,
                                         isSilent As Boolean)
        ' And binds tighter than AndAlso: this runs only for an existing, unlinked letter whose
        ' other-data flag went from on to off. It updates every outgoing row in _replyDS whose
        ' reply_id points back at this letter.
        If hadInOtherData And Not inOtherData AndAlso Not isNew AndAlso Not hasReply Then
            Dim linkedRows As List(Of MailOutDS.MailOutRow) =
                _replyDS.MailOut.Where(Function(outRow) Not outRow.Isreply_idNull AndAlso outRow.reply_id = _mailInRow.mail_id).ToList
            If linkedRows IsNot Nothing AndAlso linkedRows.Count > 0 Then
                Dim message As String = String.Empty
                ' Exactly one of the two messages fits, singular or plural by the number of linked
                ' rows.
                If linkedRows.Count = 1 Then
                    message = "Внимание! Связанное исходящее не отобразится в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                End If
                If linkedRows.Count > 1 Then
                    message = "Внимание! Связанные исходящие не отобразятся в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                End If
                If Not String.IsNullOrEmpty(message) Then
                    Alert.Info(Me, message)
                End If
                For Each mailOutRow As MailOutDS.MailOutRow In linkedRows
                    DBCommon.SetDbValue(mailOutRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Bool)
                Next
                MailOutBO.Update(_replyDS, Nothing)
            End If
        End If
        ' And binds tighter than Or, so this reads (flag newly on for other data) or (flag newly
        ' on for measures). For example, a new letter with measures switched from False to True
        ' enters.
        If Not hadInOtherData And inOtherData Or Not hadInReport And inReport Then
            If isNew Then
                If hasReply Then
                    Dim reply As MailOutDS.MailOutRow = _replyDS.MailOut.FirstOrDefault(Function(outRow) outRow.mail_id = _mailInRow.reply_id)
                    ' The outgoing letter is changed only when it had neither flag; then the user
                    ' is warned, both flags are copied and the letter is saved.
                    If reply IsNot Nothing AndAlso (Not reply.include_report And Not reply.include_report_other_data) Then
                        Dim warning As String = String.Empty
                        If inReport And Not inOtherData Then
                            warning = WarningAboutIncludeReport
                        End If
                        If Not inReport And inOtherData Then
                            warning = WarningAboutIncludeReportOtherData
                        End If
                        If inReport And inOtherData Then
                            warning = WarningAboutIncludeReportWhenBothIsSet
                        End If
                        If Not String.IsNullOrEmpty(warning) Then
                            Alert.Info(Me, warning)
                        End If
                        DBCommon.SetDbValue(reply, "include_report", inReport.ToString, DBCommon.DBTypeEnum.Bool)
                        DBCommon.SetDbValue(reply, "include_report_other_data", inOtherData.ToString, DBCommon.DBTypeEnum.Bool)
                        ' Empty report wording on the outgoing letter is generated from its type,
                        ' with 0 when the type is null, plus its sender and document name; a
                        ' result equal to the placeholder text is not stored.
                        If MailMeasureHelper IsNot Nothing AndAlso String.IsNullOrEmpty(reply.report_string) Then
                            Dim requestType As String = "0"
                            If Not reply.Istype_requestNull Then
                                requestType = reply.type_request
                            End If
                            Dim description As String = MailMeasureHelper.BuildRequestDescription(
                                CType(CInt(requestType), DBCommon.RequestTypeEnum), reply.sender, reply.document_name,
                                RequestDescriptionBuilder.DebtorRelation.None, False, False)
                            If description <> FillMeasureText Then
                                DBCommon.SetDbValue(reply, "report_string", description, DBCommon.DBTypeEnum.Memo)
                            End If
                        End If
                        MailOutBO.Update(_replyDS, Nothing)
                    End If
                Else
                    Dim reportString As String = String.Format("получено {0} от {1}", _mailInRow.document_name, _mailInRow.sender)
                    DBCommon.SetDbValue(_mailInRow, "report_string", reportString, DBCommon.DBTypeEnum.Memo)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caption for the claim picker; the receipt date is appended only when its box holds a valid
    ''' date.
    ''' </summary>
    Private Function GetLabelInfo() As String
        Return $"Создано на основе входящего № {txtMailNumber.Text} от {linkSender.txtText.Text} " &
        $"{If(Validation.ValidationContext.DateIsValid(mtbReceiptDate, False), mtbReceiptDate.Text, String.Empty)}"
    End Function

    ''' <summary>
    ''' Hides the multiple-add, penalties and message-link controls on the claim form opened from
    ''' this letter.
    ''' </summary>
    Private Shared Function GetContextMenuActions() As CreditorClaimForm2.SettingFlagsHolder
        Dim hide As New CreditorClaimForm2.SettingFlagsHolder
        hide.AddFlag(CreditorClaimForm2.FormHideFlags.HideMultiplyAddButton)
        hide.AddFlag(CreditorClaimForm2.FormHideFlags.HidePenaltiesButton)
        hide.AddFlag(CreditorClaimForm2.FormHideFlags.HideEfrsbMsgLink)
        Return hide
    End Function

    ''' <summary>
    ''' Сохранение и переход к вводу данных
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        Dim idxTypeReply As Integer
        Try
            If Common.g_IsEnterprise AndAlso
            Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _manProcProjectGroup,
            CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
        Catch ex As Exception
            LOGGER.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End Try
        ' Runs the whole save path first and continues only if it left DialogResult as OK; a
        ' refused permission or a return to the form stops here.
        Me.btnOk.PerformClick()
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' Запускаем форму перехода по типу запроса
        idxTypeReply = CInt(comboTypeRequest.SelectedValue)

        ' Each request-type value opens its own follow-up form after the dialog is hidden; types 4
        ' and 14 share a form.
        Select Case idxTypeReply
            Case 1
                Hide()
                Dim debtorForm As New DebtorPropertiesForm(_manProcId)
                debtorForm.tabProps.SelectedTab = debtorForm.tabAccount
                debtorForm.ShowDialog(Me)
            Case 2
                Hide()
                Dim permissionForm As New RegistrationPermissionForm(_manProcId)
                permissionForm.ShowDialog(Me)
            Case 3
                Hide()
                Dim itemTypeId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.Accounts)
                Dim senderName As String = linkSender.txtText.Text

                Dim itemForm As New ItemEditForm(Guid.Empty, itemTypeId, _manProcId, senderName, True, False)
                itemForm.ShowDialog(Me)
            Case 4, 14
                Hide()
                Dim objectForm As New RealEstateObjectForm(_manProcId)
                objectForm.ShowDialog(Me)
            Case 34
                Dim receiptDate As String = If(Validation.ValidationContext.DateIsValid(mtbReceiptDate, False), mtbReceiptDate.Text, String.Empty)
                ' A claim is searched by the letter's contact, or by Guid.Empty when there is
                ' none, with the receipt date only when valid.
                Dim objectCrId As Guid = If(_mailInRow.Iscontact_idNull, Guid.Empty, _mailInRow.contact_id)
                Dim creditorClaim As CreditorRegistryDS.CreditorClaimRow = ClaimDialogs.PickClaimFromQueue(_manProcId,
                    IsBuilderDebtor, objectCrId, Nothing, "", "", receiptDate, False, "", "", GetLabelInfo(),
                    GetContextMenuActions(), Me)
                If creditorClaim IsNot Nothing Then
                    ' After Create, a row still in the Added state would be inserted again;
                    ' accepting it first makes the claim_id change a modification that Update
                    ' writes as an update.
                    If _mailInRow.RowState = DataRowState.Added Then _mailInRow.AcceptChanges()
                    _mailInRow.claim_id = creditorClaim.claim_id
                    MailInBO.Update(_mailDS, Nothing)
                End If
                ' The claim statistic is sent even when no claim was picked, and the form then
                ' closes.
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.CreditorClaim)
                Me.Close()
        End Select

        ' Every path, including unmatched types, ends by hiding the form.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Document-name autofill works from a selected type above index 0. An empty name takes the
    ''' type label. A name found inside any label, such as a label filled in earlier, is replaced
    ''' silently. Any other name is replaced only if the user agrees.
    ''' </summary>
    Private Sub comboTypeRequest_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboTypeRequest.SelectedIndexChanged
        If comboTypeRequest.SelectedIndex > 0 Then
            If String.IsNullOrEmpty(txtDocumentName.Text) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Not String.IsNullOrEmpty(LetterCatalog.ResponseLabels.FirstOrDefault(Function(label) label.Value.Contains(txtDocumentName.Text)).Value) Then
                txtDocumentName.Text = comboTypeRequest.Text
            ElseIf Alert.YesNo(Me, "Заполнить поле ""Наименование"" в соответствии с указанным типом ответа?") Then
                txtDocumentName.Text = comboTypeRequest.Text
            End If
        End If
        ' The sender lookup filter follows the type: tax, commissioner or bank contacts for values
        ' 1 to 3, each with plain contacts, and the creditors-contacts-debtors suite for any other
        ' value.
        Dim requestType As Integer = CInt(comboTypeRequest.SelectedValue)
        Dim lookup As LookupSettings
        Select Case requestType
            Case 1
                lookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.Single)
            Case 2
                lookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.Single)
            Case 3
                lookup = New LookupSettings("Выбор адресата", New LookupFilter() {LFilters.ContactsBank, LFilters.Contacts}, TypeLookup.Single)
            Case Else
                lookup = New LookupSettings("Выбор адресата", LSuiteFilters.CreditorsContactsAndDebtors, TypeLookup.Single)
        End Select
        linkSender.Init(lookup, False)
        SetBtnSetEmptyReplyText()
    End Sub

#Region "Методы для похода"

    ''' <summary>
    ''' Read by the caller after the dialog to find the created or edited letter.
    ''' </summary>
    Public Function GetMailId() As Guid
        Return _mailInId
    End Function

    ''' <summary>
    ''' Builds the change-log text of an existing letter by comparing each control with the
    ''' snapshot. An unchanged field is restated, and a changed one becomes "с old на new" and sets
    ''' _nMsgValueChanged. Without a snapshot it returns an empty string.
    ''' </summary>
    Private Function GetNotINMessage() As String
        Dim sRet As String = String.Empty
        If _tempDS IsNot Nothing AndAlso _tempDS.MailIn.Count > 0 Then
            Dim MailInRow As MailDS.MailInRow = _tempDS.MailIn(0)
            If MailInRow.mail_number.Equals(txtMailNumber.Text) Then
                sRet += "Номер вх. " + txtMailNumber.Text
            Else
                sRet += "Изменен номер вх. с " + MailInRow.mail_number + " на " + txtMailNumber.Text
                _nMsgValueChanged = True
            End If

            If MailInRow.document_name.Equals(txtDocumentName.Text) Then
                sRet += ", " + txtDocumentName.Text
            Else
                sRet += ", изменено название с " + MailInRow.document_name + " на " + txtDocumentName.Text
                _nMsgValueChanged = True
            End If

            If MailInRow.sender.Equals(linkSender.txtText.Text) Then
                sRet += ", отправитель " + linkSender.txtText.Text
            Else
                sRet += ", изменен отправитель с " + MailInRow.sender + " на " + linkSender.txtText.Text
                _nMsgValueChanged = True
            End If

            ' Date cases: both valid and equal restates the date; stored and valid but different
            ' is a change; an invalid box with a stored date is a clearing; an invalid box with no
            ' stored date adds nothing; the remaining case (valid box, no stored date) is an
            ' addition.
            If Validation.ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not MailInRow.Issend_dateNull AndAlso
                MailInRow.send_date.ToShortDateString = mtbSendDate.Text Then
                sRet += ", дата отправления " + mtbSendDate.Text
            ElseIf Not MailInRow.Issend_dateNull AndAlso Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                sRet += ", изменена дата отправления с " + MailInRow.send_date.ToShortDateString + " на " _
                & mtbSendDate.Text
                _nMsgValueChanged = True
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then
                If Not MailInRow.Issend_dateNull Then
                    sRet += ", очищена дата отправления " + MailInRow.send_date.ToShortDateString
                    _nMsgValueChanged = True
                End If
            Else
                sRet += ", добавлена дата отправления " + mtbSendDate.Text
                _nMsgValueChanged = True
            End If

            If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) AndAlso Not MailInRow.Isreceipt_dateNull AndAlso
                MailInRow.receipt_date.ToShortDateString = mtbReceiptDate.Text Then
                sRet += ", дата получения " + mtbReceiptDate.Text
            ElseIf Not MailInRow.Isreceipt_dateNull AndAlso Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                sRet += ", изменена дата получения с " + MailInRow.receipt_date.ToShortDateString + " на " _
                & mtbReceiptDate.Text
                _nMsgValueChanged = True
            ElseIf Not Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                If Not MailInRow.Isreceipt_dateNull Then
                    sRet += ", очищена дата получения " + MailInRow.receipt_date.ToShortDateString
                    _nMsgValueChanged = True
                End If
            Else
                sRet += ", добавлена дата получения " + mtbReceiptDate.Text
                _nMsgValueChanged = True
            End If

            ' The report wording is compared only while the measures flag is checked; going to the
            ' placeholder counts as clearing, but only when something was stored.
            If cbInReportMeasures.Checked Then
                If MailInRow.include_report = False Then
                    sRet += ", установлен признак отображения в отчёте"
                    _nMsgValueChanged = True
                End If

                If txtMeasureText.Text <> MailInRow.report_string Then
                    If txtMeasureText.Text = FillMeasureText Then
                        If Not String.IsNullOrEmpty(MailInRow.report_string) Then
                            sRet += ", очищена формулировка для отчёта"
                        End If
                    ElseIf String.IsNullOrEmpty(MailInRow.report_string) Then
                        sRet += ", добавлена формулировка для отчёта: """ + txtMeasureText.Text + """"
                    Else
                        sRet += ", изменена формулировка для отчёта с """ + MailInRow.report_string + """ на """ _
                        & txtMeasureText.Text & """"
                    End If
                    _nMsgValueChanged = True
                End If

            End If

            If False = cbInReportMeasures.Checked AndAlso True = MailInRow.include_report Then
                sRet += ", снят признак отображения в отчёте"
                _nMsgValueChanged = True
            End If

            If cbInReportOtherData.Checked AndAlso False = MailInRow.include_report_other_data Then
                sRet += ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
                _nMsgValueChanged = True
            End If

            If False = cbInReportOtherData.Checked AndAlso True = MailInRow.include_report_other_data Then
                sRet += ", снят признак отображения в отчeте АУ в разделе ""Журнал вх/исх"""
                _nMsgValueChanged = True
            End If

            ' Notes reset to the placeholder count as cleared only if stored notes existed; any
            ' other difference is an addition or a change.
            If txtNotes.Text <> MailInRow.notes Then
                If txtNotes.Text = FillNotes Then
                    If Not String.IsNullOrEmpty(MailInRow.notes) Then
                        sRet += ", очищены заметки: """ + MailInRow.notes + """"
                        _nMsgValueChanged = True
                    End If
                Else
                    If String.IsNullOrEmpty(MailInRow.notes) Then
                        sRet += ", добавлены заметки: """ + txtNotes.Text + """"
                    Else
                        sRet += ", изменены заметки с """ + MailInRow.notes + """ на """ + txtNotes.Text + """"
                    End If

                    _nMsgValueChanged = True
                End If
            End If

            ' Attachments added or deleted in this session are always reported and always count as
            ' a change.
            If Not _docStrAdd.Equals(String.Empty) Then
                sRet += ", добавлено вложение: " + _docStrAdd
                _nMsgValueChanged = True
            End If

            If Not _docStrDeleted.Equals(String.Empty) Then
                sRet += ", удалено вложение: " + _docStrDeleted
                _nMsgValueChanged = True
            End If

        End If
        Return sRet

    End Function

    ''' <summary>
    ''' Describes a new letter field by field; it always marks the log as changed and skips empty
    ''' fields, invalid dates and placeholder texts.
    ''' </summary>
    Private Function GetNewMsg() As String
        Dim sRet As String = String.Empty

        _nMsgValueChanged = True
        If txtMailNumber.Text <> String.Empty Then _
        sRet += "Номер вх. " + txtMailNumber.Text

        If txtDocumentName.Text <> String.Empty Then _
        sRet += ", " + txtDocumentName.Text

        If linkSender.txtText.Text <> String.Empty Then _
        sRet += ", отправитель " + linkSender.txtText.Text

        If Validation.ValidationContext.DateIsValid(mtbSendDate, False) Then _
        sRet += ", дата отправки " + mtbSendDate.Text

        If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then _
        sRet += ", дата получения " + mtbReceiptDate.Text

        If txtNotes.Text <> String.Empty AndAlso txtNotes.Text <> FillNotes Then
            sRet += ", заметки: """ + txtNotes.Text + """"
        End If

        If cbInReportMeasures.Checked Then
            sRet += ", установлен признак отображения в отчёте"
            If txtMeasureText.Text <> String.Empty AndAlso txtMeasureText.Text <> FillMeasureText Then
                sRet += ", формулировка для отчёта: """ + txtMeasureText.Text + """"
            End If
        End If

        If cbInReportOtherData.Checked Then
            sRet += ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
        End If

        If Not String.IsNullOrEmpty(_docStrAdd) Then
            sRet += ", добавлено вложение: " + _docStrAdd
            _nMsgValueChanged = True
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Writes one log entry for the row only when a change was detected.
    ''' </summary>
    Private Sub Logs()
        If _nMsgValueChanged Then
            Dim cLogctrl As New LogsController
            cLogctrl.AddLogsToRow(_mailInRow, _logHeader, _nMsgContent, GartaroState.CurrentUser.Id, _manProcId)
            cLogctrl.SaveLogsToDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Fills the report wording with a standard no-data sentence. A sender containing "гварди" in
    ''' any letter case gets the firearms sentence whatever the type; otherwise the type decides,
    ''' with a spouse variant when _isResponceMortage is set.
    ''' </summary>
    Private Sub btnSetEmptyReplyText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetEmptyReplyText.Click
        If linkSender.txtText.Text.ToLower.Contains("гварди") Then
            SetTextInReportOnClick(InReportRHeader + "должник как владелец гражданского оружия не значится.")
            Exit Sub
        End If

        Select Case CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum)
            Case DBCommon.RequestTypeEnum.Confirm_availability_of_funds
                SetTextInReportOnClick(InReportRHeader + "договоры займа и договоры хранения вещей в отношении должника не заключались.")
            Case DBCommon.RequestTypeEnum.request_for_unemployment
                SetTextInReportOnClick(InReportRHeader + "пособие по безработице должнику не выплачивается.")
            Case DBCommon.RequestTypeEnum.Request_for_lease
                If _isResponceMortage Then
                    SetTextInReportOnClick(InReportRHeader + String.Format("в отношении {0} должника имущество НЕ ЗАРЕГИСТРИРОВАНО.", IIf(DebtorRow.sex, "супруги",
                    "супруга")))
                Else
                    SetTextInReportOnClick(InReportRHeader + "договоры аренды имущества в отношении должника не заключались.")
                End If
            Case DBCommon.RequestTypeEnum.Request_for_account
                ' This type gets only the bare header.
                SetTextInReportOnClick(InReportRHeader + "")
            Case DBCommon.RequestTypeEnum.Request_for_Bank
                SetTextInReportOnClick(InReportRHeader + "отсутствуют сведения об открытых/закрытых счетах должника.")
            Case DBCommon.RequestTypeEnum.get_service_security_or_accounting_records_trasfer_right_to_securities
                SetTextInReportOnClick(
                    InReportRHeader +
                    "услуги по хранению сертификатов ценных бумаг или учету и переходу прав на ценные бумаги не оказывались.")
            Case DBCommon.RequestTypeEnum.get_service_keeping_shareholder_register_for_Emitent_shares_of_a_Debtor
                SetTextInReportOnClick(InReportRHeader + "услуги по ведению и хранению реестра акционеров в отношении акций должника не оказывались.")
            Case Else
                If _isResponceMortage Then
                    SetTextInReportOnClick(InReportRHeader + String.Format("в отношении {0} должника имущество НЕ ЗАРЕГИСТРИРОВАНО.", IIf(DebtorRow.sex, "супруги",
                    "супруга")))
                Else
                    SetTextInReportOnClick(InReportRHeader +
                        "в отношении должника имущество НЕ ЗАРЕГИСТРИРОВАНО.")
                End If

        End Select
    End Sub

    Private Sub SetTextInReportOnClick(standardText As String)
        ' Empty text is replaced, and text equal to standardText, ignoring case and surrounding
        ' spaces, is left alone. The placeholder and the bare header are replaced without asking.
        ' Any other text needs confirmation.
        If Not String.IsNullOrEmpty(txtMeasureText.Text.Trim) AndAlso txtMeasureText.Text.Trim.ToLower <> standardText.ToLower Then
            If txtMeasureText.Text = FillMeasureText Then
                txtMeasureText.Text = standardText
                txtMeasureText.ForeColor = Control.DefaultForeColor
                SelecttextBoxMeasureInReport()
                Exit Sub
            ElseIf txtMeasureText.Text.Trim <> InReportRHeader.Trim Then
                If Not Alert.YesNo(Me, "Заменить текст стандартной формулировкой?") Then
                    Exit Sub
                End If
            End If
        End If
        ' Skips writing when the text already equals the standard one, ignoring case and
        ' surrounding spaces.
        If txtMeasureText.Text.Trim.ToLower <> standardText.ToLower Then
            txtMeasureText.Text = standardText
            SelecttextBoxMeasureInReport()
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret at the start of the placeholder instead of selecting it.
    ''' </summary>
    Private Sub GetReportAyCursor(ByVal sender As Object, ByVal e As EventArgs) Handles txtMeasureText.GotFocus
        If txtMeasureText.Text = FillMeasureText Then
            txtMeasureText.Select(0, 0)
        End If
    End Sub

    Private Sub GetReportAyNoteCursor(ByVal sender As Object, ByVal e As EventArgs) Handles txtNotes.GotFocus
        If txtNotes.Text = FillNotes Then
            txtNotes.Select(0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the box empty brings back the grey placeholder.
    ''' </summary>
    Private Sub txtMeasureText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtMeasureText.LostFocus
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = FillMeasureText
            txtMeasureText.ForeColor = Color.Gray
        End If
    End Sub

    Private Sub txtNotes_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtNotes.LostFocus
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = FillNotes
            txtNotes.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' The first key pressed on the grey placeholder clears it. Both the text and the grey colour
    ''' must match, so typed text that equals the placeholder in normal colour is kept.
    ''' </summary>
    Private Sub txtMeasureText_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtMeasureText.KeyDown
        If txtMeasureText.Text = FillMeasureText AndAlso
        txtMeasureText.ForeColor = Color.Gray Then
            txtMeasureText.Text = String.Empty
            txtMeasureText.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    Private Sub txtNotes_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtNotes.KeyDown
        If txtNotes.Text = FillNotes AndAlso txtNotes.ForeColor = Color.Gray Then
            txtNotes.Text = String.Empty
            txtNotes.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    ''' <summary>
    ''' Focuses the report box with the caret at the start of the placeholder or at the end of real
    ''' text, with nothing selected.
    ''' </summary>
    Private Sub SelecttextBoxMeasureInReport()
        txtMeasureText.Focus()
        txtMeasureText.Select()
        If txtMeasureText.Text = FillMeasureText Then
            txtMeasureText.SelectionStart = 0
        Else
            txtMeasureText.SelectionStart = txtMeasureText.Text.Length
        End If
        txtMeasureText.SelectionLength = 0
    End Sub

    Private Sub SelecttextBoxNotesInReport()
        txtNotes.Focus()
        txtNotes.Select()
        If txtNotes.Text = FillNotes Then
            txtNotes.SelectionStart = 0
        Else
            txtNotes.SelectionStart = txtNotes.Text.Length
        End If
        txtNotes.SelectionLength = 0
    End Sub

    Private Sub SetInReportText()
        Dim requestType As DBCommon.RequestTypeEnum = CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum)
        Select Case requestType
            Case DBCommon.RequestTypeEnum.Request_for_Bank
                If txtMeasureText.Text = FillMeasureText Then txtMeasureText.Text = String.Empty
                txtMeasureText.Text += "представлены сведения об открытых/закрытых счетах должника. Остаток денежных средств на счетах должника на дату запроса составляет____ руб. Выписки по банковским счетам (не) предоставлены."

            Case DBCommon.RequestTypeEnum.CreditorClaim
                Dim cName As String = StringUtils.GetTextToPadezh(linkSender.txtText.Text, Padezh.Rod)
                txtMeasureText.Text =
                    String.Format("получено заявление о включении в реестр требований кредиторов от {0}", cName)
            Case Else
                If _hasInMailSection Then
                    txtMeasureText.Text = InReportRHeader
                Else
                    txtMeasureText.Text = String.Format("получено {0} от {1}", txtDocumentName.Text, linkSender.txtText.Text)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' An empty date mask shows as "  .  ."; the caret is moved to the start through BeginInvoke so
    ''' this runs after the control's own Enter handling.
    ''' </summary>
    Private Sub OnClickMaskedText(sender As MaskedTextBox, e As EventArgs) Handles mtbSendDate.Enter, mtbReceiptDate.Enter
        Dim maskedField As MaskedTextBox = sender
        If maskedField.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() maskedField.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Runs only when there is a letter id and no unsaved session files; it records whether the
    ''' list box still holds any file.
    ''' </summary>
    Private Sub FormMailInProps_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        If Not _mailInId = Guid.Empty AndAlso Not _listItemListFile.Any Then
            MailInBO.UpdateHasPinnedFile(_mailInId, (lstItems.Items.Count > 0), Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Folder of this letter inside the procedure; with create False it may not exist, and
    ''' LoadFiles then returns nothing.
    ''' </summary>
    Private Function GetMailFolder(Optional create As Boolean = False) As String
        Return MailFolderLocator.GetOrCreateMailFolder(_manProcId, _mailInId, DBCommon.MailTypeEnum.MailIn, create)
    End Function
#End Region

    ''' <summary>
    ''' Both checkbox handlers refresh whether the wording is editable; when a flag is on and the
    ''' wording is empty or the placeholder, they generate it and focus the box.
    ''' </summary>
    Private Sub SetReportTextToIncludeReport(sender As Object, e As EventArgs) Handles cbInReportMeasures.CheckedChanged
        SetVisibilityTxtMeasureText()
        If cbInReportMeasures.Checked Or cbInReportOtherData.Checked Then
            If txtMeasureText.Text = String.Empty OrElse txtMeasureText.Text = FillMeasureText Then
                txtMeasureText.ForeColor = Control.DefaultForeColor()
                SetInReportText()
                SelecttextBoxMeasureInReport()
            End If
        End If
    End Sub

    Private Sub SetReportTextToIncludeReportOtherData(sender As Object, e As EventArgs) Handles cbInReportOtherData.CheckedChanged
        SetVisibilityTxtMeasureText()
        If cbInReportMeasures.Checked Or cbInReportOtherData.Checked Then
            If txtMeasureText.Text = String.Empty OrElse txtMeasureText.Text = FillMeasureText Then
                txtMeasureText.ForeColor = Control.DefaultForeColor()
                SetInReportText()
                SelecttextBoxMeasureInReport()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click that checks the box moves focus to the wording, but only while it is editable.
    ''' </summary>
    Private Sub cbInReportMeasures_Click(sender As Object, e As EventArgs) Handles cbInReportMeasures.Click
        If Not txtMeasureText.ReadOnly And cbInReportMeasures.Checked Then
            SelecttextBoxMeasureInReport()
        End If
    End Sub

    ''' <summary>
    ''' The wording is editable when measures are checked, or when other data is checked and the
    ''' mail section is shown; in every other case it and the empty-reply button are disabled.
    ''' </summary>
    Private Sub SetVisibilityTxtMeasureText()
        Dim flag As Boolean = _showMailsSection And cbInReportOtherData.Checked
        If cbInReportMeasures.Checked Or flag Then

            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True

            'если не отражаем меры - то кнопка не работает
            btnSetEmptyReplyText.Enabled = True
        ElseIf Not cbInReportMeasures.Checked And Not flag Then
            txtMeasureText.ReadOnly = True
            txtMeasureText.Enabled = False
            btnSetEmptyReplyText.Enabled = False
        End If
    End Sub

    Private Sub cbInReportOtherData_Click(sender As Object, e As EventArgs) Handles cbInReportOtherData.Click
        If Not txtMeasureText.ReadOnly And cbInReportOtherData.Checked Then
            SelecttextBoxMeasureInReport()
        End If
    End Sub

    ''' <summary>
    ''' Value 3 gets the no-accounts caption; every other value gets the property-not-registered
    ''' caption.
    ''' </summary>
    Private Sub SetBtnSetEmptyReplyText()
        Dim requestType As Integer = CInt(comboTypeRequest.SelectedValue)
        If requestType = 3 Then
            btnSetEmptyReplyText.Text = "Сведений о счетах нет"
        Else
            btnSetEmptyReplyText.Text = "Имущество не зарегистрировано"
        End If
    End Sub

    ''' <summary>
    ''' The link to the creditor claim made from this letter shows only while there is one.
    ''' </summary>
    Private Sub SetCreditorClaimLabel()
        ' Refreshed on every IsDataValid call, so it follows claim_id as the row changes.
        linkCreditorClaim.Visible = _mailInRow IsNot Nothing AndAlso Not _mailInRow.Isclaim_idNull() AndAlso _mailInRow.claim_id <> Guid.Empty
    End Sub

    ''' <summary>
    ''' Opens the linked claim with the same hidden controls as the claim picker.
    ''' </summary>
    Private Sub linkCreditorClaim_Click(sender As Object, e As EventArgs) Handles linkCreditorClaim.Click
        ClaimDialogs.ShowClaimDialog(_manProcId, _mailInRow.claim_id, GetContextMenuActions(), Me)
    End Sub
End Class

End Namespace
