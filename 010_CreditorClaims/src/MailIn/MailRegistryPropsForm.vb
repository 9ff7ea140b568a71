' Edits one outgoing-mail registry of a case and the letters in it, and can turn the registry into
' a Russian Post shipment batch. On load, the registry row and its letters are read, the grid and
' combo boxes are built, and the shared envelope, weight and totals are shown. The envelope combo
' and the weight box write their value into the letter rows. Deleted rows stay in the DataSet
' until SaveRegistry writes the registry, the changed letters and the removals. The batch path
' saves first, then creates shipments, a batch and its files, and rebuilds the grid, which
' switches to read-only controls when the reloaded registry has a portal id.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.UI.Controls
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.MailOutDS
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.RussianPost.Models
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Reports.BO
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports Correspondence

Namespace MailIn
Public Class MailRegistryPropsForm

    ''' <summary>
    ''' Shared log4net logger. Failures of permission checks, of loading shipping points and of the
    ''' batch check-in are written here rather than shown.
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(MailRegistryPropsForm))
    ''' <summary>
    ''' Key of the registry that Load and SetupGrid read from the database. Both constructors set
    ''' it; the row-taking one copies it from registryRow.registry_id.
    ''' </summary>
    Private ReadOnly _registryId As Guid = Guid.Empty
    ''' <summary>
    ''' Current registry row. SetupGrid replaces it with the first row of a fresh read, so a row
    ''' given to the constructor is swapped out on load. The save and batch code read and write this
    ''' row.
    ''' </summary>
    Private _registryRow As MailRegistryDS.MailRegistryRow
    ''' <summary>
    ''' Case key passed to the business-object calls. In enterprise mode it is also used to look up
    ''' _projectGroup.
    ''' </summary>
    Private ReadOnly _manProcId As Guid = Guid.Empty
    Public _defaultGuid As Guid = Guid.Empty
    ''' <summary>
    ''' Identifier handed to ReportBO.PrintMailRegistry when a registry form is printed.
    ''' </summary>
    Private _parentId As Guid = Guid.Empty
    Private _registryDS As MailRegistryDS
    Private _mailOutDS As MailOutDS
    ''' <summary>
    ''' Sending offices bound to cbOps and rebuilt by GetShippingPoint. In the placeholder cases the
    ''' list holds a single entry with an empty code at index 0; btnGetPostalNumbers_Click checks
    ''' for that entry before reloading.
    ''' </summary>
    Private _shippingPoints As List(Of UserShippingPoint)
    Private _isEmbedded As Boolean
    Public ReadOnly _isCreating As Boolean
    ''' <summary>
    ''' Post-box prefixes that BuildPostBoxPattern turns into a regex; matches found in recipient
    ''' addresses are copied into the letter comments before a batch is created.
    ''' </summary>
    Private ReadOnly _postBoxPrefixes As String() = {"ГСП", "Г", "НГС"}
    ''' <summary>
    ''' Prefix of the change-log entry. The constructors choose it from isCreating, and it stays
    ''' empty when logging is off.
    ''' </summary>
    Private _logAction As String = String.Empty
    Private _logText As String = String.Empty

    ''' <summary>
    ''' Строка лога вложений
    ''' </summary>
    Private _addedAttachmentsLog As String = String.Empty

    ''' <summary>
    ''' Строка лога вложений, которые удаляются
    ''' </summary>
    Private _removedAttachmentsLog As String = String.Empty

    ''' <summary>
    ''' Переменная для определения необходимости сохранения в Лог
    ''' </summary>
    Private _logChanged As Boolean = False

    ''' <summary>
    ''' шаблон для файлов ф103 (не используется)
    ''' </summary>
    Private _f103Template As String

    ''' <summary>
    ''' шаблон для файлов ф2 (не используется)
    ''' </summary>
    Private _f2Template As String

    ''' <summary>
    ''' Расширение файла, в котором хранится шаблон печатной формы, MS Word - .rtf (не используется)
    ''' </summary>
    Private _templateExtension As String = ".rtf"

    Private _isEditable As Boolean = True

    ''' <summary>
    ''' Envelope key the envelope combo currently stands for, or MultipleEnvelopeKey when the rows
    ''' differ. cmbTypeEnvelope_SelectedIndexChanged compares against it and skips rewriting the
    ''' rows when the value has not changed.
    ''' </summary>
    Private _currentEnvelopeType As String = String.Empty

    ''' <summary>
    ''' Weight shared by all live letters, or -1 when they differ; set by
    ''' dataGridView1_DataSourceChanged.
    ''' </summary>
    Private _currentWeight As Integer = 0

    ''' <summary>
    ''' Set by btnGeneratePrMail_Click from the result of the save. It is public, so code holding
    ''' the form can read it after the dialog closes.
    ''' </summary>
    Public _isBatchSubmitted As Boolean = False

    ''' <summary>
    ''' Portal shipment ids the user chose to take out of the batch while deleting letters.
    ''' SyncRemovedShipments sends them once the deletions have been saved.
    ''' </summary>
    Private _removedShipmentIds As New List(Of Integer)

    ''' <summary>
    ''' Set only in enterprise mode; passed to each PermissionChecker call in this form.
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup

    ''' <summary>
    ''' Обозначение поля пустого комбика в конверте
    ''' </summary>
    Private Const MultipleEnvelopeKey As String = "MULTIPLE"


    ''' <summary>
    ''' Список созданных ШПИ
    ''' </summary>
    Private _createdTrackNumbers As New Dictionary(Of Guid, String)

    ''' <summary>
    ''' Set by CreateBatch after the batch has been synchronised, whether or not the check-in
    ''' returned an error code. btnGetPostalNumbers_Click sends statistics only when it is True.
    ''' </summary>
    Public _isBatchCreated As Boolean = False
    ''' <summary>
    ''' Lazy cache behind MailOutEnvelopeTypes.
    ''' </summary>
    Private _envelopeTypes As Dictionary(Of String, String)

    ''' <summary>
    ''' Controls disabled while a weight cell is being edited. DisableControl pushes them and
    ''' RestoreControls pops them.
    ''' </summary>
    Private _disabledControls As New Stack(Of System.Windows.Forms.Control)

    ''' <summary>
    ''' Editing text box of the weight cell currently in edit, or Nothing. It is tracked so that its
    ''' TextChanged handler and the autocomplete menu can be detached when the grid shows another
    ''' editor.
    ''' </summary>
    Private _weightEditor As DataGridViewTextBoxEditingControl

    ''' <summary>
    ''' Autocomplete list of common weights. The constructor attaches it to txtWeightType, and
    ''' DataGridView1_EditingControlShowing attaches it to the grid's weight editor while that
    ''' editor is shown.
    ''' </summary>
    Private _weightMenu As AutocompleteMenu

    ''' <summary>
    ''' Lazy cache behind NoReturnTypes.
    ''' </summary>
    Private _noReturnTypes As Dictionary(Of PostTracking.ReturnKind, String)

    ''' <summary>
    ''' Создаёт новый экземпляр класса <see cref="MailRegistryPropsForm" />.
    ''' </summary>
    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120, 120)
        ' Declares 120×120 as the design DPI, so in Dpi mode the form scales by the ratio of the
        ' current DPI to 120. At 96 dpi, for example, the controls are drawn at 0.8 of their
        ' designed size.
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        ' Each item pairs a label, giving an approximate A4 sheet count, with a number string. All
        ' five numbers fall within the 1..100 range that IsValidWeight accepts.
        _weightMenu = New AutocompleteMenu()
        _weightMenu.AddMenuItem("20 г. ≈ 1-2 листа А4", "20")
        _weightMenu.AddMenuItem("30 г. ≈ 2-5 листов А4", "30")
        _weightMenu.AddMenuItem("60 г. ≈ 5-10 листов А4", "60")
        _weightMenu.AddMenuItem("80 г. ≈ 12 листов А4", "80")
        _weightMenu.AddMenuItem("100 г. ≈ 15 листов А4", "100")

        _weightMenu.AttachTextBox(txtWeightType)

    End Sub

    ''' <summary>
    ''' Создаёт новый экземпляр <see cref="MailRegistryPropsForm" />.
    ''' </summary>
    ''' <param name="manProcId">Идентификатор менеджерского дела.</param>
    ''' <param name="registryId">Идентификатор реестра.</param>
    ''' <param name="parentId">Идентификатор справочника исходящих.</param>
    Public Sub New(manProcId As Guid, registryId As Guid, parentId As Guid,
                   Optional isEmbedded As Boolean = False, Optional isCreating As Boolean = True)
        ' Runs the parameterless constructor first, so the components and the weight menu exist
        ' before the fields are set.
        Me.New()
        Me._manProcId = manProcId
        Me._registryId = registryId
        _parentId = parentId
        Me._isEmbedded = isEmbedded
        Me._isCreating = isCreating
        ' The log action prefix is kept only when logging is on; SaveRegistry checks the same
        ' setting before it calls SaveLog.
        If Settings.Instance.ASaveLog Then
            If isCreating Then
                Me._logAction = "Создана запись "
            Else
                Me._logAction = "Изменена запись "
            End If
        End If
        ' The project group is needed only by the enterprise permission checks; otherwise it stays
        ' Nothing.
        If (Common.g_IsEnterprise) Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Variant that takes a registry row that is already loaded. The row's key becomes _registryId,
    ''' and Load still rereads the registry from the database by that key.
    ''' </summary>
    Public Sub New(manProcId As Guid, parentId As Guid, registryRow As MailRegistryDS.MailRegistryRow,
                   Optional isCreating As Boolean = True)
        Me.New()
        Me._manProcId = manProcId
        Me._registryId = registryRow.registry_id
        _parentId = parentId
        _registryRow = registryRow
        Me._isCreating = isCreating
        If Settings.Instance.ASaveLog Then
            If isCreating Then
                Me._logAction = "Создана запись "
            Else
                Me._logAction = "Изменена запись "
            End If
        End If
        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Live letters, meaning rows not marked Deleted. The Where is lazy, so each use reads the
    ''' table's current state; before the DataSet is loaded the result is an empty list.
    ''' </summary>
    Private ReadOnly Property NotDeletedIncludedMail As IEnumerable(Of MailOutRow)
        Get
            Dim rows As IEnumerable(Of MailOutRow)
            If _mailOutDS IsNot Nothing Then
                rows = _mailOutDS.MailOut.Where(Function(row) Not row.RowState = DataRowState.Deleted)
            Else
                rows = New List(Of MailOutRow)
            End If
            Return rows
        End Get
    End Property

    ''' <summary>
    ''' The keys are the values stored in type_envelope, and the values are the texts shown in the
    ''' grid's envelope column. The dictionary is built once, on first use.
    ''' </summary>
    Private ReadOnly Property MailOutEnvelopeTypes As Dictionary(Of String, String)
        Get
            If _envelopeTypes Is Nothing Then
                _envelopeTypes = New Dictionary(Of String, String)
                _envelopeTypes.Add("C4", "C4")
                _envelopeTypes.Add("C5", "C5")
                _envelopeTypes.Add("C6", "C6")
                _envelopeTypes.Add("DL", "DL")
                _envelopeTypes.Add("A6", "A6")
                _envelopeTypes.Add("A7", "А7")
            End If
            Return _envelopeTypes
        End Get
    End Property

    ''' <summary>
    ''' Labels for the three return options bound to cmbNoReturn; built once, on first use.
    ''' </summary>
    Private ReadOnly Property NoReturnTypes As Dictionary(Of PostTracking.ReturnKind, String)
        Get
            If _noReturnTypes Is Nothing Then
                _noReturnTypes = New Dictionary(Of PostTracking.ReturnKind, String) From {
                    {PostTracking.ReturnKind.None, "По умолчанию"},
                    {PostTracking.ReturnKind.NoReturn, "Возврату не подлежат"},
                    {PostTracking.ReturnKind.Return, "Возврату подлежат"}}
            End If
            Return _noReturnTypes
        End Get
    End Property

    ''' <summary>
    ''' Настраивает таблицу писем реестра.
    ''' </summary>
    Private Sub SetupGrid()
        ' Rereads the registry and its letters and replaces the DataSets held by the form.
        ' CreateBatch relies on this to show the portal ids written while the batch was created.
        _registryDS = MailRegistryBO.GetById(Me._manProcId, Me._registryId)
        _mailOutDS = MailOutBO.GetMailByMailRegistryID(Me._manProcId, Me._registryId)
        _registryRow = _registryDS.MailRegistry(0)
        ' Missing values get defaults before binding: a weight of 0 becomes 20 and an empty
        ' envelope becomes C4. These edits mark the rows Modified, so SaveRegistry writes them
        ' back through MailOutBO.Update.
        For Each mailRow As MailOutRow In _mailOutDS.MailOut
            If mailRow.weight = 0 Then
                mailRow.weight = 20
            End If
            If mailRow.type_envelope = String.Empty Then
                mailRow.type_envelope = "C4"
            End If
        Next
        ' Binding the typed table makes the grid generate one column per field. All of them are
        ' hidden below, and only the chosen ones are shown again.
        DataGridView1.DataSource = _mailOutDS.MailOut
        DataGridView1.DefaultCellStyle.Font = New Drawing.Font("Tahoma", 9.25)
        DataGridView1.RowHeadersWidth = 23
        DataGridView1.DefaultCellStyle.SelectionBackColor = CreditorClaims.ColorPalette.LightGray
        DataGridView1.DefaultCellStyle.SelectionForeColor = Color.Black
        DataGridView1.GridColor = Color.White
        DataGridView1.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
        DataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

        DataGridView1.EnableHeadersVisualStyles = False
        DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.ControlLight
        DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
        DataGridView1.ColumnHeadersHeight = 43

        DataGridView1.RowHeadersDefaultCellStyle.Font = New Drawing.Font("Tahoma", 9.75)
        DataGridView1.RowHeadersDefaultCellStyle.BackColor = SystemColors.ControlLight
        DataGridView1.RowHeadersDefaultCellStyle.SelectionBackColor = DataGridView1.RowHeadersDefaultCellStyle.BackColor
        DataGridView1.RowHeadersDefaultCellStyle.SelectionForeColor = Color.Black
        DataGridView1.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised

        DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        DataGridView1.AllowUserToResizeRows = False
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.AllowUserToDeleteRows = False
        ' Cells enter edit mode only through BeginEdit calls, such as the one in
        ' DataGridView1_CellMouseClick.
        DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically

        For Each column As DataGridViewColumn In DataGridView1.Columns
            column.Visible = False
        Next
        Dim mail_no As DataGridViewColumn = DataGridView1.Columns("mail_number")
        mail_no.Visible = True
        mail_no.HeaderText = "№ исх."
        mail_no.DisplayIndex = 0
        ' Widths are fractions of the grid width at setup time. For example, a 1000 px grid gives
        ' the number column 50 px and the addressee column 435 px.
        mail_no.Width = CInt(DataGridView1.Width * 0.05)
        mail_no.ReadOnly = True

        Dim sender As DataGridViewColumn = DataGridView1.Columns("sender")
        sender.Visible = True
        sender.HeaderText = "Адресат"
        sender.DisplayIndex = 1
        sender.Width = CInt(DataGridView1.Width * 0.435)
        sender.ReadOnly = True

        Dim shpi As DataGridViewColumn = DataGridView1.Columns("post_track_number")
        shpi.Visible = True
        shpi.HeaderText = "ШПИ"
        shpi.DisplayIndex = 2
        shpi.Width = CInt(DataGridView1.Width * 0.14)
        shpi.ReadOnly = True

        ' The weight is shown in a new text column bound to the weight field. It accepts at most
        ' three typed characters, becomes read-only once the registry has a portal id, and is
        ' checked in DataGridView1_CellValidating.
        Dim weight As New DataGridViewTextBoxColumn()
        weight.HeaderText = "Вес, грамм"
        DataGridView1.Columns.Add(weight)
        weight.DisplayIndex = 5
        weight.Width = CInt(DataGridView1.Width * 0.12)
        weight.DataPropertyName = "weight"
        weight.ReadOnly = Not _registryRow.russian_post_id = String.Empty
        weight.MaxInputLength = 3
        weight.ValueType = GetType(Integer)
        AddHandler DataGridView1.CellValidating, AddressOf DataGridView1_CellValidating
        AddHandler DataGridView1.EditingControlShowing, AddressOf DataGridView1_EditingControlShowing

        Dim declared_amount As DataGridViewColumn = DataGridView1.Columns("declared_amount")
        declared_amount.Visible = True
        declared_amount.HeaderText = "Объявленная ценность, руб"
        declared_amount.DisplayIndex = 6
        declared_amount.Width = CInt(DataGridView1.Width * 0.11)
        declared_amount.ReadOnly = True
        declared_amount.DefaultCellStyle.Format = "N2"

        ' The envelope column is a combo over MailOutEnvelopeTypes; it stores the key in
        ' type_envelope and shows the value.
        Dim type_envelope As New DataGridViewComboBoxColumn()
        type_envelope.DataSource = New BindingSource(MailOutEnvelopeTypes, Nothing)
        type_envelope.HeaderText = "Конверт"
        type_envelope.DisplayMember = "Value"
        type_envelope.ValueMember = "Key"
        DataGridView1.Columns.Add(type_envelope)
        type_envelope.DisplayIndex = 7
        type_envelope.Width = CInt(DataGridView1.Width * 0.11)
        type_envelope.DataPropertyName = "type_envelope"
        type_envelope.ReadOnly = Not _registryRow.russian_post_id = String.Empty

        'Способ уведомлений
        cmbTypeNotice.DataSource = New BindingSource(DBCommon.MailOutNotificationTypes, Nothing)
        cmbTypeNotice.DisplayMember = "Value"
        cmbTypeNotice.ValueMember = "Key"
        ' Before the portal batch exists the notification combo can be edited. Afterwards it is
        ' hidden, and a read-only text box shows the same text.
        cmbTypeNotice.SelectedValue = _registryRow.type_notification
        cmbTypeNotice.Visible = _registryRow.russian_post_id = String.Empty
        txtTypeNoticeReadOnly.Text = cmbTypeNotice.Text
        txtTypeNoticeReadOnly.ReadOnly = True
        txtTypeNoticeReadOnly.Visible = Not _registryRow.russian_post_id = String.Empty

        'Способ оплаты
        Dim post_type_payment As Dictionary(Of String, String) = GetPaymentTypes(_mailOutDS)
        ' The payment choices depend on the declared values of the letters; see GetPaymentTypes.
        cmbTypePayment.DataSource = New BindingSource(post_type_payment, Nothing)
        cmbTypePayment.DisplayMember = "Value"
        cmbTypePayment.ValueMember = "Key"

        ' A new registry starts from the payment type last saved in settings, if that type is
        ' still offered; an existing registry starts from its stored type. Otherwise the first
        ' option is chosen. Example: settings hold stamp, but GetPaymentTypes removed stamp for
        ' letters with declared value, so index 0, cashless, is selected.
        If _isCreating Then
            Dim index As String = Settings.Instance.AMailRegistryTypePayment
            If String.IsNullOrEmpty(index) OrElse (Not post_type_payment.ContainsKey(index)) Then
                cmbTypePayment.SelectedIndex = 0
            Else
                cmbTypePayment.SelectedValue = index
            End If
        Else
            If _registryRow.Istype_paymentNull OrElse Not post_type_payment.ContainsKey(_registryRow.type_payment) Then
                cmbTypePayment.SelectedIndex = 0
            Else
                cmbTypePayment.SelectedValue = _registryRow.type_payment
            End If
        End If

        ' The envelope combo must be filled before DataGridView1_SelectionChanged selects a value
        ' in it.
        FillTypeEnvelope()

        ' Both helpers read the first group of rows, so they run only when the table has rows.
        If _mailOutDS.MailOut.Count > 0 Then

            dataGridView1_DataSourceChanged()
            DataGridView1_SelectionChanged()

        End If

        ' With a portal id the form switches to read-only views. This step runs last so that the
        ' read-only boxes copy the texts the combos already show.
        If Not _registryRow.russian_post_id = String.Empty Then

            OffUIControls()

        End If

    End Sub

    ''' <summary>
    ''' Colours the weight cell editor while the user types: white for 1..100, the validation error
    ''' colour otherwise.
    ''' </summary>
    Private Sub WeightEditor_TextChanged(sender As Object, e As EventArgs)
        If IsValidWeight(_weightEditor.Text) Then
            _weightEditor.BackColor = Color.White
            Return
        End If
        _weightEditor.BackColor = ValidationContext.GetBadValueColor()
    End Sub

    ''' <summary>
    ''' The grid can reuse one editing control across cells, so the previous editor is first
    ''' detached from the menu and from its TextChanged handler. Only the editor of a weight cell is
    ''' then hooked up.
    ''' </summary>
    Private Sub DataGridView1_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        If _weightEditor IsNot Nothing Then
            _weightMenu.DeattachTextBox(_weightEditor)
            RemoveHandler _weightEditor.TextChanged, AddressOf WeightEditor_TextChanged
            _weightEditor = Nothing
        End If

        If DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex).DataPropertyName = "weight" Then
            Me._weightEditor = TryCast(e.Control, DataGridViewTextBoxEditingControl)
            If _weightEditor IsNot Nothing Then
                AddHandler _weightEditor.TextChanged, AddressOf WeightEditor_TextChanged
                _weightMenu.AttachTextBox(_weightEditor)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only weight cells are checked; the other visible columns are read-only or combos.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)

        If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "weight" Then
            ValidateWeightCell(e)
        End If

    End Sub

    ''' <summary>
    ''' Проверяет валидность содержимого ячеек таблицы
    ''' </summary>
    Private Sub ValidateWeightCell(e As DataGridViewCellValidatingEventArgs)

        Dim name As String = DataGridView1.Columns(e.ColumnIndex).HeaderText

        If Not IsValidWeight(CStr(e.FormattedValue)) Then

            ' Cancelling keeps the cell in edit mode, so the user cannot leave it with an invalid
            ' weight; focus goes back to the editor.
            e.Cancel = True

            If _weightEditor IsNot Nothing Then

                _weightEditor.Focus()

            End If

        End If

    End Sub

    ''' <summary>
    ''' A weight must be a whole number of grams from 1 to 100. For example, "20" and "100" pass,
    ''' while "", "0", "101" and "2.5" fail.
    ''' </summary>
    Private Function IsValidWeight(value As String) As Boolean

        Dim weight As Integer = 0

        If String.IsNullOrEmpty(value) Then

            Return False

        ElseIf Not Integer.TryParse(value, weight) Then

            Return False

        ElseIf weight < 1 OrElse weight > 100 Then

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' деактивируем элементы на основном доп.окне
    ''' </summary>
    Private Sub OffUIControls()

        ' The payment combo is replaced by a read-only text box showing the text of its current
        ' selection.
        cmbTypePayment.Visible = False
        txtTypePaymentReadOnly.Text = cmbTypePayment.Text
        txtTypePaymentReadOnly.Visible = True

        Dim r = _registryRow
        ' The weight box becomes read-only only when the portal id is present and non-empty, but
        ' its background is set to the control colour in either case.
        txtWeightType.ReadOnly = Not r.Isrussian_post_idNull() AndAlso Not String.IsNullOrEmpty(r.russian_post_id)
        txtWeightType.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)

        cmbTypeEnvelope.Visible = _registryRow.russian_post_id = String.Empty
        txtTypeEnvelopeReadOnly.Text = cmbTypeEnvelope.Text
        txtTypeEnvelopeReadOnly.ReadOnly = True
        txtTypeEnvelopeReadOnly.Visible = Not _registryRow.russian_post_id = String.Empty
        mtbSendDate.ReadOnly = True
        btnGetPostalNumbers.Visible = False
        btnF103.Visible = True
        btnEnvelopes.Visible = True
        btnNotifications.Visible = True
        ' The notices button is disabled when the registry's notification type is without_notice.
        btnNotifications.Enabled = _registryRow.type_notification <> "without_notice"
        lblShippingNameValueEmpty.Visible = False
        ' The sending office and the return option can no longer change once the registry has a
        ' portal id.
        cbOps.Enabled = False
        cmbNoReturn.Enabled = False
    End Sub

    ''' <summary>
    ''' Метод создает список возможных видов оплаты
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPaymentTypes(mailData As MailOutDS) As Dictionary(Of String, String)

        ' The result of this declared-value check decides whether the list is narrowed below; when
        ' it is False, all four payment types are offered. The check reads the form's loaded
        ' letters.
        Dim allFilledOrAllZero As Boolean = CreditorClaims.RussianPostService.HasMixedDeclaredValues(_mailOutDS.MailOut.ToList())
        Dim MailOut As New Dictionary(Of String, String)
        MailOut.Add("stamp", "Марка")
        MailOut.Add("franking", "Франкировка")
        MailOut.Add("cashless", "Безналичный")
        MailOut.Add("online_payment_mark", "Знак онлайн-оплаты")

        ' Only the first live letter decides. A declared value above zero leaves cashless and
        ' online payment mark; otherwise stamp, franking and online payment mark remain. Example:
        ' a first letter declared at 500.00 leaves cashless and Знак онлайн-оплаты.
        If allFilledOrAllZero AndAlso NotDeletedIncludedMail.Any() Then
            Dim row As MailOutDS.MailOutRow
            row = NotDeletedIncludedMail.First()
            If Not row.Isdeclared_amountNull AndAlso row.declared_amount > 0 Then
                MailOut.Remove("stamp")
                MailOut.Remove("franking")
            Else
                MailOut.Remove("cashless")
            End If

        End If
        Return MailOut
    End Function

#Region " Работа со списком получателей писем "
    ''' <summary>
    ''' Заполняет комбобокс типом конверта в зависимости от существующих картон
    ''' </summary>
    Private Sub FillTypeEnvelope()

        Dim groupcount As Integer = NotDeletedIncludedMail.GroupBy(Function(row) row.type_envelope).Count()

        ' The MULTIPLE entry comes first, so index 0 is the "Разные" item that is selected when
        ' nothing is bound. The other entries come from DBCommon.MailOutEnvelopeTypes.
        Dim combo_type_envelope As New Dictionary(Of String, String)
        combo_type_envelope.Add(MultipleEnvelopeKey, "Разные")

        For Each pair As KeyValuePair(Of String, String) In DBCommon.MailOutEnvelopeTypes

            combo_type_envelope.Add(pair.Key, pair.Value)

        Next

        cmbTypeEnvelope.DataSource = New BindingSource(combo_type_envelope, Nothing)

    End Sub

    ''' <summary>
    ''' Добавляет тип конверта в комбик
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged()

        ' Called directly after load and after cell edits, not as a grid event. Without a data
        ' source the combo falls back to index 0.
        If DataGridView1.DataSource Is Nothing Then

            If cmbTypeEnvelope.Items.Count > 0 Then
                cmbTypeEnvelope.SelectedIndex = 0
            End If

            Exit Sub

        End If

        Dim gr = NotDeletedIncludedMail.GroupBy(Function(row) row.type_envelope)

        ' Two or more envelope groups select MULTIPLE, and one group selects its key; for example,
        ' C4, C4 and C5 give MULTIPLE. _currentEnvelopeType is set before SelectedValue, so
        ' cmbTypeEnvelope_SelectedIndexChanged sees no change and does not rewrite the rows.
        If gr.Count() > 1 Then

            _currentEnvelopeType = MultipleEnvelopeKey
            cmbTypeEnvelope.SelectedValue = MultipleEnvelopeKey

        Else

            _currentEnvelopeType = gr(0).Key
            cmbTypeEnvelope.SelectedValue = gr(0).Key

        End If
    End Sub

    ''' <summary>
    ''' Добавляет вес отправления в UI
    ''' </summary>
    Private Sub dataGridView1_DataSourceChanged()

        ' Called directly, not as an event. The white background is set only while the weight box
        ' can be edited.
        If DataGridView1.DataSource Is Nothing Then Return

        If Not txtWeightType.ReadOnly Then
            txtWeightType.BackColor = System.Drawing.Color.White
        End If

        Dim gr = NotDeletedIncludedMail.GroupBy(Function(row) row.weight)

        ' Two or more distinct weights blank the box and store -1: weights 20, 20 and 30 blank it,
        ' while 30 and 30 show 30. The delete button is enabled only while more than one live row
        ' exists, so after a delete at least one group remains for gr(0).
        If gr.Count() > 1 Then

            _currentWeight = -1
            txtWeightType.Text = String.Empty

        Else

            _currentWeight = gr(0).Key
            txtWeightType.Text = gr(0).Key.ToString

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Обрабатывает событие <see cref="Form.Load"/>.
    ''' </summary>
    ''' <param name="sender">Отправитель события.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub FormMailRegistryProps_Load(sender As Object, e As EventArgs) Handles Me.Load

        Text = "Реестр исходящей корреспонденции"
        _registryDS = MailRegistryBO.GetById(Me._manProcId, Me._registryId)
        _mailOutDS = MailOutBO.GetMailByMailRegistryID(Me._manProcId, Me._registryId)
        _registryRow = _registryDS.MailRegistry(0)

        'Номер цифрой
        For Each row As MailOutRow In _mailOutDS.MailOut
            row._mail_no = StringUtil.CastStrToLong(row.mail_number)
        Next

        ' SetupGrid builds the grid and the combos; ShowShippingInfo then fills in the batch name
        ' and amount from the row that SetupGrid loaded.
        SetupGrid()
        ShowShippingInfo()

        cmbNoReturn.DataSource = New BindingSource(NoReturnTypes, Nothing)

        ' The stored no_return number is cast to the enum so that it matches the keys of
        ' NoReturnTypes.
        cmbNoReturn.SelectedValue = CType(_registryRow.no_return, PostTracking.ReturnKind)

        ' A missing help icon is ignored, and the form opens without it.
        Try
            pbNoReturn.Image = IconList.GetImage("quest_black.png")
        Catch ex As Exception

        End Try

        ' Sorts the grid's bound view by the _mail_no column, through the form's binding context.
        CType(CType(BindingContext(_mailOutDS.MailOut), CurrencyManager).List, DataView).Sort = "_mail_no"

        ' Runs after SetupGrid, so IsPackageCreated reads the freshly loaded row.
        GetShippingPoint()

        txtRegistryNumber.Text = _registryRow.registry_number
        txtDocumentName.Text = _registryRow.registry_name
        ' A registry with no send date shows today's date.
        If _registryRow.Issend_dateNull Then
            mtbSendDate.Text = DateTime.Now.ToShortDateString()
        Else
            mtbSendDate.Text = _registryRow.send_date.ToShortDateString()
        End If

        txtNotes.Text = _registryRow.notes

        ' Totals, the post cheque link and the button states come last because each reads the
        ' loaded letters or the loaded row.
        ShowTotals()
        UpdatePostTransactionLink()
        UpdateRegistryButtons()

    End Sub

    ''' <summary>
    ''' A batch counts as created when the row has a non-empty portal batch name; a null name and an
    ''' empty name both mean no batch.
    ''' </summary>
    Private Function IsPackageCreated() As Boolean
        If _registryRow.Isrussian_post_batch_nameNull Then
            Return False
        Else
            If Not String.IsNullOrEmpty(_registryRow.russian_post_batch_name) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Three cases fill the office list. An existing batch shows only its stored office. With
    ''' portal tokens, the offices are loaded from the service. Without tokens, a single placeholder
    ''' explains that credentials are needed.
    ''' </summary>
    Private Sub GetShippingPoint()

        _shippingPoints = New List(Of UserShippingPoint)
        Dim shippingPoint As New UserShippingPoint()
        Dim shippingPointDefaultIndex As Integer = -1
        If IsPackageCreated() Then
            cbOps.Enabled = False
            If Not _registryRow.Ispostoffice_codeNull Then
                shippingPoint.OperatorPostCode = _registryRow.postoffice_code
            End If
            If Not _registryRow.Ispostoffice_addressNull Then
                shippingPoint.OperatorPostAddress = _registryRow.postoffice_address
            End If
            _shippingPoints.Add(shippingPoint)
        ElseIf CreditorClaims.RussianPostService.HasTokens() Then

            'Настоящий вызов сервиса Почты России
            Try
                _shippingPoints = CreditorClaims.RussianPostBatchService.LoadShippingPoints()

                ' An empty list gets a placeholder entry and disables both batch creation and the
                ' choice of office.
                If _shippingPoints.Count = 0 Then
                    Alert.Warning(Nothing, "Не найдены доступные для выбора отделения отправки. Пожалуйста, проверьте список отделений в Личном Кабинете на сайте Почты России  https://otpravka.pochta.ru/")
                    shippingPoint.OperatorPostCode = ""
                    shippingPoint.OperatorPostAddress = "Список отделений для отправки пуст"
                    _shippingPoints.Add(shippingPoint)
                    btnGetPostalNumbers.Enabled = False
                    cbOps.Enabled = False
                Else
                    ' Preselects the office whose address matches the one remembered in settings.
                    ' A result of -1, meaning no match, leaves the combo's default selection.
                    shippingPointDefaultIndex = _shippingPoints.FindIndex(Function(m) m.OperatorPostAddress = Settings.Instance.AMailRegistryShippingPoint)
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при получении списка приёма отправлений: {0}", ex)
                ' An empty point, as the save and the batch read the selected one; its empty address
                ' keeps the office remembered for the next registry.
                shippingPoint.OperatorPostCode = ""
                shippingPoint.OperatorPostAddress = ""
                _shippingPoints.Add(shippingPoint)
                cbOps.Enabled = False
            End Try
        Else
            shippingPoint.OperatorPostCode = ""
            shippingPoint.OperatorPostAddress = "Для получения списка отделений для отправки необходимо указать учётные данные"
            _shippingPoints.Add(shippingPoint)
        End If

        ' The combo's value is the post code and its display text is ReadableName. CreateBatch and
        ' SyncRemovedShipments read both the value and the address of the selected item.
        cbOps.DataSource = _shippingPoints
        cbOps.ValueMember = "OperatorPostCode"
        cbOps.DisplayMember = "ReadableName"

        If shippingPointDefaultIndex <> -1 Then
            cbOps.SelectedIndex = shippingPointDefaultIndex
        End If

    End Sub

    ''' <summary>
    ''' Chooses the Russian plural of "адресат" from the last two digits of the count. 1 and 21 give
    ''' "адресат"; 11 gives "адресатов"; 3 and 24 give "адресата"; 12 to 14 give "адресатов"; 5 and
    ''' 100 give "адресатов".
    ''' </summary>
    Private Sub ShowTotals()
        ' The count is the table's row count, while the weight and declared sums below use only
        ' live rows.
        Dim count As Integer = _mailOutDS.MailOut.Count

        Dim GetLetters As String

        'Отрисовка полной строки 'адресаты'
        Select Case count Mod 10
            Case 1
                If count Mod 100 = 11 Then
                    GetLetters = " адресатов"
                Else
                    GetLetters = " адресат"
                End If
                lblRecipientsCount.Text = count.ToString() & GetLetters
            Case 2, 3, 4
                If count Mod 100 > 10 AndAlso count Mod 100 < 20 Then
                    GetLetters = " адресатов"
                    lblRecipientsCount.Text = count.ToString() & GetLetters
                Else
                    GetLetters = " адресата"
                    lblRecipientsCount.Text = count.ToString() & GetLetters
                End If
            Case Else
                GetLetters = " адресатов"
                lblRecipientsCount.Text = count.ToString() & GetLetters
        End Select

        ' Total weight in grams and total declared value over the live letters; for example, three
        ' letters of 20 g give "60 г".
        Dim AllWeight As Integer = NotDeletedIncludedMail.Sum(Function(m) m.weight)
        lblTotalWeight.Text = AllWeight.ToString() & " г"

        Dim DeclaredAmountWeight As Decimal = NotDeletedIncludedMail.Sum(Function(m) m.declared_amount)
        lblDeclaredValue.Text = StringUtils.FormatCurrency(DeclaredAmountWeight)
    End Sub

    ''' <summary>
    ''' Takes the text from the column at index 2 of the underlying DataView row, and shows an empty
    ''' string when that value is null.
    ''' </summary>
    Private Sub MailGrid_CellFormat(sender As Object, e As CreditorClaims.CellFormatEventArgs)

        Dim rowView As DataView = CType(e.Source.List, DataView)
        If rowView(e.Row).Row.IsNull(2) Then
            e.Text = ""
            Return
        End If
        e.Text = CStr(rowView(e.Row)(2))

    End Sub

    ''' <summary>
    ''' Counts live rows. Deleting needs at least two, so a delete always leaves at least one
    ''' letter; printing needs one.
    ''' </summary>
    Private Sub UpdateRegistryButtons()
        Dim count As Integer = 0
        For Each row As MailOutRow In _mailOutDS.MailOut
            If row.RowState <> DataRowState.Deleted Then
                count += 1
            End If
        Next
        btnDeleteMailOut.Enabled = count > 1
        btnPrintRegistry.Enabled = count > 0
    End Sub

    ''' <summary>
    ''' Appends a form suffix, and the extension is "xls" only for the Excel report. For example,
    ''' name "Реестр", number "15" and report 103 give "Реестр ф103 №15". An exception in the
    ''' permission check is logged and nothing is printed.
    ''' </summary>
    Private Sub PrintRegistry(reportName As String)
        Dim documentName As String
        Dim extension As String
        Dim view As DataView
        Try
            ' Printing needs the Create permission in enterprise mode.
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        documentName = txtDocumentName.Text
        extension = "doc"
        If reportName = "MailOutReestr" Then
            documentName &= " ф1"
        End If
        If reportName = "MailOutReestr2" Then
            documentName &= " ф2"
        End If
        If reportName = "MailOutReestr103" Then
            documentName &= " ф103"
        End If
        If reportName = "MailOutReestr103_excel" Then
            documentName &= " ф103 (Excel)"
            extension = "xls"
        End If
        documentName = documentName & " №" & txtRegistryNumber.Text
        ' The sort expression of the registry view is passed to the report together with the
        ' file-storage checkbox and _parentId.
        view = CType(CType(BindingContext(_registryDS.MailRegistry), CurrencyManager).List, DataView)
        ReportBO.PrintMailRegistry(_manProcId, _registryRow, view.Sort, reportName, documentName, cbSaveInFileStorage.Checked, _parentId, extension)
    End Sub

    ''' <summary>
    ''' Returns an empty list unless the envelope-printing integration setting is on, in which case
    ''' the names come from that integration.
    ''' </summary>
    Private Function GetRegisterTemplateNames() As IList
        Dim names As IList = New ArrayList()
        If Settings.Instance.AIntegrationPEP Then
            names = GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.GetRegisterTemplateNames()
        End If
        Return names
    End Function

    Private Sub UnsupportedAction_Click(sender As Object, e As EventArgs)
        Throw New NotSupportedException("Не поддерживается до актуализации")
    End Sub

    ''' <summary>
    ''' Deleting needs the Delete permission in enterprise mode. An error in the check is logged,
    ''' and nothing is deleted.
    ''' </summary>
    Private Sub DeleteSelectedMail()
        Dim ex As Exception
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch accessEx As Exception
            ex = accessEx
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        Dim mailIds As List(Of Guid)
        Dim russianPostId, question As String
        ' Requires a loaded registry and the user's confirmation.
        If _registryDS IsNot Nothing AndAlso Alert.YesNo(Me, "Вы действительно хотите удалить документ(ы) из реестра?") Then
            Dim manager As BindingManagerBase = BindingContext(_mailOutDS.MailOut)
            mailIds = New List(Of Guid)
            ' The loop walks the bound positions, but only the grid's current row matches, so at
            ' most one letter is collected per call.
            For i As Integer = 0 To manager.Count - 1
                If DataGridView1.CurrentRow.Index = i Then
                    mailIds.Add(CType(DataGridView1.CurrentRow.Cells("mail_id").Value, Guid))
                    russianPostId = DataGridView1.CurrentRow.Cells("russian_post_id").Value.ToString()
                    question = String.Format("Исходящее №{0} включенно в партию отправления на сайте Почта России. " & vbCrLf & vbCrLf & "Удалить отправление из партии?", DataGridView1.CurrentRow.Cells("mail_number").Value.ToString())
                    ' For a letter already sent to the portal the user is asked a second question.
                    ' A Yes queues its numeric shipment id in _removedShipmentIds for
                    ' SyncRemovedShipments at save time.
                    If russianPostId <> String.Empty AndAlso Alert.YesNo(Me, String.Format(question)) Then
                        _removedShipmentIds.Add(CInt(russianPostId))
                    End If
                End If
            Next
            ' Rows are only marked Deleted in the DataSet here; the database changes when
            ' SaveRegistry calls RemoveFromMailRegistry.
            For Each mailId As Guid In mailIds
                _mailOutDS.MailOut.FindBymail_id(mailId).Delete()
            Next
            ' Refreshes the weight box, the buttons, the totals and the OK button for the letters
            ' that remain.
            DataGridView1.Refresh()
            dataGridView1_DataSourceChanged()
            UpdateRegistryButtons()
            ShowTotals()
            btnOk.Enabled = ValidateForm()
        End If
    End Sub

    ''' <summary>
    ''' The number and the name are required, and the date must be valid. The weight box is checked
    ''' only when all live letters share one weight. Example: with weights 20 and 30 the box is
    ''' blank, isSameWeight is False, and the empty box is marked valid.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim context As New ValidationContext(tolValidation)
        context.ValidateRequired(txtRegistryNumber, -1, False)
        context.ValidateRequired(txtDocumentName, -1, False)
        context.ValidateDate(mtbSendDate, False)
        Dim isSameWeight As Boolean = NotDeletedIncludedMail.GroupBy(Function(row) row.weight).Count() = 1
        ValidateWeight(context, isSameWeight)
        If _mailOutDS IsNot Nothing Then
            Dim view As DataView = CType(CType(BindingContext(_mailOutDS.MailOut), CurrencyManager).List, DataView)
        End If
        Return context.Validated
    End Function

    ''' <summary>
    ''' Overload that builds its own validation context; used when only the weight box is checked.
    ''' </summary>
    Private Function ValidateWeight(checkValue As Boolean) As Boolean
        Dim context As New ValidationContext(tolValidation)
        Return ValidateWeight(context, checkValue)
    End Function

    ''' <summary>
    ''' A read-only weight box is left unmarked. Otherwise the box is marked valid when checking is
    ''' off or its text lies in 1..100; if not, it is marked as an error and coloured.
    ''' </summary>
    Private Function ValidateWeight(context As ValidationContext, checkValue As Boolean) As Boolean
        If Not txtWeightType.ReadOnly Then
            If Not checkValue OrElse IsValidWeight(txtWeightType.Text) Then
                context.MarkValid(txtWeightType)
                txtWeightType.BackColor = Color.White
            Else
                context.MarkError(txtWeightType, "")
                txtWeightType.BackColor = ValidationContext.GetBadValueColor()
            End If
        End If
        Return context.Validated
    End Function

    ''' <summary>
    ''' Saving needs the Create permission in enterprise mode. A denial or a failing check cancels
    ''' the dialog instead of saving.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                DialogResult = DialogResult.Cancel
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            DialogResult = DialogResult.Cancel
            Return
        End Try
        SaveRegistry(False)
    End Sub

    ''' <summary>
    ''' Saves the registry and its letters. The change log is built before any field of _registryRow
    ''' is overwritten, because BuildChangeLog compares the stored values with the text boxes;
    ''' moving it below the SetDbValue calls would make every field read as unchanged. After that
    ''' the registry row is saved, then modified letters, then deleted letters. Portal shipments are
    ''' synced only after the deletions are written. Any exception is shown and sets DialogResult to
    ''' None, so the dialog stays open. Returns whether the registry was saved.
    ''' </summary>
    Private Function SaveRegistry(Optional skipLog As Boolean = False) As Boolean
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Invalid input saves nothing and keeps the dialog open by setting DialogResult to
            ' None.
            If Not ValidateForm() Then
                DialogResult = DialogResult.None
                Return False
            End If
            If _isCreating Then
                _logText = BuildCreateLog()
            Else
                _logText = BuildChangeLog()
            End If
            ' Form values are copied into the registry row as strings through DBCommon.SetDbValue.
            DBCommon.SetDbValue(_registryRow, "registry_number", txtRegistryNumber.Text, DBCommon.DBTypeEnum.DB_STRING)
            DBCommon.SetDbValue(_registryRow, "registry_name", txtDocumentName.Text, DBCommon.DBTypeEnum.DB_STRING)
            ' An invalid date is stored as an empty string.
            If ValidationContext.DateIsValid(mtbSendDate, False) Then
                DBCommon.SetDbValue(_registryRow, "send_date", mtbSendDate.Text, DBCommon.DBTypeEnum.DB_STRING)
            Else
                DBCommon.SetDbValue(_registryRow, "send_date", String.Empty, DBCommon.DBTypeEnum.DB_STRING)
            End If
            DBCommon.SetDbValue(_registryRow, "notes", txtNotes.Text, DBCommon.DBTypeEnum.DB_STRING)
            ' mail_count counts live letters only; for example, five rows with one deleted store
            ' 4.
            Dim activeRows As List(Of MailOutRow) = _mailOutDS.MailOut.Where(Function(row) Not row.RowState = DataRowState.Deleted).ToList()
            DBCommon.SetDbValue(_registryRow, "mail_count", CStr(activeRows.Count), CType(0, DBCommon.DBTypeEnum))
            DBCommon.SetDbValue(_registryRow, "type_notification", cmbTypeNotice.SelectedValue.ToString(), DBCommon.DBTypeEnum.DB_STRING)
            DBCommon.SetDbValue(_registryRow, "type_payment", cmbTypePayment.SelectedValue.ToString(), DBCommon.DBTypeEnum.DB_STRING)
            DBCommon.SetDbValue(_registryRow, "no_return", CStr(cmbNoReturn.SelectedValue), CType(11, DBCommon.DBTypeEnum))
            ' The chosen payment type is remembered in settings, and SetupGrid offers it first for
            ' the next new registry.
            Settings.Instance.AMailRegistryTypePayment = _registryRow.type_payment
            ' MULTIPLE stands for mixed envelopes, so the registry's own envelope type is set to
            ' null. A single type is stored on the registry and remembered in settings.
            If cmbTypeEnvelope.SelectedValue <> MultipleEnvelopeKey Then
                DBCommon.SetDbValue(_registryRow, "type_envelope", cmbTypeEnvelope.SelectedValue.ToString(), DBCommon.DBTypeEnum.DB_STRING)
                Settings.Instance.AMailRegistryTypeEnvelope = _registryRow.type_envelope
            Else
                _registryRow.Settype_envelopeNull()
            End If
            MailRegistryBO.Update(_registryDS)
            ' Modified letters include the weight and envelope defaults set in SetupGrid, as well
            ' as edits made in the grid or through the shared controls.
            If _mailOutDS.HasChanges(DataRowState.Modified) Then
                MailOutBO.Update(_mailOutDS, Nothing)
            End If
            If _mailOutDS.HasChanges(DataRowState.Deleted) Then
                MailOutBO.RemoveFromMailRegistry(_mailOutDS, _manProcId, _registryRow.registry_id)
                SyncRemovedShipments()
            End If
            ' The chosen office is remembered only while no batch exists and its address is
            ' non-empty; GetShippingPoint matches this address to preselect the office next time.
            If Not IsPackageCreated() AndAlso Not String.IsNullOrEmpty(CType(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress) Then
                Settings.Instance.AMailRegistryShippingPoint = CType(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress
            End If
            ' CreateBatch passes skipLog True, so its intermediate save writes no log entry. A
            ' normal OK save writes one only when logging is on and the licence sets no debtor limit.
            If Settings.Instance.ASaveLog And Not skipLog AndAlso CreditorClaims.StartupModule.PendingConfig.MaxDeptors = 0 Then
                SaveLog()
            End If
            Return True
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            DialogResult = DialogResult.None
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Runs after the deletions are saved. If ids were queued and the service is licensed, they are
    ''' removed from the portal batch. The batch is then re-synchronised with the selected office
    ''' under the name extracted from the stored batch name; an empty extracted name skips the sync.
    ''' </summary>
    Private Sub SyncRemovedShipments()
        Dim removed As Boolean = False
        If _removedShipmentIds.Count > 0 And CreditorClaims.RussianPostService.IsLicensed() Then
            CreditorClaims.RussianPostBatchService.RemoveShipmentsFromBatch(_removedShipmentIds)
            removed = True
        End If
        If removed Then
            Dim batchName As String = CreditorClaims.RussianPostService.ExtractBatchName(_registryRow.russian_post_batch_name)
            If batchName <> String.Empty Then
                Dim postCode As String = CStr(cbOps.SelectedValue)
                Dim postAddress As String = CType(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress
                CreditorClaims.RussianPostBatchService.SyncBatchShipments(batchName, postCode, postAddress, _registryId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the link text from the registry's post cheque. No cheque, whether the key is null or
    ''' empty, shows the text for registering one; a null key is first replaced by the empty key. A
    ''' cheque that AccountTransactionBO no longer finds is reported and reset to the empty key, and
    ''' the register text is shown.
    ''' </summary>
    Private Sub UpdatePostTransactionLink()
        Dim registeredText As String = "Зарег. почтовый чек"
        Dim checkText As String = "Почтовый чек"
        If _registryRow.Istransaction_idNull() Then
            DBCommon.SetDbValue(_registryRow, "transaction_id", Util.FormatGuid(Guid.Empty), CType(9, DBCommon.DBTypeEnum))
            linkPostTransaction.Text = registeredText
            Return
        End If
        If _registryRow.transaction_id = Guid.Empty Then
            linkPostTransaction.Text = registeredText
            Return
        End If
        If AccountTransactionBO.GetById(_registryRow.transaction_id, Nothing).AccountTransaction.Count > 0 Then
            linkPostTransaction.Text = checkText
            Return
        End If
        Alert.Info(Me, "Для реестра исходящей корреспонденции был зарегистрирован почтовый чек, но он был удален.")
        ' Only the in-memory row is cleared here; the change reaches the database with the next
        ' registry save.
        _registryRow.transaction_id = Guid.Empty
        linkPostTransaction.Text = registeredText
    End Sub

    ''' <summary>
    ''' An existing cheque opens without a permission check, while registering a new one needs the
    ''' Update permission in enterprise mode.
    ''' </summary>
    Private Sub linkPostTransaction_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPostTransaction.LinkClicked
        Dim transactionId As Guid = Guid.Empty
        Dim isNew As Boolean
        If Not _registryRow.Istransaction_idNull() AndAlso _registryRow.transaction_id <> Guid.Empty Then
            transactionId = _registryRow.transaction_id
        Else
            Try
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
        End If
        isNew = transactionId = Guid.Empty
        ' The editor receives the case, the cheque key (empty for a new cheque), a description
        ' built from the registry number and name, and the batch amount.
        Using form As New CreditorClaims.TransactionEditForm(_manProcId, transactionId, CType(2, DBCommon.AccountingTypeEnum), String.Format("Исходящий номер {0}, {1}", txtRegistryNumber.Text, txtDocumentName.Text), _registryRow.russian_post_batch_amount)
            If form.ShowDialog(Me) = DialogResult.OK Then
                ' A new cheque is written at once to a freshly read copy of the registry, so the
                ' link is stored even if this dialog is later cancelled. The in-memory row is also
                ' updated and the link text refreshed.
                If isNew Then
                    Dim registry As MailRegistryDS = MailRegistryBO.GetById(_manProcId, _registryRow.registry_id)
                    If registry.MailRegistry.Count > 0 Then
                        registry.MailRegistry(0).transaction_id = form.TransactionId
                        MailRegistryBO.Update(registry)
                    End If
                End If
                _registryRow.transaction_id = form.TransactionId
                UpdatePostTransactionLink()
            End If
        End Using
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
    End Sub

    ''' <summary>
    ''' Each edit of the date, the number or the name re-runs the full validation, so the error
    ''' marks follow what the user types.
    ''' </summary>
    Private Sub mtbSendDate_TextChanged(sender As Object, e As EventArgs) Handles mtbSendDate.TextChanged
        ValidateForm()
    End Sub

    ''' <summary>
    ''' For an empty masked date the caret moves to the start. The selection is posted with
    ''' BeginInvoke so that it runs after the focus change has finished.
    ''' </summary>
    Private Sub mtbSendDate_Enter(sender As MaskedTextBox, e As EventArgs) Handles mtbSendDate.Enter
        If sender.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    Private Sub txtRegistryNumber_TextChanged(sender As Object, e As EventArgs) Handles txtRegistryNumber.TextChanged
        ValidateForm()
    End Sub

    Private Sub txtDocumentName_TextChanged(sender As Object, e As EventArgs) Handles txtDocumentName.TextChanged
        ValidateForm()
    End Sub

    Private Sub btnDeleteMailOut_Click(sender As Object, e As EventArgs) Handles btnDeleteMailOut.Click
        DeleteSelectedMail()
    End Sub

    ''' <summary>
    ''' The main part of the split button prints form 1, the same as its first menu item.
    ''' </summary>
    Private Sub btnPrintRegistry_ButtonClick(sender As Object, e As EventArgs) Handles btnPrintRegistry.ButtonClick
        PrintRegistry("MailOutReestr")
    End Sub

    Private Sub mnuPrintRegistryForm1_Click(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm1.Click
        PrintRegistry("MailOutReestr")
    End Sub

    Private Sub mnuPrintRegistryForm2_Click(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm2.Click
        PrintRegistry("MailOutReestr2")
    End Sub

    Private Sub mnuPrintRegistryForm103_Click(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm103.Click
        PrintRegistry("MailOutReestr103")
    End Sub

    Private Sub mnuPrintRegistryForm103xls_Click(sender As Object, e As EventArgs) Handles mnuPrintRegistryForm103xls.Click
        PrintRegistry("MailOutReestr103_excel")
    End Sub

    ''' <summary>
    ''' Builds the log text by comparing the stored row values with the form: unchanged fields are
    ''' listed as they are, changed ones as from/to pairs. A changed name, send date or notes, or an
    ''' added attachment, sets _logChanged; the number and removed-attachment parts add text without
    ''' setting it. Example: renaming "Реестр" to "Реестр 2" adds ", изменено название с Реестр на
    ''' Реестр 2".
    ''' </summary>
    Private Function BuildChangeLog() As String
        Dim text As String = String.Empty
        If _registryRow.registry_number.Equals(txtRegistryNumber.Text) Then
            text = text & "Реестр исх. корреспонденции № " & txtRegistryNumber.Text
        Else
            text = text & "Изменен номер реестра исх. корреспонденции с " & _registryRow.registry_number & " на " & txtRegistryNumber.Text
        End If
        If _registryRow.registry_name.Equals(txtDocumentName.Text) Then
            text = text & ", " & txtDocumentName.Text
        Else
            text = text & ", изменено название с " & _registryRow.registry_name & " на " & txtDocumentName.Text
            _logChanged = True
        End If
        ' Date cases: an unchanged valid date is listed; a different valid date with a stored one
        ' is logged as a from/to pair; a valid date with none stored is logged as the new value;
        ' an invalid date adds nothing.
        If ValidationContext.DateIsValid(mtbSendDate, False) AndAlso Not _registryRow.Issend_dateNull() AndAlso _registryRow.send_date.ToShortDateString().Equals(mtbSendDate.Text) Then
            text = text & ", дата отправки " & mtbSendDate.Text
        ElseIf Not _registryRow.Issend_dateNull() AndAlso ValidationContext.DateIsValid(mtbSendDate, False) Then
            text = text & ", изменена дата отправки с " & _registryRow.send_date.ToShortDateString() & " на " & mtbSendDate.Text
            _logChanged = True
        ElseIf ValidationContext.DateIsValid(mtbSendDate, False) Then
            text = text & ", изменена дата отправки на " & mtbSendDate.Text
            _logChanged = True
        End If
        If _registryRow.notes.Equals(txtNotes.Text) Then
            text = text & ", " & txtNotes.Text
        Else
            text = text & ", изменены заметки " & _registryRow.notes & " на " & txtNotes.Text
            _logChanged = True
        End If
        If Not _addedAttachmentsLog.Equals(String.Empty) Then
            text = text & ", добавлено вложение: " & _addedAttachmentsLog
            _logChanged = True
        End If
        If Not _removedAttachmentsLog.Equals(String.Empty) Then
            text = text & ", удалено вложение: " & _removedAttachmentsLog
        End If
        Return text
    End Function

    ''' <summary>
    ''' Each creation counts as a change. The number, the name and a valid date are added when
    ''' present; ValidateForm has already required the number and the name, so the text starts with
    ''' the number.
    ''' </summary>
    Private Function BuildCreateLog() As String
        Dim text As String = String.Empty
        _logChanged = True
        If txtRegistryNumber.Text <> String.Empty Then
            text = text & "Реестр исх. корреспонденции № " & txtRegistryNumber.Text
        End If
        If txtDocumentName.Text <> String.Empty Then
            text = text & ", " & txtDocumentName.Text
        End If
        If ValidationContext.DateIsValid(mtbSendDate, False) Then
            text = text & ", дата отправки " & mtbSendDate.Text
        End If
        Return text
    End Function

    ''' <summary>
    ''' Writes one entry tied to the registry row, the current user and the case, and only when the
    ''' log text built for this save reported a change.
    ''' </summary>
    Private Sub SaveLog()
        If _logChanged Then
            Dim logs As New LogsController()
            logs.AddLogsToRow(_registryRow, _logAction, _logText, CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Requires uniform declared values. The submitted flag is set by a successful save, and only
    ''' then does the dialog close with OK.
    ''' </summary>
    Private Sub btnGeneratePrMail_Click(sender As Object, e As EventArgs) Handles btnGeneratePrMail.Click
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ' The same declared-value check as batch creation. A False result stops with a warning
        ' before anything is saved.
        If Not CreditorClaims.RussianPostService.HasMixedDeclaredValues(NotDeletedIncludedMail.ToList()) Then
            Alert.Warning(Me, "Невозможно создать файл для почты россии." & vbCrLf & "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
            Return
        End If
        _isBatchSubmitted = SaveRegistry(False)
        If Not _isBatchSubmitted Then Return
        TrackAction("Создать файл для загрузки на сайт Почты России")
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Runs its checks in order and stops at the first failure: permission, licence, at least one
    ''' live letter, a recipient on each letter, a valid send date not in the past, envelope support
    ''' for online payment, portal authorisation and online balance. It then copies post boxes into
    ''' the comments, confirms a summary with the user, creates the batch and offers to register the
    ''' postage.
    ''' </summary>
    Private Sub btnGetPostalNumbers_Click(sender As Object, e As EventArgs) Handles btnGetPostalNumbers.Click
        Dim mails As List(Of MailOutRow)
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        If Not CreditorClaims.RussianPostService.IsLicensed() Then
            ' Without a licence, an expired support period outside the Lite edition shows the
            ' support form; otherwise the feature is reported as unavailable.
            If CreditorClaims.GartaroState.MaxSupportDate < DateTime.Now AndAlso CreditorClaims.GartaroState.ProductEdition <> "Lite" Then
                Dim supportForm As New CreditorClaims.SupportRequiredForm()
                supportForm.ShowDialog(Me)
                Return
            End If
            Alert.Info(Me, "Данная функция недоступна для вашей комплектации")
            Return
        End If
        If Not NotDeletedIncludedMail.Any() Then
            Alert.Info(Me, "В реестре нет ни одного письма для отправки.")
            Return
        End If
        If NotDeletedIncludedMail.Any(Function(row) row.IssenderNull() OrElse String.IsNullOrEmpty(row.sender)) Then
            ShowMissingSenderWarning()
            Return
        End If
        If Not ValidationContext.DateIsValid(mtbSendDate, False) Then
            Alert.Info(Me, "Для создания партии на сайте Почты России укажите дату отправления.")
            Return
        End If
        ' Dates are compared by day: today passes and yesterday fails.
        If CDate(mtbSendDate.Text) < CDate(FormatDateTime(Now, DateFormat.ShortDate)) Then
            Alert.Info(Me, "Для создания партии на сайте Почты России дата отправления не должна быть в прошлом.")
            Return
        End If
        Dim unsupportedEnvelopes As String()
        Dim envelope As String
        Dim message As StringBuilder
        ' With the online payment mark, any grid row with an A6 or A7 envelope key blocks the
        ' batch.
        If cmbTypePayment.SelectedValue.ToString() = "online_payment_mark" Then
            unsupportedEnvelopes = {"A6", "A7"}
            For Each row As DataGridViewRow In DataGridView1.Rows
                If row.Cells("type_envelope") IsNot Nothing Then
                    envelope = row.Cells("type_envelope").Value.ToString()
                    If unsupportedEnvelopes.Contains(envelope) Then
                        message = New StringBuilder()
                        message.Append("Создание партии отправлений на сайте Почты России со способом оплаты")
                        message.Append(" ""Знак онлайн-оплаты"" не поддерживается для типов конвертов А6 (105мм х 148мм)")
                        message.Append(" и А7 (74мм х 148мм)")
                        Alert.Info(Me, message.ToString())
                        Return
                    End If
                End If
            Next
        End If
        ' A False result from EnsureAuthorized ends the click with no further message from this
        ' method.
        If CreditorClaims.RussianPostService.EnsureAuthorized(Me) Then
            ' A placeholder office with an empty code at index 0 means the list was not loaded, so
            ' it is loaded again now that authorisation has succeeded.
            If String.IsNullOrEmpty(_shippingPoints(0).OperatorPostCode) Then
                GetShippingPoint()
            End If
            Try
                ' The balance check calls the service, so any error it raises is shown and ends
                ' the click.
                If cmbTypePayment.SelectedValue.ToString() = "online_payment_mark" AndAlso Not CreditorClaims.RussianPostService.IsOnlineBalanceEnabled() Then
                    Alert.Info(Me, "Для создания отправления со способом оплаты ""Знак онлайн-оплаты"" требуется подключение онлайн баланса в личном кабинете Почты России")
                    Return
                End If
            Catch ex As Exception
                Alert.ErrorMessage(Nothing, ex)
                Return
            End Try
            ' Post boxes found in the address are added to the letter's comment without
            ' duplicates. Example: an address containing "ГСП-4" and an empty comment give
            ' "ГСП-4"; the comment "до востребования" becomes "до востребования, ГСП-4"; a second
            ' run adds nothing. The edited rows are saved by the save at the start of CreateBatch.
            mails = NotDeletedIncludedMail.ToList()
            For Each mail As MailOutRow In mails
                Dim postBoxes As String() = Regex.Matches(mail.sender_address, BuildPostBoxPattern()).Cast(Of Match)().Select(Function(m) m.Value).ToArray()
                For Each postBox As String In postBoxes
                    If mail.IscommentNull() OrElse String.IsNullOrEmpty(mail.comment) Then
                        mail.comment = postBox
                    ElseIf Not mail.comment.Contains(postBox) Then
                        mail.comment &= String.Format(", {0}", postBox)
                    End If
                Next
            Next
            ' The check is repeated on exactly the list that will be sent.
            If Not CreditorClaims.RussianPostService.HasMixedDeclaredValues(mails) Then
                Alert.Warning(Me, "Невозможно создать партию отправлений." & vbCrLf & "В одном реестре не могут находиться Исходящие c указанной и неуказанной объявленной ценностью")
                Return
            End If
            If mails.Count > 0 Then
                Dim summary As New StringBuilder()
                ' The ending is singular for one shipment and plural otherwise: 1 gives
                ' "отправления" and 7 gives "отправлений".
                summary.AppendFormat("На сайте Почта России будет создана партия из {0} отправлени{1}.", mails.Count, If(mails.Count = 1, "я", "й")).AppendLine()
                summary.AppendFormat("Тип уведомлений - {0}.", cmbTypeNotice.Text).AppendLine()
                summary.AppendFormat("Способ оплаты - {0}.", cmbTypePayment.Text).AppendLine()
                summary.AppendFormat("Тип конверта - {0}.", cmbTypeEnvelope.Text).AppendLine()
                summary.AppendFormat("Дата отправления - {0}.", mtbSendDate.Text).AppendLine()
                summary.AppendFormat("Отделение - {0}", String.Format("{0}, {1}", cbOps.SelectedValue, CType(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress)).AppendLine()
                ' A no-return batch adds a line to the summary; the same choice later selects the
                ' statistics section that is sent.
                If cmbNoReturn.SelectedValue = PostTracking.ReturnKind.NoReturn Then
                    summary.AppendLine("Отправления в партии возврату не подлежат.").AppendLine()
                End If
                summary.AppendLine().AppendLine()
                summary.Append("Продолжить?")
                If Alert.YesNo(Me, summary.ToString()) Then
                    CreateBatch(mails)
                    ' Statistics go out only after a batch was created: one general event, plus
                    ' one for the no-return and default options. ReturnKind.Return sends no extra
                    ' event.
                    If _isBatchCreated Then
                        Dim controller As CreditorClaims.MainMenuController = CType(GARTAROBaseController.Instance, CreditorClaims.MainMenuController)
                        controller.SendDatamartStatistic(CType(10, Interop.Datamart.DMStatisticSections))
                        If cmbNoReturn.SelectedValue = PostTracking.ReturnKind.NoReturn Then
                            controller.SendDatamartStatistic(CType(235, Interop.Datamart.DMStatisticSections))
                        ElseIf cmbNoReturn.SelectedValue = PostTracking.ReturnKind.None Then
                            controller.SendDatamartStatistic(CType(234, Interop.Datamart.DMStatisticSections))
                        End If
                    End If
                End If
                ' The action is tracked after the confirmation, whether the user agreed or not.
                TrackAction("Создать партию отправлений на сайте Почты России")
                ' The amount is read from the current row, which CreateBatch reloads after
                ' creating a batch. A non-zero amount leads to an offer to register the postage,
                ' which reuses the link handler with no sender or arguments.
                If _registryRow.russian_post_batch_amount <> 0 Then
                    ' The line break goes into {0} and the amount into {1}; for example, 1234.5 is
                    ' shown with two decimals and the grouping and decimal marks of the current
                    ' culture.
                    Dim question As String = String.Format("Сумма за пересылку составит {1:#,0.00} р.{0}{0}Зарегистрировать расход?", vbCrLf, _registryRow.russian_post_batch_amount)
                    If Alert.YesNo(Me, question) Then
                        linkPostTransaction_LinkClicked(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the numbers of live letters without a recipient, separated by commas, with singular
    ''' wording for one letter. Example: letters 12 and 15 give "№12, 15" with the plural wording.
    ''' </summary>
    Private Sub ShowMissingSenderWarning()
        Dim withoutSender As IEnumerable(Of MailOutRow) = NotDeletedIncludedMail.Where(Function(row) row.IssenderNull() OrElse String.IsNullOrEmpty(row.sender))
        Dim numbers As String = String.Empty
        Dim count As Integer = withoutSender.Count()
        For Each row As MailOutRow In withoutSender
            If Not String.IsNullOrEmpty(numbers) Then
                numbers &= ", "
            End If
            numbers &= row.mail_number
        Next
        Alert.Info(Me, String.Format("В {0} №{1} не заполнено поле ""Получатель"". После заполнения данных создайте партию повторно.", If(count = 1, "исходящем письме", "исходящих письмах"), numbers))
    End Sub

    ''' <summary>
    ''' Joins the prefixes into one alternation, each followed by a hyphen and optional digits:
    ''' "ГСП-\d*|Г-\d*|НГС-\d*". Matching is case-sensitive, and "Г-" with no digits also matches.
    ''' </summary>
    Private Function BuildPostBoxPattern() As String
        Dim pattern As String = String.Empty
        For Each prefix As String In _postBoxPrefixes
            If String.IsNullOrEmpty(pattern) Then
                pattern = String.Format("{0}-\d*", prefix)
            Else
                pattern &= String.Format("|{0}-\d*", prefix)
            End If
        Next
        Return pattern
    End Function

    ''' <summary>
    ''' Returns the verdict definition id of the case's first procedure row, or an empty string when
    ''' it is null.
    ''' </summary>
    Private Function GetVerdictDefId() As String
        Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
        Dim verdictDefId As String = String.Empty
        If Not procedure.Isverdict_def_idNull() Then
            verdictDefId = procedure.verdict_def_id
        End If
        Return verdictDefId
    End Function

    ''' <summary>
    ''' Creates portal shipments and a batch for the given letters. The registry is saved first
    ''' without a log entry, because the shipment call reads the notification and payment types from
    ''' _registryRow, which that save fills from the combos. Any exception is shown as an error, and
    ''' Finally resets the cursor on every path.
    ''' </summary>
    Private Sub CreateBatch(mails As List(Of MailOutRow))
        GoogleAnalytics.Instance().SendAction("CreateBatchRussianPost", "Click")
        Me.Cursor = Cursors.WaitCursor
        Dim senderErrors As String
        Dim addresses As List(Of CleanAddressResponse)
        Dim hasAddressErrors As Boolean
        Dim postCode, postAddress As String
        Dim shipments As ShipmentResponse
        Dim batch As BatchResponse
        Dim checkin As CheckinResponse
        Try
            ' An empty list returns before anything is saved.
            If mails.Count = 0 Then
                Me.Cursor = Cursors.Default
                Return
            End If
            If Not SaveRegistry(True) Then Return
            ' Recipient-name problems reported by the service stop creation, and their text is
            ' shown.
            senderErrors = CreditorClaims.RussianPostService.GetSenderNameErrors(mails)
            If senderErrors <> String.Empty Then
                Alert.Warning(Me, "Невозможно создать партию отправлений." & vbCrLf & vbCrLf & senderErrors)
                Return
            End If
            ' The service normalises the addresses; each response is matched back to its letter by
            ' id, which is the mail_id as text.
            addresses = CreditorClaims.RussianPostService.CleanAddresses(mails)
            hasAddressErrors = False
            For Each response As CleanAddressResponse In addresses
                Dim mailNumber As String = mails.Where(Function(row) row.mail_id.ToString() = response.id).First().mail_number
                Dim qualityCode As String = response.quality_code
                ' Accepted quality codes are GOOD, POSTAL_BOX, ON_DEMAND and UNDEF_05; for these,
                ' a validation code other than VALIDATED, OVERRIDDEN or CONFIRMED_MANUALLY is only
                ' logged. Any other quality shows the address check form for that letter and marks
                ' an error. The loop goes on, so every bad address is shown before the method
                ' returns.
                If qualityCode = "GOOD" OrElse qualityCode = "POSTAL_BOX" OrElse qualityCode = "ON_DEMAND" OrElse qualityCode = "UNDEF_05" Then
                    Dim validationCode As String = response.validation_code
                    If validationCode <> "VALIDATED" AndAlso validationCode <> "OVERRIDDEN" AndAlso validationCode <> "CONFIRMED_MANUALLY" Then
                        Log.InfoFormat("Исходящее № {0}. Код проверки нормализации адреса: {1}", mailNumber, CreditorClaims.RussianPostService.DescribeValidationResult(response.validation_code))
                    End If
                Else
                    Using form As New AddressCheckForm()
                        form.MailOutNum = mailNumber.ToString()
                        form.MailOutAddress = response.original_address
                        form.ShowDialog(Me)
                    End Using
                    Log.ErrorFormat("Исходящее № {0}. Ошибка проверки адреса '{1}'. {2}", mailNumber, response.original_address, CreditorClaims.RussianPostService.DescribeAddressType(response.quality_code))
                    hasAddressErrors = True
                End If
            Next
            If hasAddressErrors Then
                Return
            End If
            ' The office code and address come from cbOps; the same pair is used later to
            ' synchronise the batch.
            postCode = CStr(cbOps.SelectedValue)
            postAddress = CType(cbOps.SelectedItem, UserShippingPoint).OperatorPostAddress
            ' The return option is converted from the combo value through Short to the enum.
            shipments = CreditorClaims.ShipmentCreator.CreateShipments(mails, addresses, _registryRow.type_notification, GetVerdictDefId(), postCode, _registryRow.type_payment, CType(CShort(cmbNoReturn.SelectedValue), PostTracking.ReturnKind))
            If shipments Is Nothing Then
                Alert.Warning(Me, "Ошибка при создании оправления. ")
                Return
            End If
            ' Only the first code of the first error is shown.
            If shipments.ErrorList IsNot Nothing AndAlso shipments.ErrorList.Any() Then
                Alert.Warning(Me, String.Format("Ошибка при создании оправления: {0}", shipments.ErrorList(0).error_codes(0).description))
                Return
            End If
            If Not shipments.ResultIdList.Any() Then
                Return
            End If
            ' Shipment ids are matched to letters by position: the letter at index i of mails gets
            ' ResultIdList(i), so the service result has to keep the input order.
            For Each mail As MailOutRow In mails
                MailOutBO.UpdateRussianPostIdByMailId(shipments.ResultIdList(mails.IndexOf(mail)).ToString(), mail.mail_id)
            Next
            ' The batch is created from the shipment ids with the registry's send date, then
            ' synchronised under the first returned batch name with the chosen office.
            batch = CreditorClaims.RussianPostBatchService.CreateRussianPostBatch(shipments.ResultIdList, _registryId, _registryRow.send_date)
            CreditorClaims.RussianPostBatchService.SyncBatchShipments(batch.batches(0).batch_name, postCode, postAddress, _registryId)
            ' Reloading refreshes the grid and the row with the ids and batch data just stored;
            ' when the registry now has a portal id, the form turns read-only.
            SetupGrid()
            ShowShippingInfo()
            ' Check-in sends the batch. On success, the files are downloaded under a name built
            ' from the registry number, the batch name and the send date, which is the name
            ' GetRegistryFolderPath builds for the document buttons. A failed check-in is only
            ' logged.
            checkin = CreditorClaims.RussianPostBatchService.CheckinBatch(batch.batches(0).batch_name)
            If String.IsNullOrEmpty(checkin.error_code) Then
                Dim fileName As String = CreditorClaims.RussianPostService.BuildRegistryFileName(_registryRow.registry_number, batch.batches(0).batch_name, _registryRow.send_date.ToShortDateString())
                CreditorClaims.RussianPostBatchService.DownloadBatchFiles(_manProcId, fileName, batch.batches(0).batch_name)
            Else
                Log.ErrorFormat("Почта России: Ошибка при отправке ф103, статус код - {0}", checkin)
            End If
            ' Reached after the check-in, whether it succeeded or not.
            _isBatchCreated = True
            Return
        Catch ex As Exception
            Alert.ErrorMessage(Me, ex)
            Return
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows the batch amount when it is non-zero and the batch name when it is non-empty;
    ''' otherwise the labels keep their current text.
    ''' </summary>
    Private Sub ShowShippingInfo()
        If CDbl(_registryRow.russian_post_batch_amount) <> 0 Then
            lblShippingAmountValue.Text = StringUtils.FormatCurrency(_registryRow.russian_post_batch_amount) & " руб."
        End If
        If _registryRow.russian_post_batch_name <> String.Empty Then
            lblShippingNameValue.Text = _registryRow.russian_post_batch_name
        End If
    End Sub

    Private Sub lblShippingNameValue_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblShippingNameValue.LinkClicked
        Process.Start("https://otpravka.pochta.ru/dashboard#/dispatch")
    End Sub

    ''' <summary>
    ''' Path of the folder that holds the downloaded batch files: the case's registry folder
    ''' combined with the name built from the number, the extracted batch name and the send date.
    ''' </summary>
    Private Function GetRegistryFolderPath() As String
        Dim folder As String = CreditorClaims.RussianPostService.GetRegistryFolder(_manProcId)
        Dim fileName As String = CreditorClaims.RussianPostService.BuildRegistryFileName(_registryRow.registry_number, CreditorClaims.RussianPostService.ExtractBatchName(_registryRow.russian_post_batch_name), _registryRow.send_date.ToShortDateString())
        Return Path.Combine(folder, fileName)
    End Function

    ''' <summary>
    ''' Opens the back and front notice PDFs from the batch folder. Each missing file gets its own
    ''' warning, and a missing folder gets a single warning.
    ''' </summary>
    Private Sub btnNotifications_Click(sender As Object, e As EventArgs) Handles btnNotifications.Click
        Dim folder As String
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        folder = GetRegistryFolderPath()
        If Directory.Exists(folder) Then
            Dim backFile As String = Path.Combine(folder, "NOTICE_BACK.pdf")
            Dim frontFile As String = Path.Combine(folder, "NOTICE_FRONT.pdf")
            If File.Exists(backFile) Then
                Process.Start(backFile)
            Else
                Alert.Warning(Me, String.Format("Не удалось найти файл {0}", backFile))
            End If
            If File.Exists(frontFile) Then
                Process.Start(frontFile)
                Return
            End If
            Alert.Warning(Me, String.Format("Не удалось найти файл {0}", frontFile))
            Return
        End If
        Alert.Warning(Me, String.Format("Не удалось найти папку {0}", folder))
    End Sub

    ''' <summary>
    ''' Opens the PDF of each of the six envelope formats that exists in the batch folder. Formats
    ''' without a file are skipped silently; only a missing folder is reported.
    ''' </summary>
    Private Sub btnEnvelopes_Click(sender As Object, e As EventArgs) Handles btnEnvelopes.Click
        Dim folder As String
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        folder = GetRegistryFolderPath()
        Dim envelopeTypes As List(Of String)
        If Directory.Exists(folder) Then
            envelopeTypes = New List(Of String)(New String() {"C4", "C5", "C6", "DL", "A6", "A7"})
            For Each envelopeType As String In envelopeTypes
                Dim fileName As String = CreditorClaims.RussianPostService.GetEnvelopeFormat(envelopeType) & ".pdf"
                Dim filePath As String = Path.Combine(folder, fileName)
                If File.Exists(filePath) Then
                    Process.Start(filePath)
                End If
            Next
        Else
            Alert.Warning(Me, String.Format("Не удалось найти папку {0}", folder))
        End If
    End Sub

    ''' <summary>
    ''' Opens F103.pdf from the batch folder, with a warning for a missing file or folder.
    ''' </summary>
    Private Sub btnF103_Click(sender As Object, e As EventArgs) Handles btnF103.Click
        Dim folder As String
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        folder = GetRegistryFolderPath()
        If Directory.Exists(folder) Then
            Dim filePath As String = Path.Combine(folder, "F103.pdf")
            If File.Exists(filePath) Then
                Process.Start(filePath)
                Return
            End If
            Alert.Warning(Me, String.Format("Не удалось найти файл {0}", filePath))
            Return
        End If
        Alert.Warning(Me, String.Format("Не удалось найти папку {0}", folder))
    End Sub

    ''' <summary>
    ''' Because EditMode is EditProgrammatically, the edit starts here on a click, without selecting
    ''' the text, and read-only cells do not enter edit. A combo cell then opens its list at once,
    ''' so one click picks an envelope.
    ''' </summary>
    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        DataGridView1.BeginEdit(False)
        Dim comboBox = TryCast(DataGridView1.EditingControl, DataGridViewComboBoxEditingControl)
        If comboBox IsNot Nothing Then
            comboBox.DroppedDown = True
        End If

    End Sub

    ''' <summary>
    ''' Sends an analytics event in the postal category with the action and the current payment type
    ''' text.
    ''' </summary>
    Private Sub TrackAction(action As String)

        GoogleAnalytics.Instance().SendAction("Почта России", action, cmbTypePayment.Text)

    End Sub

    ''' <summary>
    ''' Applies a combo choice to each letter in the bound table. It returns early while unbound,
    ''' with no selection, for MULTIPLE, or when the value equals _currentEnvelopeType; that last
    ''' case is how programmatic selection avoids rewriting rows. Example: rows C4 and C5 show
    ''' MULTIPLE, and choosing C5 sets both rows to C5.
    ''' </summary>
    Private Sub cmbTypeEnvelope_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTypeEnvelope.SelectedIndexChanged
        If (DataGridView1.DataSource Is Nothing) Then Return
        If (cmbTypeEnvelope.SelectedIndex = -1) Then Return
        If (Not TypeOf DataGridView1.DataSource Is MailOutDS.MailOutDataTable) Then Return
        Dim MAIL_ENVELOPE_COMBO_SELECTED_VALUE As String = cmbTypeEnvelope.SelectedValue.ToString
        If MAIL_ENVELOPE_COMBO_SELECTED_VALUE = MultipleEnvelopeKey Then Exit Sub
        If (_currentEnvelopeType = MAIL_ENVELOPE_COMBO_SELECTED_VALUE) Then Exit Sub
        _currentEnvelopeType = MAIL_ENVELOPE_COMBO_SELECTED_VALUE
        For Each mailRow As MailOutDS.MailOutRow In DataGridView1.DataSource

            mailRow.type_envelope = MAIL_ENVELOPE_COMBO_SELECTED_VALUE

        Next
    End Sub

    ''' <summary>
    ''' When the user picks "Разные" while all letters share one envelope, the combo goes back to
    ''' that envelope; with mixed envelopes the choice stays.
    ''' </summary>
    Private Sub cmbTypeEnvelope_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbTypeEnvelope.SelectionChangeCommitted
        If cmbTypeEnvelope.SelectedValue.ToString() = MultipleEnvelopeKey Then
            If Not _currentEnvelopeType = MultipleEnvelopeKey Then
                cmbTypeEnvelope.SelectedValue = _currentEnvelopeType
            End If
        End If
    End Sub

    ''' <summary>
    ''' While a weight cell is edited, the save, print, batch and cancel controls and the shared
    ''' weight box are disabled until CellEndEdit restores them.
    ''' </summary>
    Private Sub DataGridView1_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit
        If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "weight" Then
            DisableControlsWhileEditing()
        End If
    End Sub

    Private Sub DisableControlsWhileEditing()
        DisableControl(linkPostTransaction)
        DisableControl(btnGeneratePrMail)
        DisableControl(tlbRegistryControls)
        DisableControl(dtpSendDate)
        DisableControl(cbSaveInFileStorage)
        DisableControl(btnGetPostalNumbers)
        DisableControl(btnOk)
        DisableControl(txtWeightType)
        DisableControl(btnCancel)
    End Sub

    ''' <summary>
    ''' Only controls that are enabled now are disabled and remembered. RestoreControls therefore
    ''' re-enables exactly those and leaves already-disabled ones disabled, such as
    ''' btnGetPostalNumbers after an empty office list.
    ''' </summary>
    Private Sub DisableControl(control As Control)
        If control.Enabled Then
            control.Enabled = False
            _disabledControls.Push(control)
        End If
    End Sub

    ''' <summary>
    ''' Pops the stack until it is empty, enabling each control, so repeated edits do not pile up
    ''' entries.
    ''' </summary>
    Private Sub RestoreControls()
        While _disabledControls.Count > 0
            _disabledControls.Pop().Enabled = True
        End While
    End Sub

    ''' <summary>
    ''' After a cell edit, the envelope combo, the shared weight box and the totals are recomputed
    ''' from the rows, and then the disabled controls come back.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit

        DataGridView1_SelectionChanged()
        dataGridView1_DataSourceChanged()
        ShowTotals()
        RestoreControls()
    End Sub

    ''' <summary>
    ''' Only text typed by the user, while the box has focus, applies the weight; text set by
    ''' dataGridView1_DataSourceChanged does not. A valid value in 1..100 is written to each live
    ''' letter and the totals are redrawn. Example: typing 60 with four letters sets each to 60 and
    ''' shows "240 г".
    ''' </summary>
    Private Sub txtWeightType_TextChanged(sender As Object, e As EventArgs) Handles txtWeightType.TextChanged
        Dim checkValue As Boolean
        Dim weight As Integer
        If txtWeightType.Focused Then
            checkValue = True
            If ValidateWeight(checkValue) Then
                weight = 0
                Integer.TryParse(txtWeightType.Text, weight)
                For Each mailRow As MailOutDS.MailOutRow In NotDeletedIncludedMail

                    mailRow.weight = weight

                Next
                ShowTotals()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left click shows the icon's tooltip text 10 px right of and below the pointer for 10
    ''' seconds; when there is no text, nothing is shown.
    ''' </summary>
    Private Sub pbNoReturn_MouseClick(sender As Object, e As MouseEventArgs) Handles pbNoReturn.MouseClick
        If e.Button = MouseButtons.Left Then
            Dim control = TryCast(sender, Control)
            If control Is Nothing Then Return
            Dim s = ttHelp.GetToolTip(control)
            If String.IsNullOrEmpty(s) Then Return
            ttHelp.Hide(Me)

            ttHelp.Show(s, control, e.X + 10, e.Y + 10, 10000)
        End If
    End Sub

    ''' <summary>
    ''' Hides the help tooltip when the pointer leaves the icon.
    ''' </summary>
    Private Sub pbNoReturn_MouseLeave(sender As Object, e As EventArgs) Handles pbNoReturn.MouseLeave
        ttHelp.Hide(Me)
    End Sub
End Class
End Namespace
