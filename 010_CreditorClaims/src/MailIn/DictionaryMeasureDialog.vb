' Edits one outgoing mail record of a managed procedure. On load it builds a fresh row (for a new
' record or a registry copy) or reads an existing one, loads incoming mail for the reply picker
' and fills the controls. Control events then revalidate the form and copy values back into the
' row. OK checks permissions, updates linked incoming mail, builds log text, creates or updates
' the record, and writes queued attachments to the mail's folder. Handlers share _mailOutRow as
' the single edited row and _attachedFiles as the queue of files not yet written.
Imports System.IO
Imports System.Globalization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace MailIn
Public Class DictionaryMeasureDialog

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DictionaryMeasureDialog))

#Region "Атрибуты"

    ''' <summary>
    ''' Display template for each incoming mail in the reply picker. Placeholders {0} to {3} are
    ''' filled in order from ReplyColumnTitle: mail number, document name, receipt date and sender.
    ''' </summary>
    Private ReadOnly Property ReplyFormatTitle As String
        Get
            Return "№ {0}. {1} от {2} {3}"
        End Get
    End Property
    Private _replyColumnTitle As String()
    ''' <summary>
    ''' Built on first read and cached in _replyColumnTitle. The column order must match the
    ''' placeholder indexes in ReplyFormatTitle.
    ''' </summary>
    Private ReadOnly Property ReplyColumnTitle As String()
        Get
            If (_replyColumnTitle Is Nothing) Then
                _replyColumnTitle = New String() {
                    "mail_number",
                    "document_name",
                    "receipt_date",
                    "sender"
                }
            End If
            Return _replyColumnTitle
        End Get
    End Property

    Private ReadOnly _deptorId As Guid
    Private ReadOnly _manProcId As Guid
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _parentProcedureId As Guid ' parent_procedure_id
    ''' <summary>
    ''' Starts as the id passed in. A new record takes the new row's id during Load, and a registry
    ''' copy takes it in btnOk_Click. The attachments folder, the permission checks in lblAdd_Click
    ''' and GetMailId all follow this value.
    ''' </summary>
    Private _mailId As Guid
    Private _migrationBase As Guid
    Private ReadOnly _isNew As Boolean
    ''' <summary>
    ''' The single row of _mailOutDS that the handlers read and write. It is set in
    ''' FormMailOutProps_Load; GenerateMeasureText is written to cope with it being Nothing and uses
    ''' 0 for the report type in that case.
    ''' </summary>
    Private _mailOutRow As MailOutDS.MailOutRow
    Private _mailOutDS As MailOutDS
    ' Хранит данные о записи до внесения изменений. Используется для построения строки изменений в логах.
    Private _originalMailOutDS As MailOutDS

    ' Для заполнения combobox
    Private _mailInAll As New MailDS
    ''' <summary>
    ''' _mailInAll backs the picker when a reply is already stored or cbWithOutReply is cleared;
    ''' _mailInWithoutReply backs it otherwise. UpdateRelatedMailIn finds and saves linked incoming
    ''' rows through _mailInAll, so an incoming mail outside that set is not updated.
    ''' </summary>
    Private _mailInWithoutReply As New MailDS

    ''' <summary>
    ''' A non-empty value is the id of the incoming mail this outgoing mail answers. Load uses it to
    ''' set _hasReply, store reply_id on the row and preselect that mail in the picker.
    ''' </summary>
    Private _migrationDB As Guid = System.Guid.Empty
    ''' <summary>
    ''' Set when a postal expense transaction is registered during this session, so btnCancel_Click
    ''' offers to delete it.
    ''' </summary>
    Private _transactionCreated As Boolean = False

    ' Хранит все прикреплённые файлы
    Private _attachedFiles As New List(Of ItemListFile)
    ' выбрано значение "Входящее" в выпадающем списке 
    Private _fillFromMailInEnabled As Boolean = True
    ' классификация исходящего: реестр поступлений
    Private _isRegistry As Boolean = False
    ' исходящее вложено в ИА
    Private _isInAction As Boolean = False
    ''' <summary>
    ''' Values as shown after FillControls. btnOk_Click compares against them so that statistics are
    ''' sent only when the other-data flag or the comment is newly set.
    ''' </summary>
    Private _oldIncludeOtherData As Boolean = False
    Private _oldRussianPostComment As String = String.Empty

    Const NotificationDocumentName As String = "Уведомление должника о последствиях введения процедуры"

    ''' <summary>
    ''' _logAction is fixed in the constructor, and only when logging is enabled. _logChanges is
    ''' built in btnOk_Click, and SaveLog passes both to LogsController.
    ''' </summary>
    Private _logAction As String = String.Empty

    Private _logChanges As String = String.Empty
    ' хранит строку об отплаченных файлах (формируется из строк, содержащих добавляемые файлы)
    Private _addedFilesLog As String = String.Empty
    'хранит строку об удаляемых файлов 
    Private _deletedFilesLog As String = String.Empty
    'хранит информацию о том, изменились ли данные об объекте
    Private _isChanged As Boolean = False

    ''' <summary>
    ''' Each placeholder is shown in gray in an empty box and is never stored: UpdateRowFromControls
    ''' writes an empty string instead. The comparisons below use the same texts as literals, so any
    ''' change to these texts must be copied to every comparison.
    ''' </summary>
    Const NotesPlaceholder As String = "Заметки"
    Const MeasurePlaceholder As String = "Формулировка для отчета АУ"
    Const CommentPlaceholder As String = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России"

    ''' <summary>
    ''' Created in the constructor from the procedure and parent procedure ids. GenerateMeasureText
    ''' uses it to produce the report wording.
    ''' </summary>
    Private _descriptionBuilder As Hashing.RequestDescriptionBuilder
    ''' <summary>
    ''' Loaded only in the enterprise edition. It is the scope passed to every permission check in
    ''' this dialog.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' Comes from a per-procedure-type report setting. When False, FillControls disables the
    ''' other-data box and Load shows the help icon.
    ''' </summary>
    Private ReadOnly _showMailsSection As Boolean = True
    ''' <summary>
    ''' True when the outgoing mail answers an incoming mail, either passed in through migrationDB
    ''' or chosen in the picker. The reply-update part of UpdateRelatedMailIn runs only while this
    ''' is set.
    ''' </summary>
    Private _hasReply As Boolean = False
    ''' <summary>
    ''' Report flags of the row as loaded, captured in Load before any edit. UpdateRelatedMailIn
    ''' compares them with the checkboxes to detect a flag being switched off.
    ''' </summary>
    Private _oldIncludeReport As Boolean
    Private _oldIncludeReportOtherData As Boolean

    Const RelatedMailInWarning As String = "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» у связанного входящего добавится автоматически сгенерированная формулировка."
#End Region

#Region "Открытые методы"
    ''' <summary>
    ''' Takes the first procedure row for manProcId, so the id must refer to an existing procedure.
    ''' An empty mailId means a new record. isRegistry and isInAction still apply to a non-empty id:
    ''' isRegistry makes OK create a row, and isInAction selects the creation wording for the log
    ''' and the creation path in UpdateRelatedMailIn.
    ''' </summary>
    Public Sub New(manProcId As Guid, mailId As Guid, migrationBase As Guid, Optional migrationDB As Guid = Nothing, Optional isRegistry As Boolean = False, Optional isInAction As Boolean = False)
        ' This call is required by the Windows Forms Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AutoScaleDimensions = New Drawing.SizeF(96.0!, 96.0!)
        AutoScaleMode = AutoScaleMode.Dpi

        _manProcId = manProcId
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        _deptorId = procedureRow.deptor_id
        _procedureId = procedureRow.procedure_id
        ' Left as Guid.Empty when the procedure has no parent; the description builder receives it
        ' either way.
        If Not procedureRow.Isp_parent_idNull Then _parentProcedureId = procedureRow.p_parent_id

        _mailId = mailId
        _migrationBase = migrationBase
        _migrationDB = migrationDB

        _isNew = mailId = System.Guid.Empty
        _isRegistry = isRegistry
        _isInAction = isInAction
        ' With logging on, new records and records embedded in an action get the creation wording
        ' and all others the edit wording. With logging off, _logAction stays empty.
        If Settings.Instance.ASaveLog Then
            If _isNew OrElse _isInAction Then
                _logAction = "Создана запись "
            Else
                _logAction = "Изменена запись "
            End If
        End If

        ' The default recipient lookup covers creditors, contacts and debtors.
        ' comboTypeRequest_SelectedIndexChanged swaps it for narrower filters on some request
        ' types.
        linkRecipient.Init(New Lookup.LookupSettings("Выбор адресата", Lookup.LSuiteFilters.CreditorsContactsAndDebtors, Lookup.TypeLookup.Normal), False)

        _descriptionBuilder = New Hashing.RequestDescriptionBuilder(_procedureId, _parentProcedureId)

        If Common.g_IsEnterprise Then _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId)

        ' Each recognised short procedure name reads its own setting for showing the mails section
        ' in the manager's report. Any other procedure hides the include-in-section panel and
        ' forces the flag to False.
        Select Case DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(_procedureId))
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

        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub
    ''' <summary>
    ''' Заполнение полей значениями из объекта связанного входящего
    ''' </summary>
    ''' <param name="row"></param>
    Public Sub FillFromMailIn(row As DataRow)
        ' Raised by the reply search control when an incoming mail is chosen. FillControls turns
        ' the flag off while it sets the picker from stored data, so the stored fields are not
        ' overwritten by the incoming mail's values.
        If Not _fillFromMailInEnabled Then
            ' Заполняем поля только для входящего
            Return
        End If
        ' The sender of the incoming mail becomes the recipient of this outgoing mail.
        linkRecipient.txtText.Text = DBCommon.StringDBValue(row, "sender", DBCommon.DBTypeEnum.String)

        If TypeOf row Is MailDS.MailInRow Then
            Dim mailInRow As MailDS.MailInRow = DirectCast(row, MailDS.MailInRow)

            ' The delivery address comes from the linked contact's postal address. With no
            ' contact, or when the contact is not found, the field keeps its current text.
            If (Not mailInRow.Iscontact_idNull) Then
                Dim contacts As ContactDS = ContactBO.GetById(mailInRow.contact_id, Nothing)
                If contacts.Contact.Count > 0 Then
                    txtDeliveryAddress.Text = ContactBO.GetContactPostAddressFromRow(contacts.Contact(0))
                End If
            End If
            cbInReportMeasures.Checked = mailInRow.include_report
            cbInReportOtherData.Checked = mailInRow.include_report_other_data
            ' Fill applies only the PFU request type, so for any other stored reply type
            ' comboTypeRequest keeps its selection.
            Fill(DBCommon.IntDBValue(mailInRow, "type_reply", 0))
            ' Marks the record as a reply, so that OK copies the other-data flag to this incoming
            ' mail and generates its report string when empty.
            _hasReply = True
        End If
    End Sub
    ''' <summary>
    ''' Заполнение полей значениями для заданного типа письма
    ''' </summary>
    ''' <param name="replyType">Тип письма</param>
    Private Sub Fill(replyType As Integer)
        ' Only the PFU type is copied into comboTypeRequest; every other value leaves the combo as
        ' it is.
        Select Case replyType
            Case DBCommon.RequestTypeEnum.PFU
                comboTypeRequest.SelectedValue = replyType
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' В случае нового исходящего очищаем поля
    ''' </summary>
    Public Sub ClearValue()
        ' Runs when the picker's search text changes and is skipped while FillControls sets the
        ' picker. The combo index is set from the Sended enum value, so the order of RequestLabels
        ' must match the enum for the intended type to be selected.
        If Not _fillFromMailInEnabled Then
            Return
        End If

        linkRecipient.txtText.Text = String.Empty
        comboTypeRequest.SelectedIndex = DBCommon.RequestTypeEnum.Sended
        txtDocumentName.Text = String.Empty
    End Sub

    Private Sub FormMailOutProps_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These events are wired here, before the picker is initialised and given a selection
        ' further down.
        AddHandler ucReplySearch.ChangeSelectItemEvent, AddressOf FillFromMailIn
        AddHandler ucReplySearch.TextChange, AddressOf ClearValue

        comboTypeRequest.Items.Clear()
        comboTypeRequest.DisplayMember = "Value"
        comboTypeRequest.ValueMember = "Key"

        ' New records and registry copies start from a fresh row with defaults. A registry copy
        ' keeps the incoming _mailId for now, so its stored attachments are read from that mail's
        ' folder and queued as files to be saved under the new id on OK.
        If _isNew OrElse _isRegistry Then
            _mailOutDS = New MailOutDS
            _mailOutRow = MailOutBO.NewMailOutRow(_mailOutDS)

            If _isRegistry Then
                _attachedFiles.AddRange(ReadFilesFromFolder(GetAttachmentsFolder(False)))
                lstItems.Items.AddRange(_attachedFiles.ToArray())
            Else
                ' A new record takes the new row's id at once, so the attachments folder and the
                ' permission checks refer to it.
                _mailId = _mailOutRow.mail_id
            End If

            DBCommon.SetDbValue(_mailOutRow, "manproc_id", Util.FormatGuid(_manProcId), DBCommon.DBTypeEnum.Guid)

            ' The next free outgoing number for this procedure is proposed as the default, and the
            ' user can edit it.
            DBCommon.SetDbValue(_mailOutRow, "mail_number", MailOutBO.GetNextMailNumber(_manProcId, Nothing), DBCommon.DBTypeEnum.String)

            DBCommon.SetDbValue(_mailOutRow, "type_request", CStr(DBCommon.RequestTypeEnum.Sended), DBCommon.DBTypeEnum.Int)
            DBCommon.SetDbValue(_mailOutRow, "document_name", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "sender", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "sender_address", String.Empty, DBCommon.DBTypeEnum.String)
            ' The send date defaults to today as a short date string, and the receipt date starts
            ' empty.
            DBCommon.SetDbValue(_mailOutRow, "send_date", Date.Now.ToShortDateString, DBCommon.DBTypeEnum.Datetime)
            DBCommon.SetDbValue(_mailOutRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.Datetime)
            DBCommon.SetDbValue(_mailOutRow, "is_return", CStr(False), DBCommon.DBTypeEnum.Bool)
            DBCommon.SetDbValue(_mailOutRow, "post_track_number", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "transaction_id", Util.FormatGuid(System.Guid.Empty), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(_mailOutRow, "include_report", CStr(False), DBCommon.DBTypeEnum.Bool)
            DBCommon.SetDbValue(_mailOutRow, "include_report_other_data", CStr(False), DBCommon.DBTypeEnum.Bool)
            DBCommon.SetDbValue(_mailOutRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(_mailOutRow, "mail_registry_id", Util.FormatGuid(Guid.Empty), DBCommon.DBTypeEnum.Guid)

            DBCommon.SetDbValue(_mailOutRow, "reply_id", Util.FormatGuid(System.Guid.Empty), DBCommon.DBTypeEnum.Guid)

            ' The row is added to the table only after all defaults are set.
            _mailOutDS.MailOut.AddMailOutRow(_mailOutRow)
        Else
            ' For an existing record the row comes from the database. A copy is kept in
            ' _originalMailOutDS so that BuildChangesLog can compare old and new values on OK.
            _mailOutDS = MailOutBO.GetById(_mailId)
            _mailOutRow = _mailOutDS.MailOut(0)

            _originalMailOutDS = New MailOutDS
            _originalMailOutDS.MailOut.ImportRow(_mailOutRow)
            ' Stored attachments are listed but not added to _attachedFiles, which holds only
            ' files still to be written. lblDelete_Click relies on this to tell a queued file from
            ' a stored one.
            lstItems.Items.AddRange(ReadFilesFromFolder(GetAttachmentsFolder(False)).ToArray())
        End If

        _oldIncludeReport = _mailOutRow.include_report
        _oldIncludeReportOtherData = _mailOutRow.include_report_other_data

        cmbTypeEnvelope.DataSource = New BindingSource(DBCommon.MailOutEnvelopeTypes, Nothing)
        cmbTypeEnvelope.DisplayMember = "Value"
        cmbTypeEnvelope.ValueMember = "Key"

        ' A new record preselects the envelope type last saved, which UpdateRowFromControls stores
        ' in the settings; any other record shows its own value.
        If _isNew AndAlso (Not String.IsNullOrEmpty(Settings.Instance.AMailRegistryTypeEnvelope)) Then
            cmbTypeEnvelope.SelectedValue = Settings.Instance.AMailRegistryTypeEnvelope
        Else
            cmbTypeEnvelope.SelectedValue = _mailOutRow.type_envelope
        End If

        ' A value that matches no key of MailOutEnvelopeTypes leaves the combo without a
        ' selection, so C4 is used instead. The read-only text below needs a selected key to look
        ' up.
        If cmbTypeEnvelope.SelectedValue Is Nothing Then
            cmbTypeEnvelope.SelectedValue = "C4"
        End If

        ' Once the mail has a postal service id, the declared amount and track number become
        ' read-only, and the envelope type is shown as fixed text instead of the combo.
        txtDeclaredAmount.ReadOnly = _mailOutRow.russian_post_id <> String.Empty
        cmbTypeEnvelope.Visible = _mailOutRow.russian_post_id = String.Empty
        txtTypeEnvelopeReadOnly.Visible = _mailOutRow.russian_post_id <> String.Empty
        txtTypeEnvelopeReadOnly.Text = DBCommon.MailOutEnvelopeTypes(cmbTypeEnvelope.SelectedValue.ToString)

        txtPostTrackNumber.ReadOnly = _mailOutRow.russian_post_id <> String.Empty

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")

        ' A non-empty _migrationDB means the dialog was opened to answer that incoming mail.
        _hasReply = _migrationDB <> System.Guid.Empty AndAlso _migrationDB <> New Guid
        ' Unless a reply target is passed in, the picker offers incoming mail received in the last
        ' six months, plus the stored reply by id when there is one. The value is negative because
        ' it is passed to AddMonths.
        Dim monthsBack As Integer = -6

        If _hasReply Then
            _mailInAll = Mail.MailInBO.GetByManProcIdAndMailId(_manProcId, _migrationDB)

            _mailInWithoutReply = Mail.MailInBO.GetWithoutReplyByManProcIdAndMailId(_manProcId, _migrationDB)
            ' The reply target is stored on the row now, so UpdateRelatedMailIn can find it in
            ' _mailInAll on OK.
            DBCommon.SetDbValue(_mailOutRow, "reply_id", Util.FormatGuid(_migrationDB), DBCommon.DBTypeEnum.Guid)
        Else
            If Not _isNew AndAlso Not _mailOutRow.Isreply_idNull() Then
                _mailInAll = Mail.MailInBO.GetByManProcIdAndReceiptDateOrMailId(_manProcId, Date.Now.AddMonths(monthsBack), _mailOutRow.reply_id)
                _mailInWithoutReply = Mail.MailInBO.GetWithoutReplyByManProcIdAndReceiptDateOrMailId(_manProcId, Date.Now.AddMonths(monthsBack), _mailOutRow.reply_id)
            Else
                _mailInAll = Mail.MailInBO.GetByManProcIdAndReceiptDate(_manProcId, Date.Now.AddMonths(monthsBack))
                _mailInWithoutReply = Mail.MailInBO.GetWithoutReplyByManProcIdAndReceiptDate(_manProcId, Date.Now.AddMonths(monthsBack))
            End If
        End If

        ' A row with a stored reply gets all incoming mail, so its linked mail stays selectable.
        ' Otherwise only incoming mail without a reply is offered.
        ucReplySearch.Init(IIf(Not _mailOutRow.Isreply_idNull, _mailInAll, _mailInWithoutReply), ReplyFormatTitle, ReplyColumnTitle)
        If _hasReply Then
            ' Selects the first entry of the list loaded for the reply target and keeps the
            ' drop-down closed.
            ucReplySearch.ComboBox.SelectedIndex = 0
            ucReplySearch.ComboBox.IsDropDownOpen = False
        End If

        ' FillControls runs before the UpdateRowFromControls handlers are attached below, so
        ' filling the controls neither writes back into the row nor validates field by field.
        FillControls()

        If _hasReply Then
            ' Applied after FillControls, so the reply's sender, address and report flags override
            ' the values just shown.
            Dim replyMailInRow As MailDS.MailInRow = _mailInAll.MailIn.FirstOrDefault(Function(mailInRow) mailInRow.mail_id = _migrationDB)
            If replyMailInRow IsNot Nothing Then FillFromMailIn(replyMailInRow)
        End If

        ' OK starts enabled only if the filled form already passes validation.
        btnOk.Enabled = ValidateForm()

        ' From here on, every edit revalidates the form and, when it is valid, copies all controls
        ' back into _mailOutRow.
        AddHandler txtMailNumber.TextChanged, AddressOf UpdateRowFromControls
        AddHandler comboTypeRequest.SelectedIndexChanged, AddressOf UpdateRowFromControls
        AddHandler txtDocumentName.TextChanged, AddressOf UpdateRowFromControls
        AddHandler linkRecipient.txtText.TextChanged, AddressOf UpdateRowFromControls
        AddHandler txtDeliveryAddress.TextChanged, AddressOf UpdateRowFromControls
        AddHandler mtbSendDate.TextChanged, AddressOf UpdateRowFromControls
        AddHandler mtbReceiptDate.TextChanged, AddressOf UpdateRowFromControls
        AddHandler cbReturn.CheckStateChanged, AddressOf UpdateRowFromControls
        AddHandler txtPostTrackNumber.TextChanged, AddressOf UpdateRowFromControls
        AddHandler cbInReportMeasures.CheckStateChanged, AddressOf UpdateRowFromControls
        AddHandler cbInReportOtherData.CheckStateChanged, AddressOf UpdateRowFromControls
        AddHandler txtNotes.TextChanged, AddressOf UpdateRowFromControls
        AddHandler txtMeasureText.TextChanged, AddressOf UpdateRowFromControls
        AddHandler txtMailOutComment.TextChanged, AddressOf UpdateRowFromControls

        If Not _showMailsSection Then
            Try
                iconQuestionCheckboxDisabled.Image = IconList.GetImage("quest_black.png")
            Catch ex As Exception
                Log.Error("Ошибка при добавлении иконки с подсказкой", ex)
            End Try
        Else
            iconQuestionCheckboxDisabled.Enabled = False
        End If

        ' Post labels are filled last, from the row as loaded.
        UpdatePostAttributes()
    End Sub

#End Region

#Region "Закрытые методы"

    ''' <summary>
    ''' Обновление почтовых атрибутов
    ''' </summary>
    Private Sub UpdatePostAttributes()
        ' The labels are filled only for a mail with a postal service id; otherwise the
        ' empty-number link is shown. Weight and shipping cost show blank when 0, and an unset
        ' declared amount shows a text saying so.
        linklblPostalNumberValueEmpty.Visible = _mailOutRow.russian_post_id = String.Empty
        If _mailOutRow.russian_post_id <> String.Empty Then
            lblTypeShipmentValue.Text = "Заказное письмо"
            lblWeightValue.Text = IIf(_mailOutRow.weight <> 0, _mailOutRow.weight.ToString + " гр.", "")
            lblDeclaredAmountVaue.Text = If(_mailOutRow.declared_amount <> 0, _mailOutRow.declared_amount.ToString("N2") + " руб.", "не указана")
            lblShippingAmountValue.Text = IIf(_mailOutRow.russian_post_shipment_amount <> 0, _mailOutRow.russian_post_shipment_amount.ToString("N2") + " руб.", "")
            linklblPostalNumberValue.Text = _mailOutRow.post_track_number

            ' The notification type is read from the first row of the mail registry the mail
            ' belongs to. An unknown value returns and leaves the label unchanged.
            Dim notificationType As String = Mail.MailRegistryBO.GetById(_manProcId, _mailOutRow.mail_registry_id).MailRegistry(0).type_notification
            If notificationType <> String.Empty Then
                Select Case notificationType
                    Case "without_notice"
                        lblTypeNotifyValue.Text = "Без уведомления"
                    Case "simple_notice"
                        lblTypeNotifyValue.Text = "С простым уведомлением"
                    Case "order_notice"
                        lblTypeNotifyValue.Text = "С заказным уведомлением"
                    Case Else
                        Return
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects errors in a ValidationContext tied to the tooltip and also sets btnOk.Enabled, so
    ''' every caller changes the button state. Number and document name are required, and both dates
    ''' go through ValidateDate. The declared amount must have 1 to 14 digits with an optional one-
    ''' or two-digit fraction after a dot or comma: 1500,5 passes and 1500,555 fails. The measure
    ''' text is checked once for each report box, and while a box is checked the gray placeholder
    ''' counts as empty.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim context As ValidationContext = New ValidationContext(ttValidation)

        context.ValidateRequired(txtMailNumber, -1, False)
        context.ValidateRequired(txtDocumentName, -1, False)

        context.ValidateDate(mtbSendDate, False)
        context.ValidateDate(mtbReceiptDate, False)
        context.ValidateRegEx(txtDeclaredAmount, "^\d{1,14}([\.\,]\d{1,2})?$", "Введённое значение не является суммой")

        If cbInReportMeasures.Checked Then
            If txtMeasureText.Text = "Формулировка для отчета АУ" Then
                context.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                context.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            context.ValidateRequired(txtMeasureText, -1, True)
        End If

        If cbInReportOtherData.Checked Then
            If txtMeasureText.Text = "Формулировка для отчета АУ" Then
                context.MarkError(txtMeasureText, "Поле не может быть пустым")
            Else
                context.ValidateRequired(txtMeasureText, -1, False)
            End If
        Else
            context.ValidateRequired(txtMeasureText, -1, True)
        End If

        btnOk.Enabled = context.Validated
        Return context.Validated
    End Function

    ''' <summary>
    ''' При изменении данных в объекте проверяем, все ли данные внесены, если да, то, разблокируем кнопку "сохранить".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub UpdateRowFromControls(sender As Object, e As EventArgs)
        ' On invalid input the row keeps the values from the last valid pass. btnOk_Click calls
        ' this again just before saving.
        If Not ValidateForm() Then
            Return
        End If

        DBCommon.SetDbValue(_mailOutRow, "mail_number", txtMailNumber.Text, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(_mailOutRow, "type_request", CStr(comboTypeRequest.SelectedValue), DBCommon.DBTypeEnum.Int)
        DBCommon.SetDbValue(_mailOutRow, "document_name", txtDocumentName.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(_mailOutRow, "sender", linkRecipient.txtText.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(_mailOutRow, "sender_address", txtDeliveryAddress.Text, DBCommon.DBTypeEnum.String)

        ' A date that fails DateIsValid is stored as null rather than rejected.
        If ValidationContext.DateIsValid(mtbSendDate, False) Then
            DBCommon.SetDbValue(_mailOutRow, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.Datetime)
        Else
            DBCommon.SetDbValue(_mailOutRow, "send_date", Nothing, DBCommon.DBTypeEnum.Datetime)
        End If

        If ValidationContext.DateIsValid(mtbReceiptDate, False) Then
            DBCommon.SetDbValue(_mailOutRow, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.Datetime)
        Else
            DBCommon.SetDbValue(_mailOutRow, "receipt_date", Nothing, DBCommon.DBTypeEnum.Datetime)
        End If

        ' reply_id is written only while the picker has a selection, so clearing the picker does
        ' not remove a stored link.
        Dim selectedItem As SelectSearch = CType(ucReplySearch.ComboBox.SelectedItem, SelectSearch)
        If (selectedItem IsNot Nothing) Then
            DBCommon.SetDbValue(_mailOutRow, "reply_id", selectedItem.Item("mail_id").ToString, DBCommon.DBTypeEnum.Guid)
        End If
        DBCommon.SetDbValue(_mailOutRow, "is_return", cbReturn.Checked.ToString, DBCommon.DBTypeEnum.Bool)

        DBCommon.SetDbValue(_mailOutRow, "post_track_number", txtPostTrackNumber.Text, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(_mailOutRow, "include_report", cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Bool)
        DBCommon.SetDbValue(_mailOutRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Bool)
        ' Placeholder texts are stored as empty strings, here and for the report wording and the
        ' post comment below.
        If txtNotes.Text = "Заметки" Then
            DBCommon.SetDbValue(_mailOutRow, "notes", String.Empty, DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(_mailOutRow, "notes", txtNotes.Text, DBCommon.DBTypeEnum.String)
        End If

        If txtMeasureText.Text = "Формулировка для отчета АУ" Then
            DBCommon.SetDbValue(_mailOutRow, "report_string", String.Empty, DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(_mailOutRow, "report_string", txtMeasureText.Text, DBCommon.DBTypeEnum.String)
        End If

        If txtMailOutComment.Text = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России" Then
            DBCommon.SetDbValue(_mailOutRow, "russian_post_comment", String.Empty, DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(_mailOutRow, "russian_post_comment", txtMailOutComment.Text, DBCommon.DBTypeEnum.String)
        End If

        ' Dots become commas before conversion to Decimal, so 1500.5 is passed as 1500,5.
        ' FormatDeclaredAmount shows the value back with a comma.
        DBCommon.SetDbValue(_mailOutRow, "declared_amount", txtDeclaredAmount.Text.Replace(".", ","), DBCommon.DBTypeEnum.Decimal)

        DBCommon.SetDbValue(_mailOutRow, "type_envelope", cmbTypeEnvelope.SelectedValue.ToString, DBCommon.DBTypeEnum.String)

        ' Remembers this envelope type as the default for the next new mail.
        Settings.Instance.AMailRegistryTypeEnvelope = _mailOutRow.type_envelope
    End Sub

    ''' <summary>
    ''' Pushes stored values into the controls. A new record reads the in-memory default row, while
    ''' an existing one is re-read from the database instead of taken from _mailOutRow. The mail
    ''' number comes from _mailOutRow in both cases.
    ''' </summary>
    Private Sub FillControls()
        Dim sourceRow As MailOutDS.MailOutRow
        If _isNew Then
            sourceRow = _mailOutDS.MailOut(0)
        Else
            sourceRow = MailOutBO.GetById(_mailId).MailOut(0)
        End If

        txtMailNumber.Text = _mailOutRow.mail_number

        '' [ТИПЫ ОТПРАВЛЕНИЙ]
        Dim requestType As Integer = DBCommon.IntDBValue(sourceRow, "type_request", 0)
        ' Setting DataSource and SelectedValue can raise comboTypeRequest_SelectedIndexChanged,
        ' which sets cbInReportMeasures and may fill the document name. The stored values assigned
        ' below therefore take precedence.
        comboTypeRequest.DataSource = App.Mail.LetterCatalog.RequestLabels
        comboTypeRequest.SelectedValue = requestType

        ' The picker is set with _fillFromMailInEnabled off, so events it raises do not copy the
        ' incoming mail over the stored fields. The unanswered-only filter is hidden because a
        ' reply is already linked.
        If Not _isRegistry AndAlso Not sourceRow.Isreply_idNull() Then
            _fillFromMailInEnabled = False
            ucReplySearch.SetMailId(sourceRow.reply_id)
            _fillFromMailInEnabled = True

            cbWithOutReply.Visible = False
        End If

        txtDocumentName.Text = sourceRow.document_name

        '' [ПОЛУЧАТЕЛЬ]
        linkRecipient.txtText.Text = sourceRow.sender
        txtDeliveryAddress.Text = sourceRow.sender_address
        If sourceRow.Issend_dateNull Then
            mtbSendDate.Text = String.Empty
        Else
            mtbSendDate.Text = sourceRow.send_date.ToShortDateString
        End If

        ' Receipt date, return flag and track number are filled only for non-registry records; a
        ' registry copy keeps the empty defaults.
        mtbReceiptDate.Text = String.Empty

        '' [ПОЧТОВЫЕ АТТРИБУТЫ]
        If Not _isRegistry Then
            If Not sourceRow.Isreceipt_dateNull Then
                mtbReceiptDate.Text = sourceRow.receipt_date.ToShortDateString
            End If
            cbReturn.Checked = sourceRow.is_return
            txtPostTrackNumber.Text = sourceRow.post_track_number
        End If

        '' Настройки:
        cbInReportMeasures.Checked = sourceRow.include_report
        cbInReportOtherData.Checked = sourceRow.include_report_other_data
        ' Запоминаем первоначальное значение cbInReportOtherData
        _oldIncludeOtherData = cbInReportOtherData.Checked
        ' When the report section is hidden for this procedure type, the other-data box cannot be
        ' changed.
        If Not _showMailsSection Then cbInReportOtherData.Enabled = False
        txtNotes.Text = sourceRow.notes
        ' An empty note shows the gray placeholder, and so does an empty report wording or comment
        ' below.
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = "Заметки"
            txtNotes.ForeColor = System.Drawing.Color.Gray
        End If

        txtMeasureText.Text = sourceRow.report_string
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = "Формулировка для отчета АУ"
            txtMeasureText.ForeColor = System.Drawing.Color.Gray
        Else
            txtMeasureText.ForeColor = Control.DefaultForeColor
        End If

        txtMailOutComment.Text = sourceRow.russian_post_comment
        ' Captured before the placeholder is substituted, so it holds the stored comment, which
        ' may be empty. btnOk_Click compares the final text against it.
        _oldRussianPostComment = txtMailOutComment.Text
        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России"
            txtMailOutComment.ForeColor = System.Drawing.Color.Gray
        Else
            txtMailOutComment.ForeColor = Control.DefaultForeColor
        End If

        ' May reset a transaction id whose transaction no longer exists and tell the user about
        ' it.
        UpdateTransactionLink()

        If _isNew Then txtDocumentName.Select()

        ' A null or zero amount shows an empty box rather than 0,00.
        txtDeclaredAmount.Text = String.Empty
        If Not sourceRow.Isdeclared_amountNull() Then
            If sourceRow.declared_amount <> 0 Then
                txtDeclaredAmount.Text = FormatDeclaredAmount(sourceRow.declared_amount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formats with invariant grouping, strips the thousands separators and turns the decimal point
    ''' into a comma. For example, 12345.6 gives 12,345.60, then 12345.60, then 12345,60, which the
    ''' amount pattern in ValidateForm accepts.
    ''' </summary>
    Private Function FormatDeclaredAmount(dblDeclared As Decimal) As String
        Dim numberFormat As IFormatProvider = CultureInfo.InvariantCulture
        Return dblDeclared.ToString("N2", numberFormat).Replace(",", String.Empty).Replace(".", ",")

    End Function

    ''' <summary>
    ''' Handles three cases. A null id is normalised to Guid.Empty on the row, and an empty id
    ''' offers registration. An id whose transaction has been deleted is reset to empty after
    ''' telling the user, so the next save drops that link.
    ''' </summary>
    Private Sub UpdateTransactionLink()
        Dim registerText As String = "Зарег. почтовый чек"
        Dim transactionText As String = "Почтовый чек"

        If _mailOutRow.Istransaction_idNull Then
            DBCommon.SetDbValue(_mailOutRow, "transaction_id", Util.FormatGuid(System.Guid.Empty), DBCommon.DBTypeEnum.Guid)

            linkPostTransaction.Text = registerText
        ElseIf _mailOutRow.transaction_id = System.Guid.Empty Then
            linkPostTransaction.Text = registerText
        Else
            If AccountTransactionBO.GetById(_mailOutRow.transaction_id, Nothing).AccountTransaction.Count > 0 Then
                linkPostTransaction.Text = transactionText
            Else
                Alert.Info(Me, "Для исходящего был зарегистрирован почтовый чек, но он был удален.")
                _mailOutRow.transaction_id = System.Guid.Empty
                linkPostTransaction.Text = registerText
            End If
        End If
    End Sub

    Private Sub linkPostTransaction_Click(sender As Object, e As EventArgs) Handles linkPostTransaction.Click
        ' Any exception from the permission check aborts silently, without a message.
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        Dim transactionId As Guid = System.Guid.Empty
        If Not _mailOutRow.Istransaction_idNull Then
            transactionId = _mailOutRow.transaction_id
        End If

        ' Opens the transaction editor of the mailing accounting type, for the existing
        ' transaction or a new one when the id is empty. On OK the returned id is stored, and
        ' _transactionCreated lets Cancel offer to delete it.
        Dim transactionForm As New CreditorClaims.TransactionEditForm(_manProcId, transactionId, DBCommon.AccountingTypeEnum.Mailing, True, False, False, False, False, Nothing, Nothing, False, False)

        If transactionForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            DBCommon.SetDbValue(_mailOutRow, "transaction_id", Util.FormatGuid(transactionForm.TransactionId), DBCommon.DBTypeEnum.Guid)

            UpdateTransactionLink()

            _transactionCreated = True
        End If
    End Sub

#Region "btnOk"

    ''' <summary>
    ''' The order of steps matters. Permissions are checked first. Linked incoming mail is updated
    ''' and the log text is built from the controls before the row is refreshed and saved.
    ''' Statistics and the log follow the save, and queued attachments are written last into the
    ''' folder of the final _mailId.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            If Common.g_IsEnterprise Then
                Dim hasPermissionCreateOrUpdate As Boolean = False
                ' Creating a row (new record or registry copy) needs the Create right and editing
                ' needs Update. An exception from the check returns silently.
                If _isNew OrElse _isRegistry Then
                    hasPermissionCreateOrUpdate = PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                Else
                    hasPermissionCreateOrUpdate = PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                End If

                If Not hasPermissionCreateOrUpdate Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Return
        End Try

        ' A record embedded in an action also counts as created here.
        UpdateRelatedMailIn(_isNew OrElse _isInAction, _hasReply, _oldIncludeReport, _oldIncludeReportOtherData, cbInReportMeasures.Checked, cbInReportOtherData.Checked, False)

        ' Обновляем строку изменений объекта
        If _isNew OrElse _isInAction Then
            _logChanges = BuildCreateLog()
        Else
            _logChanges = BuildChangesLog()
        End If

        ' Passes the same validation again; OK is enabled only while ValidateForm passes, so all
        ' controls are copied into the row.
        UpdateRowFromControls(sender, e)

        If _isNew OrElse _isRegistry Then
            ' A registry copy switches to the new row's id here, so the attachments read from the
            ' source mail's folder are written under the new mail.
            If _isRegistry Then _mailId = _mailOutRow.mail_id
            MailOutBO.Create(_mailOutDS)
        Else
            MailOutBO.Update(_mailOutDS, Nothing)
        End If

        Dim controller As CreditorClaims.MainMenuController = CType(GARTAROBaseController.Instance, CreditorClaims.MainMenuController)

        ' Statistics are sent only on a change: the other-data flag newly switched on, or a real
        ' comment that differs from the one loaded.
        If Not _oldIncludeOtherData AndAlso cbInReportOtherData.Checked Then
            controller.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmTurnoverMailOutSection)
        End If
        If Not String.IsNullOrEmpty(txtMailOutComment.Text) AndAlso txtMailOutComment.Text <> "Введённый текст отобразится в комментарии к отправлению на сайте Почты России" AndAlso txtMailOutComment.Text <> _oldRussianPostComment Then
            controller.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmEnvelope)
        End If

        ' The log is written only when logging is enabled and the MaxDeptors config value is 0.
        If Settings.Instance.ASaveLog AndAlso CreditorClaims.StartupModule.PendingConfig.MaxDeptors = 0 Then SaveLog()

        ' Queued files are saved with folder creation allowed. The queue is then emptied, so
        ' Form_FormClosing finds no queued files and updates the attachment flag.
        For Each attachedFile As ItemListFile In _attachedFiles
            attachedFile.Save(GetAttachmentsFolder(True))
        Next

        _attachedFiles.Clear()
    End Sub

    ''' <summary>
    ''' Three wordings used by UpdateRelatedMailIn. The person form puts the sender's name into the
    ''' genitive case through GetTextToPadezh, the organization form uses the name as it is, and the
    ''' default form names the sender separately.
    ''' </summary>
    Private Function FormatReportStringDefault(documentName As String, senderName As String) As String
        Return String.Format("получено {0}, отправитель: {1}", documentName, senderName)
    End Function

    Private Function FormatReportStringPerson(documentName As String, senderName As String) As String
        Return String.Format("получено {0} от {1}", documentName, StringUtils.GetTextToPadezh(senderName, Padezh.Родительный))
    End Function

    Private Function FormatReportStringOrganization(documentName As String, senderName As String) As String
        Return String.Format("получено {0} от {1}", documentName, senderName)
    End Function

    ''' <summary>
    ''' Обновление сопутствующих данных (связанные входящие)
    ''' </summary>
    ''' <param name="isCreated"></param>
    ''' <param name="hasReply"></param>
    ''' <param name="oldIncludeReport"></param>
    ''' <param name="oldIncludeOtherData"></param>
    ''' <param name="includeReport"></param>
    ''' <param name="includeOtherData"></param>
    Private Sub UpdateRelatedMailIn(isCreated As Boolean, hasReply As Boolean, oldIncludeReport As Boolean, oldIncludeOtherData As Boolean, includeReport As Boolean, includeOtherData As Boolean, unused As Boolean)
        ' The first part runs only for a creation that answers an incoming mail. It finds that
        ' mail in _mailInAll by the row's reply_id and does nothing if the mail is not loaded. It
        ' warns when the other-data flag is about to be newly set on the mail, copies the current
        ' checkbox and fills an empty report string. The second part handles edits without a
        ' reply.
        If isCreated Then
            If hasReply Then
                Dim replyRow As MailDS.MailInRow = (From mailInRow As MailDS.MailInRow In _mailInAll.MailIn
                                               Where mailInRow.mail_id = _mailOutRow.reply_id
                                               Select mailInRow).FirstOrDefault
                ' The warning appears only when the incoming mail does not yet carry the
                ' other-data flag and the box is now checked.
                If includeOtherData AndAlso replyRow IsNot Nothing AndAlso Not replyRow.include_report_other_data Then
                    Dim warning As String = "Внимание! В Отчете АУ в таблице «Журнал исходящей и входящей корреспонденции» у связанного входящего добавится автоматически сгенерированная формулировка."

                    If Not String.IsNullOrEmpty(warning) Then Alert.Info(Me, warning)
                End If
                If replyRow IsNot Nothing Then
                    ' Обновляем поля связанного входящего
                    DBCommon.SetDbValue(replyRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Bool)

                    ' A report string already on the incoming mail is kept; only an empty one is
                    ' generated.
                    If String.IsNullOrEmpty(replyRow.report_string) Then
                        ' Вставляем сгеренированную автоматически формулировку  для отчёта АУ
                        ' Такая же формулировка сгенерирована в таблице отчета
                        Dim reportString As String = String.Empty
                        Dim documentName As String = String.Empty
                        Dim senderName As String = String.Empty

                        If Not replyRow.Isdocument_nameNull() Then
                            documentName = replyRow.document_name
                        End If
                        If Not replyRow.IssenderNull() Then
                            senderName = replyRow.sender
                        End If

                        ' The wording depends on the contact: a person gets the genitive form, any
                        ' other contact type the plain name, and a missing or deleted contact the
                        ' default wording.
                        If replyRow.Iscontact_idNull() Then
                            ' Если контакт не связан, то используем только наименование входящего
                            reportString = FormatReportStringDefault(documentName, senderName)
                        Else
                            Dim contactDS As ContactDS = ContactBO.GetById(replyRow.contact_id, Nothing)
                            If contactDS.Contact.Count > 0 Then
                                If contactDS.Contact(0).type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    reportString = FormatReportStringPerson(documentName, senderName)
                                Else
                                    reportString = FormatReportStringOrganization(documentName, senderName)
                                End If
                            Else
                                ' Если контакт не найден, то используем только наименование входящего
                                reportString = FormatReportStringDefault(documentName, senderName)
                            End If
                        End If
                        If Not String.IsNullOrEmpty(reportString) Then
                            DBCommon.SetDbValue(replyRow, "report_string", reportString, DBCommon.DBTypeEnum.String)
                        End If
                    End If

                    ' Saves the whole _mailInAll set, which includes the edited reply row.
                    Mail.MailInBO.Update(_mailInAll, Nothing)
                End If
            End If
        End If

        ' A flag counts as removed only when it was True on load and is False now. For example, a
        ' stored include_report True with the box cleared gives measuresRemoved True, while a flag
        ' that was never set gives False.
        Dim measuresRemoved As Boolean = oldIncludeReport And Not includeReport
        Dim otherDataRemoved As Boolean = oldIncludeOtherData And Not includeOtherData

        If measuresRemoved OrElse otherDataRemoved Then
            ' Runs only for edits of a mail that is not itself a reply.
            If Not isCreated AndAlso Not hasReply Then
                ' Linked incoming mail is found by its reply_id pointing at this outgoing mail;
                ' only rows present in _mailInAll are considered.
                Dim relatedRows As List(Of MailDS.MailInRow) = _mailInAll.MailIn.Where(Function(mailInRow) Not mailInRow.Isreply_idNull AndAlso mailInRow.reply_id = _mailOutRow.mail_id).ToList()

                If (relatedRows IsNot Nothing) AndAlso (relatedRows.Count > 0) Then
                    Dim message As String = String.Empty

                    ' Показываем пользователю данные.
                    If relatedRows.Count = 1 Then
                        If measuresRemoved And Not otherDataRemoved Then
                            message = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If Not measuresRemoved And otherDataRemoved Then
                            message = "Внимание! Связанное входящее не отобразится в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If measuresRemoved And otherDataRemoved Then
                            message = "Внимание! Связанное входящее не отобразится в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции»"
                        End If
                    End If

                    If relatedRows.Count > 1 Then
                        If measuresRemoved And Not otherDataRemoved Then
                            message = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Меры по обеспечению сохранности имущества должника»"
                        End If
                        If Not measuresRemoved And otherDataRemoved Then
                            message = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблице «Журнал исходящей и входящей корреспонденции»"
                        End If
                        If measuresRemoved And otherDataRemoved Then
                            message = "Внимание! Связанные входящие не отобразятся в отчете АУ в таблицах «Меры по обеспечению сохранности имущества должника» и «Журнал исходящей и входящей корреспонденции»"
                        End If
                    End If

                    If Not String.IsNullOrEmpty(message) Then
                        Alert.Info(Me, message)
                    End If

                    ' Each linked incoming mail takes both current checkbox values, and the set is
                    ' saved once afterwards.
                    For Each relatedRow As MailDS.MailInRow In relatedRows
                        DBCommon.SetDbValue(relatedRow, "include_report", cbInReportMeasures.Checked.ToString, DBCommon.DBTypeEnum.Bool)
                        DBCommon.SetDbValue(relatedRow, "include_report_other_data", cbInReportOtherData.Checked.ToString, DBCommon.DBTypeEnum.Bool)
                    Next
                    MailInBO.Update(_mailInAll, Nothing)
                End If
            End If
        End If
    End Sub

#End Region

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' A postal expense transaction created for a new mail, or registered during this session,
        ' is offered for deletion; declining keeps it.
        If (_isNew Or _transactionCreated) AndAlso Not _mailOutRow.Istransaction_idNull AndAlso _mailOutRow.transaction_id <> System.Guid.Empty Then
            If Alert.YesNo(Me, "Вы уже создали запись о расходах на почтовые услуги. Удалить её?") Then
                AccountTransactionBO.Delete(New Guid() {_mailOutRow.transaction_id}, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the recipient name and full address from a contact or debtor row, preferring the
    ''' second address when it has text. Any other row type leaves both fields empty.
    ''' </summary>
    Private Sub linkRecipient_Selected(picker As UCObjectPicker, row As DataRow) Handles linkRecipient.Selected
        Dim address As String = String.Empty
        Dim recipientName As String = String.Empty

        If TypeOf row Is ContactDS.ContactRow Then
            Dim contactRow As ContactDS.ContactRow = DirectCast(row, ContactDS.ContactRow)

            recipientName = GetContactName(contactRow)

            If (Not contactRow.Isa_address2Null) AndAlso (contactRow.a_address2.Length > 0) Then
                address = StringUtils.Address(contactRow.post_index2, contactRow.region2, contactRow.city2, contactRow.a_address2, StringUtils.AddressForm.FullAddress)
            Else
                address = StringUtils.Address(contactRow.post_index, contactRow.region1, contactRow.city, contactRow.a_address, StringUtils.AddressForm.FullAddress)
            End If
        ElseIf TypeOf row Is DeptorDS.DeptorRow Then
            Dim deptorRow As DeptorDS.DeptorRow = DirectCast(row, DeptorDS.DeptorRow)
            recipientName = deptorRow.fullname

            If (Not deptorRow.Isa_address2Null) AndAlso (deptorRow.a_address2.Length > 0) Then
                address = StringUtils.Address(deptorRow.post_index2, deptorRow.region2, deptorRow.city2, deptorRow.a_address2, StringUtils.AddressForm.FullAddress)
            Else
                address = StringUtils.Address(deptorRow.post_index, deptorRow.region1, deptorRow.city, deptorRow.a_address, StringUtils.AddressForm.FullAddress)
            End If
        End If

        ' Collapses a doubled separator left by an empty address part, so "a, , b" becomes "a, b".
        address = address.Replace(", , ", ", ")

        txtDeliveryAddress.Text = address
        linkRecipient.txtText.Text = recipientName
        ' Revalidates the form, because text set here may complete the required fields.
        ValidateForm()
    End Sub

    ''' <summary>
    ''' Uses the short name when it is present and not empty, and the full name otherwise.
    ''' </summary>
    Private Function GetContactName(contactRow As ContactDS.ContactRow) As String
        Dim name As String = String.Empty
        If (contactRow.IsshortnameNull() OrElse
            String.IsNullOrEmpty(contactRow.shortname)) Then
            name = ContactBO.GetFullName(contactRow)
        Else
            name = contactRow.shortname
        End If

        Return name
    End Function

    ''' <summary>
    ''' Чтение всех файлов из папки в список
    ''' </summary>
    ''' <param name="folderPath"></param>
    ''' <returns></returns>
    Private Function ReadFilesFromFolder(folderPath As String) As List(Of ItemListFile)
        ' Returns an empty list for an empty path or a missing folder. GetFiles lists only files
        ' directly in the folder, not files in subfolders.
        Dim files As New List(Of ItemListFile)

        If Not String.IsNullOrEmpty(folderPath) Then
            Dim folder As New DirectoryInfo(folderPath)

            If folder.Exists Then
                Dim fileInfos As FileInfo() = folder.GetFiles()

                For Each fileInfo As FileInfo In fileInfos
                    files.Add(New ItemListFile(fileInfo.FullName))
                Next
            End If
        End If

        Return files
    End Function

#Region "Приложенные файлы"

    ''' <summary>
    ''' Needs the Create right while the mail has no id and Update otherwise. Chosen files are only
    ''' queued and listed here; they are written on OK, and each one is also appended to
    ''' _addedFilesLog for both log builders.
    ''' </summary>
    Private Sub lblAdd_Click(sender As Object, e As EventArgs) Handles lblAdd.Click
        Try
            If Common.g_IsEnterprise Then
                Dim hasPermission As Boolean = False
                If _mailId = System.Guid.Empty Then
                    hasPermission = PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                Else
                    hasPermission = PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                End If

                If Not hasPermission Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Return
        End Try


        Dim openDialog As OpenFileDialog = New OpenFileDialog() With {
            .Multiselect = True
        }
        If openDialog.ShowDialog() = DialogResult.OK Then
            For Each fileName As String In openDialog.FileNames
                Dim attachedFile As New ItemListFile(fileName)
                _attachedFiles.Add(attachedFile)
                _addedFilesLog += "файл с именем " & attachedFile.FileName & ", расположен: " & attachedFile.FilePath
                lstItems.Items.Add(attachedFile)
            Next
            ' Selects the last file added, which also shows its preview.
            lstItems.SelectedIndex = lstItems.Items.Count - 1
            lstItems.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Needs the Delete right. A queued file is only removed from the queue. A file already in
    ''' storage is deleted from disk at once after confirmation, even if the dialog is cancelled
    ''' afterwards.
    ''' </summary>
    Private Sub lblDelete_Click(sender As Object, e As EventArgs) Handles lblDelete.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Return

        End Try

        If lstItems.SelectedItem IsNot Nothing Then
            Dim selectedFile As Mail.ItemListFile = CType(lstItems.SelectedItem, Mail.ItemListFile)
            If _attachedFiles.Contains(selectedFile) Then
                _attachedFiles.Remove(selectedFile)
            Else
                If Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", CType(lstItems.SelectedItem, Mail.ItemListFile).FileName)) Then
                    File.Delete(selectedFile.FullFilePath)
                Else
                    Return
                End If
            End If

            lstItems.Items.Remove(selectedFile)

            ' Each removed path is appended to _deletedFilesLog, which BuildChangesLog reports.
            _deletedFilesLog += selectedFile.FullFilePath
        End If
    End Sub

    ''' <summary>
    ''' Hovering swaps the icon and text color, and MouseLeave restores the icons set in Load; the
    ''' delete label below behaves the same way.
    ''' </summary>
    Private Sub lblAdd_MouseEnter(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        Dim label As Label = CType(sender, Label)

        label.Image = IconList.GetImage("TAddElement2.png")
        label.ForeColor = Drawing.Color.DarkGray
    End Sub

    Private Sub lblAdd_MouseLeave(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        Dim label As Label = CType(sender, Label)

        label.Image = IconList.GetImage("TAddElement.png")
        label.ForeColor = Drawing.Color.Black
    End Sub

    Private Sub lblDelete_MouseEnter(sender As Object, e As EventArgs) Handles lblDelete.MouseEnter
        Dim label As Label = CType(sender, Label)

        label.Image = IconList.GetImage("TDelete2.png")
        label.ForeColor = Drawing.Color.DarkGray
    End Sub

    Private Sub lblDelete_MouseLeave(sender As Object, e As EventArgs) Handles lblDelete.MouseLeave
        Dim label As Label = CType(sender, Label)

        label.Image = IconList.GetImage("TDelete.png")
        label.ForeColor = Drawing.Color.Black
    End Sub

    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged
        Dim listBox As ListBox = CType(sender, ListBox)

        If listBox.SelectedItem IsNot Nothing Then
            Dim selectedFile As ItemListFile = DirectCast(listBox.SelectedItem, ItemListFile)

            ' Images other than GIF are previewed from the file itself; GIFs and other file types
            ' show a generic preview icon.
            If selectedFile.FileType = Mail.ItemListFile.FileTypes.Image AndAlso Path.GetExtension(selectedFile.FullFilePath) <> ".gif" Then
                PreviewBox.Image = selectedFile.AFile
            Else
                PreviewBox.Image = IconList.GetImage("preview.png")
            End If
        End If
    End Sub

    Private Sub cbWithOutReply_CheckedChanged(sender As Object, e As EventArgs) Handles cbWithOutReply.CheckedChanged
        ' Rebuilds the picker from either the unanswered-only set or the full set of incoming
        ' mail, and the current selection is lost.
        ucReplySearch.ComboBox.Items.Clear()

        If cbWithOutReply.Checked Then
            ucReplySearch.Init(_mailInWithoutReply, ReplyFormatTitle, ReplyColumnTitle)
        Else
            ucReplySearch.Init(_mailInAll, ReplyFormatTitle, ReplyColumnTitle)
        End If
    End Sub

#End Region

    Private Sub cbInReportMeasures_CheckedChanged(sender As Object, e As EventArgs) Handles cbInReportMeasures.CheckedChanged
        ' The measure text stays editable while either report box is checked. Checking a box
        ' regenerates the wording and replaces any typed text.
        If cbInReportMeasures.Checked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True
            GenerateMeasureText()
            FocusMeasureText()
        Else
            If Not cbInReportOtherData.Checked Then
                txtMeasureText.ReadOnly = True
                txtMeasureText.Enabled = False

            End If
        End If

        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub cbInReportOtherData_CheckedChanged(sender As Object, e As EventArgs) Handles cbInReportOtherData.CheckedChanged
        If cbInReportOtherData.Checked Then
            txtMeasureText.ReadOnly = False
            txtMeasureText.Enabled = True
            GenerateMeasureText()
            FocusMeasureText()
        Else
            If Not cbInReportMeasures.Checked Then
                txtMeasureText.ReadOnly = True
                txtMeasureText.Enabled = False

            End If
        End If


        btnOk.Enabled = ValidateForm()

    End Sub

    Private Sub comboTypeRequest_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboTypeRequest.SelectedIndexChanged
        ' The first request type turns the measures flag on and any other type turns it off, which
        ' triggers cbInReportMeasures_CheckedChanged.
        cbInReportMeasures.Checked = (comboTypeRequest.SelectedIndex = 0)

        ' For any type but the first, the document name takes the type's label. This happens
        ' without asking when the field is empty or when some label contains the current text,
        ' such as a name filled from an earlier type, and otherwise only after the user agrees.
        If comboTypeRequest.SelectedIndex > 0 Then
            If String.IsNullOrEmpty(txtDocumentName.Text) Then
                txtDocumentName.Text = comboTypeRequest.Text
            Else
                If Not String.IsNullOrEmpty((From requestLabel As KeyValuePair(Of Integer, String) In App.Mail.LetterCatalog.RequestLabels
                                         Where requestLabel.Value.Contains(txtDocumentName.Text)).FirstOrDefault.Value) Then
                    txtDocumentName.Text = comboTypeRequest.Text
                Else
                    If Alert.YesNo(Me, "Заполнить поле ""Наименование"" в соответствии с указанным типом ответа?") Then
                        txtDocumentName.Text = comboTypeRequest.Text
                    End If
                End If
            End If

        End If

        Dim recipientLookup As Lookup.LookupSettings

        ' Tax, court and bank requests open the recipient picker on the matching contact category
        ' plus all contacts; every other type uses the default filter.
        Select Case CInt(comboTypeRequest.SelectedValue)
            Case DBCommon.RequestTypeEnum.Treasure
                recipientLookup = New Lookup.LookupSettings("Выбор адресата", {Lookup.LFilters.ContactsTax, Lookup.LFilters.Contacts}, Lookup.TypeLookup.Normal)
            Case DBCommon.RequestTypeEnum.Court
                recipientLookup = New Lookup.LookupSettings("Выбор адресата", {Lookup.LFilters.ContactsCommissioner, Lookup.LFilters.Contacts}, Lookup.TypeLookup.Normal)
            Case DBCommon.RequestTypeEnum.Bank
                recipientLookup = New Lookup.LookupSettings("Выбор адресата", {Lookup.LFilters.ContactsBank, Lookup.LFilters.Contacts}, Lookup.TypeLookup.Normal)
            Case Else
                recipientLookup = New Lookup.LookupSettings("Выбор адресата", Lookup.LSuiteFilters.CreditorsContactsAndDebtors, Lookup.TypeLookup.Normal)

        End Select
        linkRecipient.Init(recipientLookup, False)

    End Sub

    ''' <summary>
    ''' Builds the report wording through the description builder from the request type, recipient,
    ''' document name and the row's measure_report_type. A result equal to the placeholder is turned
    ''' gray, so the placeholder handlers treat it as empty.
    ''' </summary>
    Private Sub GenerateMeasureText()
        txtMeasureText.ForeColor = System.Drawing.Color.Black

        If _descriptionBuilder IsNot Nothing Then
            txtMeasureText.Text = _descriptionBuilder.BuildRequestDescription(CType(comboTypeRequest.SelectedValue, DBCommon.RequestTypeEnum), linkRecipient.txtText.Text, txtDocumentName.Text,
                                        CType(If(_mailOutRow IsNot Nothing, _mailOutRow.measure_report_type, 0), Hashing.RequestDescriptionBuilder.DebtorRelation), False, False)

            If txtMeasureText.Text = "Формулировка для отчета АУ" Then
                txtMeasureText.ForeColor = Drawing.Color.Gray
            End If
        End If

        FocusMeasureText()
        btnOk.Enabled = ValidateForm()
    End Sub

    ''' <summary>
    ''' При нажатии на ссылку, открывается сайт отслеживания расположения посылок Почты России с заполненным номером посылки.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub linkOpenPostWebsite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenPostWebsite.LinkClicked
        ' Проверяем пуст ли txtPostTrackNumber.Text

        If txtPostTrackNumber.Text <> String.Empty Then
            ' The URL is the configured base address followed by tracking# and the number; an
            ' empty number opens nothing.
            Process.Start(String.Format(Settings.Instance.RussianPostLink & "tracking#{0}", txtPostTrackNumber.Text))
            GoogleAnalytics.Instance().SendAction("TrackingRussianPostShipment", "Click")
        End If
    End Sub

    Private Sub lstItems_DoubleClick(sender As Object, e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedItem IsNot Nothing Then
            ' Opens the file with the application the system associates with it.
            Process.Start(CType(lstItems.SelectedItem, ItemListFile).FullFilePath)
        End If
    End Sub

    ''' <summary>
    ''' The caller reads this after the dialog closes; for a new mail it is the new row's id.
    ''' </summary>
    Public Function GetMailId() As Guid

        Return _mailId
    End Function

    ''' <summary>
    ''' Форматирование строки изменения данных объекта, для анализа изменения в ручном режиме
    ''' </summary>
    ''' <returns>строка изменений</returns>
    Private Function BuildChangesLog() As String

#Region "Объявление переменных"
        ' Builds a comma-separated description by comparing the snapshot with the controls.
        ' Unchanged number, name and recipient are still written so the entry names the record,
        ' and changed fields read "from X to Y". Any difference sets _isChanged, which gates
        ' SaveLog. With no snapshot, as for records opened as new or as registry copies, the
        ' result is empty.
        Dim changes As String = String.Empty
        Dim originalRow As MailOutDS.MailOutRow

#End Region

        If _originalMailOutDS IsNot Nothing AndAlso _originalMailOutDS.MailOut.Count > 0 Then
            originalRow = _originalMailOutDS.MailOut(0)

            ' Номер исходящего
            If originalRow.mail_number.Equals(txtMailNumber.Text) Then
                changes += "Номер исх. " & txtMailNumber.Text
            Else
                changes += "Изменен номер исх. с " & originalRow.mail_number & " на " & txtMailNumber.Text
                _isChanged = True
            End If
            ' Наименование
            If originalRow.document_name.Equals(txtDocumentName.Text) Then
                changes += ", " & txtDocumentName.Text
            Else

                changes += ", изменено название с " & originalRow.document_name & " на " & txtDocumentName.Text
                _isChanged = True
            End If
            ' Получатель
            If originalRow.sender.Equals(linkRecipient.txtText.Text) Then
                changes += ", получатель " & linkRecipient.txtText.Text
            Else
                changes += ", изменен получатель с " & originalRow.sender & " на " & linkRecipient.txtText.Text
                _isChanged = True
            End If
            ' Дата отправки
            If ValidationContext.DateIsValid(mtbSendDate, False) AndAlso (Not originalRow.Issend_dateNull) Then
                If (originalRow.send_date.ToShortDateString() = mtbSendDate.Text) Then
                    changes += ", дата отправки " & mtbSendDate.Text
                Else
                    changes += ", изменена дата отправки с " & originalRow.send_date.ToShortDateString & " на " & mtbSendDate.Text
                    _isChanged = True
                End If
            Else
                If (Not originalRow.Issend_dateNull) AndAlso ValidationContext.DateIsValid(mtbSendDate, False) Then
                    changes += ", изменена дата отправки с " & originalRow.send_date.ToShortDateString & " на " & mtbSendDate.Text
                    _isChanged = True
                Else
                    If Not ValidationContext.DateIsValid(mtbSendDate, False) Then
                        If (Not originalRow.Issend_dateNull) Then
                            changes += ", очищена дата отправки " & originalRow.send_date.ToShortDateString
                            _isChanged = True
                        End If
                    Else
                        changes += ", добавлена дата отправки на " & mtbSendDate.Text
                        _isChanged = True
                    End If
                End If
            End If
            ' Дата получения
            If ValidationContext.DateIsValid(mtbReceiptDate, False) AndAlso (Not originalRow.Isreceipt_dateNull) Then
                If (originalRow.receipt_date.ToShortDateString = mtbReceiptDate.Text) Then
                    changes += ", дата получения " & mtbReceiptDate.Text
                Else
                    changes += ", изменена дата получения с " & originalRow.receipt_date.ToShortDateString & " на " & mtbReceiptDate.Text
                    _isChanged = True
                End If
            Else
                If Not originalRow.Isreceipt_dateNull AndAlso ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                    changes += ", изменена дата получения с " & originalRow.receipt_date.ToShortDateString() & " на " & mtbReceiptDate.Text
                    _isChanged = True
                Else
                    If Not ValidationContext.DateIsValid(mtbReceiptDate, False) Then
                        If (Not originalRow.Isreceipt_dateNull) Then
                            changes += ", очищена дата получения " & (originalRow.receipt_date.ToShortDateString)
                            _isChanged = True
                        End If
                    Else
                        changes += ", добавлена дата получения " & mtbReceiptDate.Text
                        _isChanged = True
                    End If
                End If
            End If

            ' The report wording is compared only while the measures box is checked; the
            ' placeholder stands for an empty string.
            If cbInReportMeasures.Checked Then

                ' Включение в отчет
                If Not originalRow.include_report Then
                    changes += ", установлен признак отображения в отчёте"
                    _isChanged = True
                End If

                ' Заполнение поля под формулировку
                If txtMeasureText.Text <> originalRow.report_string Then
                    If txtMeasureText.Text = "Формулировка для отчета АУ" Then
                        ' Если значение изменено на "по умолчанию", то проверяем было ли поле пустым до этого
                        If Not String.IsNullOrEmpty(originalRow.report_string) Then
                            changes += ", очищена формулировка для отчёта"
                        End If
                    Else
                        ' Проверяем на тип строки изменения условием If-else-end if
                        ' если поле было пустое
                        If String.IsNullOrEmpty(originalRow.report_string) Then
                            ' Если была пустой строка то используем фразу "добавлено"
                            changes += ", добавлена формулировка для отчёта: " & """" & txtMeasureText.Text & """"
                        Else
                            ' Если строка была заполнена, то используем фразу "изменено"
                            changes += ", изменена формулировка для отчёта с " & """" & originalRow.report_string & """" & " на " & """" & txtMeasureText.Text & """"
                        End If
                    End If
                    _isChanged = True
                End If
            End If

            ' Снимаем признак отчет
            If Not cbInReportMeasures.Checked AndAlso originalRow.include_report Then
                changes += ", снят признак отображения в отчёте"
                _isChanged = True
            End If

            ' The other-data flag is logged only when it differs from the snapshot.
            If cbInReportOtherData.Checked AndAlso Not originalRow.include_report_other_data Then
                changes += ", установлен признак отображения в отчете АУ в разделе ""Журнал вх/исх"""
                _isChanged = True
            End If
            If Not cbInReportOtherData.Checked AndAlso originalRow.include_report_other_data Then
                changes += ", снят признак отображения в отчeте АУ в разделе ""Журнал вх/исх"""
                _isChanged = True
            End If

            ' Заполнение поля заметки
            If txtNotes.Text <> originalRow.notes Then
                If txtNotes.Text = "Заметки" Then
                    If Not String.IsNullOrEmpty(originalRow.notes) Then
                        changes += ", очищены заметки: " & """" & originalRow.notes & """"
                        _isChanged = True
                    End If
                Else
                    If String.IsNullOrEmpty(originalRow.notes) Then
                        changes += ", добавлены заметки: " & """" & txtNotes.Text & """"
                    Else
                        changes += ", изменены заметки с " & """" & originalRow.notes & """" & " на " & """" & txtNotes.Text & """"
                    End If

                    _isChanged = True
                End If
            End If
            ' Добавляем строку изменения прикрепленных файлов
            If Not _addedFilesLog.Equals(String.Empty) Then
                changes += ", добавлено вложение: " & _addedFilesLog
                _isChanged = True
            End If
            ' Добавляем строку удаляемых файлов
            If Not _deletedFilesLog.Equals(String.Empty) Then
                changes += ", удалено вложение: " & _deletedFilesLog
                _isChanged = True
            End If

        End If

        Return changes
    End Function
    ''' <summary>
    ''' Формирование строки добавления данных объекта, для анализа изменения в ручном режиме
    ''' </summary>
    ''' <returns>строка изменений</returns>
    Private Function BuildCreateLog() As String

#Region "Объявление переменных"
        ' Lists each filled field without comparing anything. _isChanged is always set, so a
        ' creation is always written when SaveLog runs. Dates appear only when valid, and the
        ' report wording only when the measures box is checked and holds real text.
        Dim changes As String = String.Empty

#End Region

        _isChanged = True

        ' Номер исходящего
        If txtMailNumber.Text <> String.Empty Then
            changes += "Номер исх. " & txtMailNumber.Text
        End If
        ' Наименование
        If txtDocumentName.Text <> String.Empty Then
            changes += ", " & txtDocumentName.Text
        End If
        ' Получатель
        If linkRecipient.txtText.Text <> String.Empty Then
            changes += ", получатель " & linkRecipient.txtText.Text
        End If

        ' Дата отправки
        If ValidationContext.DateIsValid(mtbSendDate, False) Then changes += ", дата отправки " & mtbSendDate.Text
        ' Дата получения
        If ValidationContext.DateIsValid(mtbReceiptDate, False) Then changes += ", дата получения " & mtbReceiptDate.Text

        ' Заполнение поля заметки
        If txtNotes.Text <> String.Empty AndAlso txtNotes.Text <> "Заметки" Then
            changes += ", заметки: " & """" & txtNotes.Text & """"
        End If

        If cbInReportMeasures.Checked Then
            changes += ", установлен признак отображения в отчёте"

            If txtMeasureText.Text <> String.Empty AndAlso txtMeasureText.Text <> "Формулировка для отчета АУ" Then
                changes += ", формулировка для отчёта: " & """" & txtMeasureText.Text & """"
            End If
        End If

        ' Добавляем строку изменения прикрепленных файлов
        If Not _addedFilesLog.Equals(String.Empty) Then
            changes += ", добавлено вложение: " & _addedFilesLog
            _isChanged = True
        End If

        Return changes
    End Function

    ''' <summary>
    ''' Логирование изменения данных объекта
    ''' </summary>
    Private Sub SaveLog()
        ' Adds one log entry for the row with the action wording, the change text, the current
        ' user and the procedure, then saves the logs.
        If _isChanged Then
            Dim logs As New LogsController
            logs.AddLogsToRow(_mailOutRow, _logAction, _logChanges, CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub

    Private Sub txtMeasureText_GotFocus(sender As Object, e As EventArgs) Handles txtMeasureText.GotFocus, txtMeasureText.Click
        ' Placeholder handling shared by three boxes: on focus or click the caret goes to the
        ' start of the gray text. The first key press clears the text while it is gray, and losing
        ' focus with an empty box restores the placeholder and revalidates.
        If txtMeasureText.Text = "Формулировка для отчета АУ" Then
            txtMeasureText.Select(0, 0)
        End If
    End Sub

    Private Sub txtMailOutComment_GotFocus(sender As Object, e As EventArgs) Handles txtMailOutComment.GotFocus, txtMailOutComment.Click
        If txtMailOutComment.Text = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России" Then
            txtMailOutComment.Select(0, 0)
        End If
    End Sub

    Private Sub txtNotes_GotFocus(sender As Object, e As EventArgs) Handles txtNotes.GotFocus, txtNotes.Click
        If txtNotes.Text = "Заметки" Then
            txtNotes.Select(0, 0)
        End If
    End Sub

    Private Sub txtMeasureText_LostFocus(sender As Object, e As EventArgs) Handles txtMeasureText.LostFocus
        If String.IsNullOrEmpty(txtMeasureText.Text) Then
            txtMeasureText.Text = "Формулировка для отчета АУ"
            txtMeasureText.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
    End Sub
    Private Sub txtMailOutComment_LostFocus(sender As Object, e As EventArgs) Handles txtMailOutComment.LostFocus
        If String.IsNullOrEmpty(txtMailOutComment.Text) Then
            txtMailOutComment.Text = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России"
            txtMailOutComment.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
    End Sub
    Private Sub txtNotes_LostFocus(sender As Object, e As EventArgs) Handles txtNotes.LostFocus
        If String.IsNullOrEmpty(txtNotes.Text) Then
            txtNotes.Text = "Заметки"
            txtNotes.ForeColor = Drawing.Color.Gray
        End If
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub txtMeasureText_KeyDown(sender As Object, e As KeyEventArgs) Handles txtMeasureText.KeyDown
        If txtMeasureText.Text = "Формулировка для отчета АУ" Then
            If txtMeasureText.ForeColor = Drawing.Color.Gray Then
                txtMeasureText.Text = String.Empty
                txtMeasureText.ForeColor = Control.DefaultForeColor
            End If
        End If
    End Sub
    Private Sub txtMailOutComment_KeyDown(sender As Object, e As KeyEventArgs) Handles txtMailOutComment.KeyDown
        If txtMailOutComment.Text = "Введённый текст отобразится в комментарии к отправлению на сайте Почты России" Then
            If txtMailOutComment.ForeColor = Drawing.Color.Gray Then
                txtMailOutComment.Text = String.Empty
                txtMailOutComment.ForeColor = Control.DefaultForeColor
            End If
        End If
    End Sub
    Private Sub txtNotes_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNotes.KeyDown
        If txtNotes.Text = "Заметки" Then
            If txtNotes.ForeColor = Drawing.Color.Gray Then
                txtNotes.Text = String.Empty
                txtNotes.ForeColor = Control.DefaultForeColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Выделение первого символа
    ''' </summary>
    Private Sub MaskedDate_Enter(mtb As MaskedTextBox, e As EventArgs) Handles mtbSendDate.Enter, mtbReceiptDate.Enter
        ' This is what the date mask shows with no digits. The caret move is posted with
        ' BeginInvoke, so it runs after the current focus handling finishes and leaves the caret
        ' at the first position.
        If mtb.Text = "  .  ." Then
            BeginInvoke(
                New MethodInvoker(
                    Sub()
                        mtb.Select(0, 0)
                    End Sub))
        End If
    End Sub

    ''' <summary>
    ''' Focuses the measure box with the caret at the start of the placeholder, or at the end of
    ''' real text so that typing continues it.
    ''' </summary>
    Private Sub FocusMeasureText()
        txtMeasureText.Focus()
        txtMeasureText.Select()
        If txtMeasureText.Text = "Формулировка для отчета АУ" Then
            txtMeasureText.SelectionStart = 0
        Else
            txtMeasureText.SelectionStart = txtMeasureText.Text.Length
        End If
        txtMeasureText.SelectionLength = 0
    End Sub
    Private Sub linklblPostalNumberValue_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linklblPostalNumberValue.LinkClicked
        ' Opens tracking for the number stored on the row rather than the one in the text box.
        If _mailOutRow.post_track_number IsNot Nothing Then
            Process.Start(Settings.Instance.RussianPostLink & "tracking#" & _mailOutRow.post_track_number)
        End If
    End Sub

    'allow to enter only numbers not letters

    Private Sub txtDeclaredAmount_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDeclaredAmount.KeyPress
        ' Only letters are blocked; digits, separators and other characters pass, and the pattern
        ' in ValidateForm decides.
        If Char.IsLetter(e.KeyChar) Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub txtDeclaredAmount_TextChanged(sender As Object, e As EventArgs) Handles txtDeclaredAmount.TextChanged

        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The mail's has-attachment flag is written from the list count only when no queued files
        ' remain. After a save that is always the case, while closing with unsaved added files
        ' skips the update.
        If (_mailId <> System.Guid.Empty AndAlso
            Not _attachedFiles.Any()) Then
            MailOutBO.UpdateHasPinnedFile(_mailId, (lstItems.Items.Count > 0), Nothing)
        End If
    End Sub

    Private Function GetAttachmentsFolder(Optional create As Boolean = False) As String
        ' The folder is keyed by procedure and _mailId, so it changes when _mailId does. create is
        ' False when the folder is only read.
        Return Correspondence.MailFolderLocator.GetOrCreateMailFolder(
            _manProcId, _mailId,
            DBCommon.MailTypeEnum.MailOut, create)
    End Function

#End Region

End Class
End Namespace
