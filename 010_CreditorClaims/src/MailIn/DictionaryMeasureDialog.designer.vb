Namespace MailIn
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DictionaryMeasureDialog
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.pnlTextComponents = New System.Windows.Forms.Panel()
        Me.tplTextComponents = New System.Windows.Forms.TableLayoutPanel()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.lblMeasures = New System.Windows.Forms.Label()
        Me.txtMeasureText = New System.Windows.Forms.TextBox()
        Me.lblMailOutComment = New System.Windows.Forms.Label()
        Me.txtMailOutComment = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.pnlReportSettings = New System.Windows.Forms.Panel()
        Me.flpIncludeInMailSection = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbInReportOtherData = New System.Windows.Forms.CheckBox()
        Me.iconQuestionCheckboxDisabled = New System.Windows.Forms.PictureBox()
        Me.cbInReportMeasures = New System.Windows.Forms.CheckBox()
        Me.lblInReport = New System.Windows.Forms.Label()
        Me.pnlMailPropsControl = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtTypeEnvelopeReadOnly = New System.Windows.Forms.TextBox()
        Me.cmbTypeEnvelope = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDeclaredAmount = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboTypeRequest = New System.Windows.Forms.ComboBox()
        Me.dtpReceiptDate = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.cbReturn = New System.Windows.Forms.CheckBox()
        Me.lblDeliveryDate = New System.Windows.Forms.Label()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.mtbSendDate = New System.Windows.Forms.MaskedTextBox()
        Me.dtpSendDate = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.mtbReceiptDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblDeliveryAddress = New System.Windows.Forms.Label()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.linkRecipient = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.lblMailNumber = New System.Windows.Forms.Label()
        Me.txtMailNumber = New System.Windows.Forms.TextBox()
        Me.txtDeliveryAddress = New System.Windows.Forms.TextBox()
        Me.lblRecipient = New System.Windows.Forms.Label()
        Me.linkPostTransaction = New System.Windows.Forms.LinkLabel()
        Me.linkOpenPostWebsite = New System.Windows.Forms.LinkLabel()
        Me.lblPostTrackNumber = New System.Windows.Forms.Label()
        Me.txtPostTrackNumber = New System.Windows.Forms.TextBox()
        Me.pnlReplyControls = New System.Windows.Forms.Panel()
        Me.cbWithOutReply = New System.Windows.Forms.CheckBox()
        Me.lblComboReplyInfo = New System.Windows.Forms.Label()
        Me.comboReply = New System.Windows.Forms.Integration.ElementHost()
        Me.ucReplySearch = New GALRIRIX.GARTARO.UIBase.UCSelectSearch()
        Me.lblComboReply = New System.Windows.Forms.Label()
        Me.tbPostAttr = New System.Windows.Forms.TabPage()
        Me.linklblPostalNumberValueEmpty = New System.Windows.Forms.Label()
        Me.lblTypeNotifyValue = New System.Windows.Forms.Label()
        Me.lblTypeNotify = New System.Windows.Forms.Label()
        Me.linklblPostalNumberValue = New System.Windows.Forms.LinkLabel()
        Me.lblShippingAmountValue = New System.Windows.Forms.Label()
        Me.lblDeclaredAmountVaue = New System.Windows.Forms.Label()
        Me.lblWeightValue = New System.Windows.Forms.Label()
        Me.lblTypeShipmentValue = New System.Windows.Forms.Label()
        Me.lblDivider = New System.Windows.Forms.Label()
        Me.lblPostalNumber = New System.Windows.Forms.Label()
        Me.lblShippingAmount = New System.Windows.Forms.Label()
        Me.lblDeclaredAmount = New System.Windows.Forms.Label()
        Me.lblWeight = New System.Windows.Forms.Label()
        Me.lblTypeShipment = New System.Windows.Forms.Label()
        Me.tbpAttacedFiles = New System.Windows.Forms.TabPage()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.lblDelete = New System.Windows.Forms.Label()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipInMailSection = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlControls.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlTextComponents.SuspendLayout()
        Me.tplTextComponents.SuspendLayout()
        Me.pnlReportSettings.SuspendLayout()
        Me.flpIncludeInMailSection.SuspendLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMailPropsControl.SuspendLayout()
        Me.pnlReplyControls.SuspendLayout()
        Me.tbPostAttr.SuspendLayout()
        Me.tbpAttacedFiles.SuspendLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOk)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(0, 545)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(650, 35)
        Me.pnlControls.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(545, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(443, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 20
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.TabPage1)
        Me.tabMain.Controls.Add(Me.tbPostAttr)
        Me.tabMain.Controls.Add(Me.tbpAttacedFiles)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(650, 545)
        Me.tabMain.TabIndex = 99
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.pnlTextComponents)
        Me.TabPage1.Controls.Add(Me.pnlReportSettings)
        Me.TabPage1.Controls.Add(Me.pnlMailPropsControl)
        Me.TabPage1.Controls.Add(Me.pnlReplyControls)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(642, 517)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Общие"
        '
        'pnlTextComponents
        '
        Me.pnlTextComponents.Controls.Add(Me.tplTextComponents)
        Me.pnlTextComponents.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTextComponents.Location = New System.Drawing.Point(3, 314)
        Me.pnlTextComponents.Name = "pnlTextComponents"
        Me.pnlTextComponents.Size = New System.Drawing.Size(636, 311)
        Me.pnlTextComponents.TabIndex = 127
        '
        'tplTextComponents
        '
        Me.tplTextComponents.ColumnCount = 2
        Me.tplTextComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.54088!))
        Me.tplTextComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.45912!))
        Me.tplTextComponents.Controls.Add(Me.lblNotes, 0, 2)
        Me.tplTextComponents.Controls.Add(Me.lblMeasures, 0, 0)
        Me.tplTextComponents.Controls.Add(Me.txtMeasureText, 1, 0)
        Me.tplTextComponents.Controls.Add(Me.lblMailOutComment, 0, 1)
        Me.tplTextComponents.Controls.Add(Me.txtMailOutComment, 1, 1)
        Me.tplTextComponents.Controls.Add(Me.txtNotes, 1, 2)
        Me.tplTextComponents.Dock = System.Windows.Forms.DockStyle.Top
        Me.tplTextComponents.Location = New System.Drawing.Point(0, 0)
        Me.tplTextComponents.Name = "tplTextComponents"
        Me.tplTextComponents.RowCount = 3
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 87.0!))
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.tplTextComponents.Size = New System.Drawing.Size(636, 205)
        Me.tplTextComponents.TabIndex = 0
        '
        'lblNotes
        '
        Me.lblNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotes.Location = New System.Drawing.Point(3, 145)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblNotes.Size = New System.Drawing.Size(131, 60)
        Me.lblNotes.TabIndex = 126
        Me.lblNotes.Text = "Заметки:"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblMeasures
        '
        Me.lblMeasures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMeasures.Location = New System.Drawing.Point(3, 0)
        Me.lblMeasures.Name = "lblMeasures"
        Me.lblMeasures.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblMeasures.Size = New System.Drawing.Size(131, 87)
        Me.lblMeasures.TabIndex = 120
        Me.lblMeasures.Text = "Формулировка" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в отчете АУ:"
        Me.lblMeasures.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMeasureText
        '
        Me.txtMeasureText.AcceptsReturn = True
        Me.txtMeasureText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMeasureText.Location = New System.Drawing.Point(140, 3)
        Me.txtMeasureText.Multiline = True
        Me.txtMeasureText.Name = "txtMeasureText"
        Me.txtMeasureText.Size = New System.Drawing.Size(493, 81)
        Me.txtMeasureText.TabIndex = 121
        '
        'lblMailOutComment
        '
        Me.lblMailOutComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMailOutComment.Location = New System.Drawing.Point(3, 87)
        Me.lblMailOutComment.Name = "lblMailOutComment"
        Me.lblMailOutComment.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblMailOutComment.Size = New System.Drawing.Size(131, 58)
        Me.lblMailOutComment.TabIndex = 124
        Me.lblMailOutComment.Text = "Комментарий" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "к исходящему:"
        Me.lblMailOutComment.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMailOutComment
        '
        Me.txtMailOutComment.AcceptsReturn = True
        Me.txtMailOutComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMailOutComment.Location = New System.Drawing.Point(140, 90)
        Me.txtMailOutComment.Multiline = True
        Me.txtMailOutComment.Name = "txtMailOutComment"
        Me.txtMailOutComment.Size = New System.Drawing.Size(493, 52)
        Me.txtMailOutComment.TabIndex = 125
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNotes.ForeColor = System.Drawing.Color.Black
        Me.txtNotes.Location = New System.Drawing.Point(140, 148)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(493, 54)
        Me.txtNotes.TabIndex = 127
        '
        'pnlReportSettings
        '
        Me.pnlReportSettings.Controls.Add(Me.flpIncludeInMailSection)
        Me.pnlReportSettings.Controls.Add(Me.cbInReportMeasures)
        Me.pnlReportSettings.Controls.Add(Me.lblInReport)
        Me.pnlReportSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReportSettings.Location = New System.Drawing.Point(3, 284)
        Me.pnlReportSettings.Name = "pnlReportSettings"
        Me.pnlReportSettings.Size = New System.Drawing.Size(636, 30)
        Me.pnlReportSettings.TabIndex = 128
        '
        'flpIncludeInMailSection
        '
        Me.flpIncludeInMailSection.Controls.Add(Me.cbInReportOtherData)
        Me.flpIncludeInMailSection.Controls.Add(Me.iconQuestionCheckboxDisabled)
        Me.flpIncludeInMailSection.Location = New System.Drawing.Point(401, 5)
        Me.flpIncludeInMailSection.Name = "flpIncludeInMailSection"
        Me.flpIncludeInMailSection.Size = New System.Drawing.Size(230, 20)
        Me.flpIncludeInMailSection.TabIndex = 128
        '
        'cbInReportOtherData
        '
        Me.cbInReportOtherData.AutoSize = True
        Me.cbInReportOtherData.Location = New System.Drawing.Point(3, 3)
        Me.cbInReportOtherData.Name = "cbInReportOtherData"
        Me.cbInReportOtherData.Size = New System.Drawing.Size(104, 17)
        Me.cbInReportOtherData.TabIndex = 128
        Me.cbInReportOtherData.Text = "Иные сведения"
        Me.cbInReportOtherData.UseVisualStyleBackColor = True
        '
        'iconQuestionCheckboxDisabled
        '
        Me.iconQuestionCheckboxDisabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconQuestionCheckboxDisabled.Location = New System.Drawing.Point(110, 0)
        Me.iconQuestionCheckboxDisabled.Margin = New System.Windows.Forms.Padding(0)
        Me.iconQuestionCheckboxDisabled.Name = "iconQuestionCheckboxDisabled"
        Me.iconQuestionCheckboxDisabled.Size = New System.Drawing.Size(16, 16)
        Me.iconQuestionCheckboxDisabled.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.iconQuestionCheckboxDisabled.TabIndex = 129
        Me.iconQuestionCheckboxDisabled.TabStop = False
        Me.tipInMailSection.SetToolTip(Me.iconQuestionCheckboxDisabled, "Для того, чтобы чек-бокс «Иные сведения» стал активен, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "установите чек-бокс «Исходящая/входящая корреспонденция» " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в настройках формировани" & _
                "я иных сведений в отчете АУ")
        '
        'cbInReportMeasures
        '
        Me.cbInReportMeasures.AutoSize = True
        Me.cbInReportMeasures.Location = New System.Drawing.Point(211, 6)
        Me.cbInReportMeasures.Name = "cbInReportMeasures"
        Me.cbInReportMeasures.Size = New System.Drawing.Size(195, 17)
        Me.cbInReportMeasures.TabIndex = 126
        Me.cbInReportMeasures.Text = "Меры по сохранности имущества"
        Me.cbInReportMeasures.UseVisualStyleBackColor = True
        '
        'lblInReport
        '
        Me.lblInReport.AutoSize = True
        Me.lblInReport.Location = New System.Drawing.Point(11, 7)
        Me.lblInReport.Name = "lblInReport"
        Me.lblInReport.Size = New System.Drawing.Size(194, 13)
        Me.lblInReport.TabIndex = 125
        Me.lblInReport.Text = "Отображать в отчете АУ в разделе:"
        '
        'pnlMailPropsControl
        '
        Me.pnlMailPropsControl.Controls.Add(Me.Label6)
        Me.pnlMailPropsControl.Controls.Add(Me.txtTypeEnvelopeReadOnly)
        Me.pnlMailPropsControl.Controls.Add(Me.cmbTypeEnvelope)
        Me.pnlMailPropsControl.Controls.Add(Me.Label5)
        Me.pnlMailPropsControl.Controls.Add(Me.txtDeclaredAmount)
        Me.pnlMailPropsControl.Controls.Add(Me.Label4)
        Me.pnlMailPropsControl.Controls.Add(Me.Label3)
        Me.pnlMailPropsControl.Controls.Add(Me.comboTypeRequest)
        Me.pnlMailPropsControl.Controls.Add(Me.dtpReceiptDate)
        Me.pnlMailPropsControl.Controls.Add(Me.cbReturn)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDeliveryDate)
        Me.pnlMailPropsControl.Controls.Add(Me.lblSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.mtbSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.dtpSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.mtbReceiptDate)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDeliveryAddress)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDocumentName)
        Me.pnlMailPropsControl.Controls.Add(Me.txtDocumentName)
        Me.pnlMailPropsControl.Controls.Add(Me.linkRecipient)
        Me.pnlMailPropsControl.Controls.Add(Me.lblMailNumber)
        Me.pnlMailPropsControl.Controls.Add(Me.txtMailNumber)
        Me.pnlMailPropsControl.Controls.Add(Me.txtDeliveryAddress)
        Me.pnlMailPropsControl.Controls.Add(Me.lblRecipient)
        Me.pnlMailPropsControl.Controls.Add(Me.linkPostTransaction)
        Me.pnlMailPropsControl.Controls.Add(Me.linkOpenPostWebsite)
        Me.pnlMailPropsControl.Controls.Add(Me.lblPostTrackNumber)
        Me.pnlMailPropsControl.Controls.Add(Me.txtPostTrackNumber)
        Me.pnlMailPropsControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMailPropsControl.Location = New System.Drawing.Point(3, 77)
        Me.pnlMailPropsControl.Name = "pnlMailPropsControl"
        Me.pnlMailPropsControl.Size = New System.Drawing.Size(636, 207)
        Me.pnlMailPropsControl.TabIndex = 126
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(242, 128)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 152
        Me.Label6.Text = "руб."
        '
        'txtTypeEnvelopeReadOnly
        '
        Me.txtTypeEnvelopeReadOnly.Location = New System.Drawing.Point(500, 124)
        Me.txtTypeEnvelopeReadOnly.Name = "txtTypeEnvelopeReadOnly"
        Me.txtTypeEnvelopeReadOnly.ReadOnly = True
        Me.txtTypeEnvelopeReadOnly.Size = New System.Drawing.Size(133, 21)
        Me.txtTypeEnvelopeReadOnly.TabIndex = 151
        '
        'cmbTypeEnvelope
        '
        Me.cmbTypeEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeEnvelope.FormattingEnabled = True
        Me.cmbTypeEnvelope.Location = New System.Drawing.Point(500, 124)
        Me.cmbTypeEnvelope.Name = "cmbTypeEnvelope"
        Me.cmbTypeEnvelope.Size = New System.Drawing.Size(133, 21)
        Me.cmbTypeEnvelope.TabIndex = 150
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(414, 128)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 13)
        Me.Label5.TabIndex = 149
        Me.Label5.Text = "Тип конверта:"
        '
        'txtDeclaredAmount
        '
        Me.txtDeclaredAmount.Location = New System.Drawing.Point(139, 124)
        Me.txtDeclaredAmount.Name = "txtDeclaredAmount"
        Me.txtDeclaredAmount.Size = New System.Drawing.Size(100, 21)
        Me.txtDeclaredAmount.TabIndex = 148
        Me.txtDeclaredAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 128)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 13)
        Me.Label4.TabIndex = 147
        Me.Label4.Text = "Объявленная ценность:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(277, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 146
        Me.Label3.Text = "Тип документа:"
        '
        'comboTypeRequest
        '
        Me.comboTypeRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTypeRequest.FormattingEnabled = True
        Me.comboTypeRequest.ItemHeight = 13
        Me.comboTypeRequest.Location = New System.Drawing.Point(370, 6)
        Me.comboTypeRequest.Name = "comboTypeRequest"
        Me.comboTypeRequest.Size = New System.Drawing.Size(263, 21)
        Me.comboTypeRequest.TabIndex = 127
        '
        'dtpReceiptDate
        '
        Me.dtpReceiptDate.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.dtpReceiptDate.Location = New System.Drawing.Point(242, 179)
        Me.dtpReceiptDate.Name = "dtpReceiptDate"
        Me.dtpReceiptDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpReceiptDate.TabIndex = 135
        '
        'cbReturn
        '
        Me.cbReturn.AutoSize = True
        Me.cbReturn.Location = New System.Drawing.Point(264, 181)
        Me.cbReturn.Name = "cbReturn"
        Me.cbReturn.Size = New System.Drawing.Size(88, 17)
        Me.cbReturn.TabIndex = 136
        Me.cbReturn.Text = "Возвращено"
        Me.cbReturn.UseVisualStyleBackColor = True
        '
        'lblDeliveryDate
        '
        Me.lblDeliveryDate.AutoSize = True
        Me.lblDeliveryDate.Location = New System.Drawing.Point(42, 181)
        Me.lblDeliveryDate.Name = "lblDeliveryDate"
        Me.lblDeliveryDate.Size = New System.Drawing.Size(94, 13)
        Me.lblDeliveryDate.TabIndex = 145
        Me.lblDeliveryDate.Text = "Дата получения:"
        '
        'lblSendDate
        '
        Me.lblSendDate.AutoSize = True
        Me.lblSendDate.Location = New System.Drawing.Point(48, 154)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(88, 13)
        Me.lblSendDate.TabIndex = 144
        Me.lblSendDate.Text = "Дата отправки:"
        '
        'mtbSendDate
        '
        Me.mtbSendDate.Location = New System.Drawing.Point(139, 151)
        Me.mtbSendDate.Mask = "00/00/0000"
        Me.mtbSendDate.Name = "mtbSendDate"
        Me.mtbSendDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbSendDate.TabIndex = 131
        '
        'dtpSendDate
        '
        Me.dtpSendDate.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.dtpSendDate.Location = New System.Drawing.Point(242, 153)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 132
        '
        'mtbReceiptDate
        '
        Me.mtbReceiptDate.Location = New System.Drawing.Point(139, 178)
        Me.mtbReceiptDate.Mask = "00/00/0000"
        Me.mtbReceiptDate.Name = "mtbReceiptDate"
        Me.mtbReceiptDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbReceiptDate.TabIndex = 134
        '
        'lblDeliveryAddress
        '
        Me.lblDeliveryAddress.AutoSize = True
        Me.lblDeliveryAddress.Location = New System.Drawing.Point(43, 86)
        Me.lblDeliveryAddress.Name = "lblDeliveryAddress"
        Me.lblDeliveryAddress.Size = New System.Drawing.Size(93, 13)
        Me.lblDeliveryAddress.TabIndex = 143
        Me.lblDeliveryAddress.Text = "Адрес доставки:"
        '
        'lblDocumentName
        '
        Me.lblDocumentName.AutoSize = True
        Me.lblDocumentName.Location = New System.Drawing.Point(49, 35)
        Me.lblDocumentName.Name = "lblDocumentName"
        Me.lblDocumentName.Size = New System.Drawing.Size(84, 13)
        Me.lblDocumentName.TabIndex = 142
        Me.lblDocumentName.Text = "Наименование:"
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Location = New System.Drawing.Point(139, 32)
        Me.txtDocumentName.Name = "txtDocumentName"
        Me.txtDocumentName.Size = New System.Drawing.Size(494, 21)
        Me.txtDocumentName.TabIndex = 128
        '
        'linkRecipient
        '
        Me.linkRecipient.BackColor = System.Drawing.Color.Transparent
        Me.linkRecipient.Location = New System.Drawing.Point(139, 57)
        Me.linkRecipient.Margin = New System.Windows.Forms.Padding(1)
        Me.linkRecipient.Name = "linkRecipient"
        Me.linkRecipient.Size = New System.Drawing.Size(439, 22)
        Me.linkRecipient.TabIndex = 129
        '
        'lblMailNumber
        '
        Me.lblMailNumber.AutoSize = True
        Me.lblMailNumber.Location = New System.Drawing.Point(26, 9)
        Me.lblMailNumber.Name = "lblMailNumber"
        Me.lblMailNumber.Size = New System.Drawing.Size(107, 13)
        Me.lblMailNumber.TabIndex = 141
        Me.lblMailNumber.Text = "Номер исходящего:"
        '
        'txtMailNumber
        '
        Me.txtMailNumber.Location = New System.Drawing.Point(139, 6)
        Me.txtMailNumber.Name = "txtMailNumber"
        Me.txtMailNumber.Size = New System.Drawing.Size(100, 21)
        Me.txtMailNumber.TabIndex = 126
        '
        'txtDeliveryAddress
        '
        Me.txtDeliveryAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDeliveryAddress.Location = New System.Drawing.Point(139, 83)
        Me.txtDeliveryAddress.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.txtDeliveryAddress.MaximumSize = New System.Drawing.Size(500, 36)
        Me.txtDeliveryAddress.Multiline = True
        Me.txtDeliveryAddress.Name = "txtDeliveryAddress"
        Me.txtDeliveryAddress.Size = New System.Drawing.Size(494, 36)
        Me.txtDeliveryAddress.TabIndex = 130
        '
        'lblRecipient
        '
        Me.lblRecipient.AutoSize = True
        Me.lblRecipient.Location = New System.Drawing.Point(64, 60)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(72, 13)
        Me.lblRecipient.TabIndex = 140
        Me.lblRecipient.Text = "Получатель:"
        '
        'linkPostTransaction
        '
        Me.linkPostTransaction.AutoSize = True
        Me.linkPostTransaction.Location = New System.Drawing.Point(387, 182)
        Me.linkPostTransaction.Name = "linkPostTransaction"
        Me.linkPostTransaction.Size = New System.Drawing.Size(79, 13)
        Me.linkPostTransaction.TabIndex = 137
        Me.linkPostTransaction.TabStop = True
        Me.linkPostTransaction.Text = "Почтовый чек"
        '
        'linkOpenPostWebsite
        '
        Me.linkOpenPostWebsite.AutoSize = True
        Me.linkOpenPostWebsite.Location = New System.Drawing.Point(544, 182)
        Me.linkOpenPostWebsite.Name = "linkOpenPostWebsite"
        Me.linkOpenPostWebsite.Size = New System.Drawing.Size(79, 13)
        Me.linkOpenPostWebsite.TabIndex = 138
        Me.linkOpenPostWebsite.TabStop = True
        Me.linkOpenPostWebsite.Text = "Открыть сайт"
        '
        'lblPostTrackNumber
        '
        Me.lblPostTrackNumber.AutoSize = True
        Me.lblPostTrackNumber.Location = New System.Drawing.Point(351, 155)
        Me.lblPostTrackNumber.Name = "lblPostTrackNumber"
        Me.lblPostTrackNumber.Size = New System.Drawing.Size(146, 13)
        Me.lblPostTrackNumber.TabIndex = 139
        Me.lblPostTrackNumber.Text = "Почтовый идентификатор:"
        '
        'txtPostTrackNumber
        '
        Me.txtPostTrackNumber.Location = New System.Drawing.Point(500, 151)
        Me.txtPostTrackNumber.Name = "txtPostTrackNumber"
        Me.txtPostTrackNumber.Size = New System.Drawing.Size(133, 21)
        Me.txtPostTrackNumber.TabIndex = 133
        '
        'pnlReplyControls
        '
        Me.pnlReplyControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReplyControls.Controls.Add(Me.cbWithOutReply)
        Me.pnlReplyControls.Controls.Add(Me.lblComboReplyInfo)
        Me.pnlReplyControls.Controls.Add(Me.comboReply)
        Me.pnlReplyControls.Controls.Add(Me.lblComboReply)
        Me.pnlReplyControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReplyControls.Location = New System.Drawing.Point(3, 3)
        Me.pnlReplyControls.Name = "pnlReplyControls"
        Me.pnlReplyControls.Size = New System.Drawing.Size(636, 74)
        Me.pnlReplyControls.TabIndex = 99
        '
        'cbWithOutReply
        '
        Me.cbWithOutReply.AutoSize = True
        Me.cbWithOutReply.Checked = True
        Me.cbWithOutReply.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWithOutReply.Location = New System.Drawing.Point(454, 50)
        Me.cbWithOutReply.Name = "cbWithOutReply"
        Me.cbWithOutReply.Size = New System.Drawing.Size(176, 17)
        Me.cbWithOutReply.TabIndex = 2
        Me.cbWithOutReply.Text = "Только входящие без ответа"
        Me.cbWithOutReply.UseVisualStyleBackColor = True
        '
        'lblComboReplyInfo
        '
        Me.lblComboReplyInfo.AutoSize = True
        Me.lblComboReplyInfo.Location = New System.Drawing.Point(59, 7)
        Me.lblComboReplyInfo.Name = "lblComboReplyInfo"
        Me.lblComboReplyInfo.Size = New System.Drawing.Size(474, 13)
        Me.lblComboReplyInfo.TabIndex = 98
        Me.lblComboReplyInfo.Text = "Для регистрации в качестве ответа на входящее письмо выберите необходимое из спис" & _
            "ка"
        '
        'comboReply
        '
        Me.comboReply.Location = New System.Drawing.Point(138, 26)
        Me.comboReply.Name = "comboReply"
        Me.comboReply.Size = New System.Drawing.Size(492, 21)
        Me.comboReply.TabIndex = 1
        Me.comboReply.Child = Me.ucReplySearch
        '
        'lblComboReply
        '
        Me.lblComboReply.AutoSize = True
        Me.lblComboReply.Location = New System.Drawing.Point(70, 30)
        Me.lblComboReply.Name = "lblComboReply"
        Me.lblComboReply.Size = New System.Drawing.Size(63, 13)
        Me.lblComboReply.TabIndex = 96
        Me.lblComboReply.Text = "Входящее:"
        '
        'tbPostAttr
        '
        Me.tbPostAttr.BackColor = System.Drawing.SystemColors.Control
        Me.tbPostAttr.Controls.Add(Me.linklblPostalNumberValueEmpty)
        Me.tbPostAttr.Controls.Add(Me.lblTypeNotifyValue)
        Me.tbPostAttr.Controls.Add(Me.lblTypeNotify)
        Me.tbPostAttr.Controls.Add(Me.linklblPostalNumberValue)
        Me.tbPostAttr.Controls.Add(Me.lblShippingAmountValue)
        Me.tbPostAttr.Controls.Add(Me.lblDeclaredAmountVaue)
        Me.tbPostAttr.Controls.Add(Me.lblWeightValue)
        Me.tbPostAttr.Controls.Add(Me.lblTypeShipmentValue)
        Me.tbPostAttr.Controls.Add(Me.lblDivider)
        Me.tbPostAttr.Controls.Add(Me.lblPostalNumber)
        Me.tbPostAttr.Controls.Add(Me.lblShippingAmount)
        Me.tbPostAttr.Controls.Add(Me.lblDeclaredAmount)
        Me.tbPostAttr.Controls.Add(Me.lblWeight)
        Me.tbPostAttr.Controls.Add(Me.lblTypeShipment)
        Me.tbPostAttr.Location = New System.Drawing.Point(4, 24)
        Me.tbPostAttr.Name = "tbPostAttr"
        Me.tbPostAttr.Size = New System.Drawing.Size(642, 517)
        Me.tbPostAttr.TabIndex = 2
        Me.tbPostAttr.Text = "Почтовые атрибуты"
        '
        'linklblPostalNumberValueEmpty
        '
        Me.linklblPostalNumberValueEmpty.AutoSize = True
        Me.linklblPostalNumberValueEmpty.Location = New System.Drawing.Point(202, 155)
        Me.linklblPostalNumberValueEmpty.Name = "linklblPostalNumberValueEmpty"
        Me.linklblPostalNumberValueEmpty.Size = New System.Drawing.Size(17, 13)
        Me.linklblPostalNumberValueEmpty.TabIndex = 14
        Me.linklblPostalNumberValueEmpty.Text = "—"
        '
        'lblTypeNotifyValue
        '
        Me.lblTypeNotifyValue.AutoSize = True
        Me.lblTypeNotifyValue.Location = New System.Drawing.Point(202, 70)
        Me.lblTypeNotifyValue.Name = "lblTypeNotifyValue"
        Me.lblTypeNotifyValue.Size = New System.Drawing.Size(17, 13)
        Me.lblTypeNotifyValue.TabIndex = 13
        Me.lblTypeNotifyValue.Text = "—"
        '
        'lblTypeNotify
        '
        Me.lblTypeNotify.AutoSize = True
        Me.lblTypeNotify.Location = New System.Drawing.Point(97, 70)
        Me.lblTypeNotify.Name = "lblTypeNotify"
        Me.lblTypeNotify.Size = New System.Drawing.Size(99, 13)
        Me.lblTypeNotify.TabIndex = 12
        Me.lblTypeNotify.Text = "Тип уведомления:"
        '
        'linklblPostalNumberValue
        '
        Me.linklblPostalNumberValue.AutoSize = True
        Me.linklblPostalNumberValue.Location = New System.Drawing.Point(202, 155)
        Me.linklblPostalNumberValue.Name = "linklblPostalNumberValue"
        Me.linklblPostalNumberValue.Size = New System.Drawing.Size(0, 13)
        Me.linklblPostalNumberValue.TabIndex = 11
        '
        'lblShippingAmountValue
        '
        Me.lblShippingAmountValue.AutoSize = True
        Me.lblShippingAmountValue.Location = New System.Drawing.Point(202, 135)
        Me.lblShippingAmountValue.Name = "lblShippingAmountValue"
        Me.lblShippingAmountValue.Size = New System.Drawing.Size(17, 13)
        Me.lblShippingAmountValue.TabIndex = 9
        Me.lblShippingAmountValue.Text = "—"
        '
        'lblDeclaredAmountVaue
        '
        Me.lblDeclaredAmountVaue.AutoSize = True
        Me.lblDeclaredAmountVaue.Location = New System.Drawing.Point(202, 90)
        Me.lblDeclaredAmountVaue.Name = "lblDeclaredAmountVaue"
        Me.lblDeclaredAmountVaue.Size = New System.Drawing.Size(17, 13)
        Me.lblDeclaredAmountVaue.TabIndex = 8
        Me.lblDeclaredAmountVaue.Text = "—"
        '
        'lblWeightValue
        '
        Me.lblWeightValue.AutoSize = True
        Me.lblWeightValue.Location = New System.Drawing.Point(202, 50)
        Me.lblWeightValue.Name = "lblWeightValue"
        Me.lblWeightValue.Size = New System.Drawing.Size(17, 13)
        Me.lblWeightValue.TabIndex = 7
        Me.lblWeightValue.Text = "—"
        '
        'lblTypeShipmentValue
        '
        Me.lblTypeShipmentValue.AutoSize = True
        Me.lblTypeShipmentValue.Location = New System.Drawing.Point(202, 30)
        Me.lblTypeShipmentValue.Name = "lblTypeShipmentValue"
        Me.lblTypeShipmentValue.Size = New System.Drawing.Size(17, 13)
        Me.lblTypeShipmentValue.TabIndex = 6
        Me.lblTypeShipmentValue.Text = "—"
        '
        'lblDivider
        '
        Me.lblDivider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDivider.Location = New System.Drawing.Point(52, 120)
        Me.lblDivider.Name = "lblDivider"
        Me.lblDivider.Size = New System.Drawing.Size(300, 2)
        Me.lblDivider.TabIndex = 5
        '
        'lblPostalNumber
        '
        Me.lblPostalNumber.AutoSize = True
        Me.lblPostalNumber.Location = New System.Drawing.Point(15, 155)
        Me.lblPostalNumber.Name = "lblPostalNumber"
        Me.lblPostalNumber.Size = New System.Drawing.Size(181, 13)
        Me.lblPostalNumber.TabIndex = 4
        Me.lblPostalNumber.Text = "Почтовый идентификатор (ШПИ):"
        '
        'lblShippingAmount
        '
        Me.lblShippingAmount.AutoSize = True
        Me.lblShippingAmount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShippingAmount.Location = New System.Drawing.Point(65, 135)
        Me.lblShippingAmount.Name = "lblShippingAmount"
        Me.lblShippingAmount.Size = New System.Drawing.Size(131, 13)
        Me.lblShippingAmount.TabIndex = 3
        Me.lblShippingAmount.Text = "Сумма за пересылку:"
        '
        'lblDeclaredAmount
        '
        Me.lblDeclaredAmount.AutoSize = True
        Me.lblDeclaredAmount.Location = New System.Drawing.Point(66, 90)
        Me.lblDeclaredAmount.Name = "lblDeclaredAmount"
        Me.lblDeclaredAmount.Size = New System.Drawing.Size(130, 13)
        Me.lblDeclaredAmount.TabIndex = 2
        Me.lblDeclaredAmount.Text = "Объявленная ценность:"
        '
        'lblWeight
        '
        Me.lblWeight.AutoSize = True
        Me.lblWeight.Location = New System.Drawing.Point(168, 50)
        Me.lblWeight.Name = "lblWeight"
        Me.lblWeight.Size = New System.Drawing.Size(28, 13)
        Me.lblWeight.TabIndex = 1
        Me.lblWeight.Text = "Вес:"
        '
        'lblTypeShipment
        '
        Me.lblTypeShipment.AutoSize = True
        Me.lblTypeShipment.Location = New System.Drawing.Point(98, 30)
        Me.lblTypeShipment.Name = "lblTypeShipment"
        Me.lblTypeShipment.Size = New System.Drawing.Size(98, 13)
        Me.lblTypeShipment.TabIndex = 0
        Me.lblTypeShipment.Text = "Тип отправления:"
        '
        'tbpAttacedFiles
        '
        Me.tbpAttacedFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tbpAttacedFiles.Controls.Add(Me.PreviewBox)
        Me.tbpAttacedFiles.Controls.Add(Me.lblDelete)
        Me.tbpAttacedFiles.Controls.Add(Me.lblAdd)
        Me.tbpAttacedFiles.Controls.Add(Me.lstItems)
        Me.tbpAttacedFiles.Location = New System.Drawing.Point(4, 24)
        Me.tbpAttacedFiles.Name = "tbpAttacedFiles"
        Me.tbpAttacedFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpAttacedFiles.Size = New System.Drawing.Size(642, 517)
        Me.tbpAttacedFiles.TabIndex = 1
        Me.tbpAttacedFiles.Text = "Приложенные файлы"
        '
        'PreviewBox
        '
        Me.PreviewBox.Location = New System.Drawing.Point(211, 6)
        Me.PreviewBox.Name = "PreviewBox"
        Me.PreviewBox.Size = New System.Drawing.Size(401, 379)
        Me.PreviewBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PreviewBox.TabIndex = 3
        Me.PreviewBox.TabStop = False
        '
        'lblDelete
        '
        Me.lblDelete.AutoSize = True
        Me.lblDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDelete.Location = New System.Drawing.Point(103, 14)
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(69, 13)
        Me.lblDelete.TabIndex = 2
        Me.lblDelete.Text = "      Удалить"
        Me.lblDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAdd
        '
        Me.lblAdd.AutoSize = True
        Me.lblAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAdd.Location = New System.Drawing.Point(8, 14)
        Me.lblAdd.Name = "lblAdd"
        Me.lblAdd.Size = New System.Drawing.Size(75, 13)
        Me.lblAdd.TabIndex = 1
        Me.lblAdd.Text = "      Добавить"
        Me.lblAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstItems
        '
        Me.lstItems.FormattingEnabled = True
        Me.lstItems.Location = New System.Drawing.Point(6, 43)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(199, 329)
        Me.lstItems.TabIndex = 0
        '
        'FormMailOutProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(650, 580)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlControls)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailOutProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Исходящая корреспонденция"
        Me.pnlControls.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.pnlTextComponents.ResumeLayout(False)
        Me.tplTextComponents.ResumeLayout(False)
        Me.tplTextComponents.PerformLayout()
        Me.pnlReportSettings.ResumeLayout(False)
        Me.pnlReportSettings.PerformLayout()
        Me.flpIncludeInMailSection.ResumeLayout(False)
        Me.flpIncludeInMailSection.PerformLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMailPropsControl.ResumeLayout(False)
        Me.pnlMailPropsControl.PerformLayout()
        Me.pnlReplyControls.ResumeLayout(False)
        Me.pnlReplyControls.PerformLayout()
        Me.tbPostAttr.ResumeLayout(False)
        Me.tbPostAttr.PerformLayout()
        Me.tbpAttacedFiles.ResumeLayout(False)
        Me.tbpAttacedFiles.PerformLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tbpAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlReplyControls As System.Windows.Forms.Panel
    Friend WithEvents lblComboReply As System.Windows.Forms.Label
    Friend WithEvents lblComboReplyInfo As System.Windows.Forms.Label
    Friend WithEvents comboReply As System.Windows.Forms.Integration.ElementHost
    Friend ucReplySearch As GALRIRIX.GARTARO.UIBase.UCSelectSearch
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents cbWithOutReply As System.Windows.Forms.CheckBox
    Friend WithEvents tbPostAttr As System.Windows.Forms.TabPage
    Friend WithEvents lblDivider As System.Windows.Forms.Label
    Friend WithEvents lblPostalNumber As System.Windows.Forms.Label
    Friend WithEvents lblShippingAmount As System.Windows.Forms.Label
    Friend WithEvents lblDeclaredAmount As System.Windows.Forms.Label
    Friend WithEvents lblWeight As System.Windows.Forms.Label
    Friend WithEvents lblTypeShipment As System.Windows.Forms.Label
    Friend WithEvents linklblPostalNumberValue As System.Windows.Forms.LinkLabel
    Friend WithEvents lblShippingAmountValue As System.Windows.Forms.Label
    Friend WithEvents lblDeclaredAmountVaue As System.Windows.Forms.Label
    Friend WithEvents lblWeightValue As System.Windows.Forms.Label
    Friend WithEvents lblTypeShipmentValue As System.Windows.Forms.Label
    Friend WithEvents lblTypeNotify As System.Windows.Forms.Label
    Friend WithEvents lblTypeNotifyValue As System.Windows.Forms.Label
    Friend WithEvents linklblPostalNumberValueEmpty As System.Windows.Forms.Label
    Friend WithEvents pnlMailPropsControl As System.Windows.Forms.Panel
    Friend WithEvents pnlTextComponents As System.Windows.Forms.Panel
    Friend WithEvents pnlReportSettings As System.Windows.Forms.Panel
    Friend WithEvents cbInReportMeasures As System.Windows.Forms.CheckBox
    Friend WithEvents lblInReport As System.Windows.Forms.Label
    Friend WithEvents tplTextComponents As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents lblMeasures As System.Windows.Forms.Label
    Friend WithEvents txtMeasureText As System.Windows.Forms.TextBox
    Friend WithEvents lblMailOutComment As System.Windows.Forms.Label
    Friend WithEvents txtMailOutComment As System.Windows.Forms.TextBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtTypeEnvelopeReadOnly As System.Windows.Forms.TextBox
    Friend WithEvents cmbTypeEnvelope As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDeclaredAmount As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comboTypeRequest As System.Windows.Forms.ComboBox
    Friend WithEvents dtpReceiptDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents cbReturn As System.Windows.Forms.CheckBox
    Friend WithEvents lblDeliveryDate As System.Windows.Forms.Label
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents mtbSendDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtpSendDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents mtbReceiptDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblDeliveryAddress As System.Windows.Forms.Label
    Friend WithEvents lblDocumentName As System.Windows.Forms.Label
    Friend WithEvents txtDocumentName As System.Windows.Forms.TextBox
    Friend WithEvents linkRecipient As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents lblMailNumber As System.Windows.Forms.Label
    Friend WithEvents txtMailNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtDeliveryAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblRecipient As System.Windows.Forms.Label
    Friend WithEvents linkPostTransaction As System.Windows.Forms.LinkLabel
    Friend WithEvents linkOpenPostWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPostTrackNumber As System.Windows.Forms.Label
    Friend WithEvents txtPostTrackNumber As System.Windows.Forms.TextBox
    Friend WithEvents flpIncludeInMailSection As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cbInReportOtherData As System.Windows.Forms.CheckBox
    Friend WithEvents iconQuestionCheckboxDisabled As System.Windows.Forms.PictureBox
    Friend WithEvents tipInMailSection As System.Windows.Forms.ToolTip
End Class
End Namespace
