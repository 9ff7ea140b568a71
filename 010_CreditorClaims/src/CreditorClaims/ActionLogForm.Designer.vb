Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActionLogForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnOpenRecord = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.DateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameManProcColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameSectionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ActEventColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AuthorColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LinkOpenColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameTableColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IdProcedureColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.mtbDateBegin = New System.Windows.Forms.MaskedTextBox()
        Me.dtpTimeBegin = New System.Windows.Forms.DateTimePicker()
        Me.mtbDateEnd = New System.Windows.Forms.MaskedTextBox()
        Me.dtpTimeEnd = New System.Windows.Forms.DateTimePicker()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.dpDateEnd = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.dpDateBegin = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.cmbTypeAction = New System.Windows.Forms.ComboBox()
        Me.cmbAuthor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblProcedure = New System.Windows.Forms.Label()
        Me.cmbProcedure = New System.Windows.Forms.ComboBox()
        Me.lblSection = New System.Windows.Forms.Label()
        Me.cmbSection = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.linkFirstPage = New System.Windows.Forms.LinkLabel()
        Me.linkPreviousPage = New System.Windows.Forms.LinkLabel()
        Me.linkPage1 = New System.Windows.Forms.LinkLabel()
        Me.linkPage2 = New System.Windows.Forms.LinkLabel()
        Me.linkPage3 = New System.Windows.Forms.LinkLabel()
        Me.linkNextPage = New System.Windows.Forms.LinkLabel()
        Me.linkLastPage = New System.Windows.Forms.LinkLabel()
        Me.lblLogRowsCount = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Записи позже"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "О действиях типа"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Пользователя"
        '
        'btnOpenRecord
        '
        Me.btnOpenRecord.Location = New System.Drawing.Point(538, 136)
        Me.btnOpenRecord.Name = "btnOpenRecord"
        Me.btnOpenRecord.Size = New System.Drawing.Size(122, 23)
        Me.btnOpenRecord.TabIndex = 7
        Me.btnOpenRecord.Text = "Открыть запись"
        Me.btnOpenRecord.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DateColumn, Me.NameManProcColumn, Me.NameSectionColumn, Me.ActEventColumn, Me.AuthorColumn, Me.DescriptionColumn, Me.LinkOpenColumn, Me.NameTableColumn, Me.IdProcedureColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.Format = "dd.MM.yyyy HH:mm:ss"
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.Location = New System.Drawing.Point(1, 173)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.Height = 43
        Me.DataGridView1.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1181, 451)
        Me.DataGridView1.TabIndex = 9
        '
        'DateColumn
        '
        Me.DateColumn.DataPropertyName = "ДатаИзменения"
        Me.DateColumn.HeaderText = "Время"
        Me.DateColumn.Name = "DateColumn"
        Me.DateColumn.ReadOnly = True
        '
        'NameManProcColumn
        '
        Me.NameManProcColumn.DataPropertyName = "НазваниеПроцедуры"
        Me.NameManProcColumn.HeaderText = "Процедура"
        Me.NameManProcColumn.Name = "NameManProcColumn"
        Me.NameManProcColumn.ReadOnly = True
        '
        'NameSectionColumn
        '
        Me.NameSectionColumn.DataPropertyName = "НазваниеРаздела"
        Me.NameSectionColumn.HeaderText = "Раздел"
        Me.NameSectionColumn.Name = "NameSectionColumn"
        Me.NameSectionColumn.ReadOnly = True
        '
        'ActEventColumn
        '
        Me.ActEventColumn.DataPropertyName = "Событие"
        Me.ActEventColumn.HeaderText = "Событие"
        Me.ActEventColumn.Name = "ActEventColumn"
        Me.ActEventColumn.ReadOnly = True
        '
        'AuthorColumn
        '
        Me.AuthorColumn.DataPropertyName = "Оператор"
        Me.AuthorColumn.HeaderText = "Пользователь"
        Me.AuthorColumn.Name = "AuthorColumn"
        Me.AuthorColumn.ReadOnly = True
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.DataPropertyName = "Описание"
        Me.DescriptionColumn.HeaderText = "Описание"
        Me.DescriptionColumn.Name = "DescriptionColumn"
        Me.DescriptionColumn.ReadOnly = True
        '
        'LinkOpenColumn
        '
        Me.LinkOpenColumn.DataPropertyName = "idЗаписи"
        Me.LinkOpenColumn.HeaderText = "idЗаписи"
        Me.LinkOpenColumn.Name = "LinkOpenColumn"
        Me.LinkOpenColumn.ReadOnly = True
        Me.LinkOpenColumn.Visible = False
        '
        'NameTableColumn
        '
        Me.NameTableColumn.DataPropertyName = "НазваниеТаблицы"
        Me.NameTableColumn.HeaderText = "Таблица"
        Me.NameTableColumn.Name = "NameTableColumn"
        Me.NameTableColumn.ReadOnly = True
        Me.NameTableColumn.Visible = False
        '
        'IdProcedureColumn
        '
        Me.IdProcedureColumn.DataPropertyName = "idПроцедуры"
        Me.IdProcedureColumn.HeaderText = "ID процедуры"
        Me.IdProcedureColumn.Name = "IdProcedureColumn"
        Me.IdProcedureColumn.ReadOnly = True
        Me.IdProcedureColumn.Visible = False
        '
        'mtbDateBegin
        '
        Me.mtbDateBegin.Location = New System.Drawing.Point(129, 10)
        Me.mtbDateBegin.Mask = "00/00/0000"
        Me.mtbDateBegin.Name = "mtbDateBegin"
        Me.mtbDateBegin.Size = New System.Drawing.Size(100, 20)
        Me.mtbDateBegin.TabIndex = 10
        Me.mtbDateBegin.ValidatingType = GetType(Date)
        '
        'dtpTimeBegin
        '
        Me.dtpTimeBegin.CustomFormat = "HH:mm tt"
        Me.dtpTimeBegin.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTimeBegin.Location = New System.Drawing.Point(257, 10)
        Me.dtpTimeBegin.Name = "dtpTimeBegin"
        Me.dtpTimeBegin.ShowUpDown = True
        Me.dtpTimeBegin.Size = New System.Drawing.Size(52, 20)
        Me.dtpTimeBegin.TabIndex = 13
        '
        'mtbDateEnd
        '
        Me.mtbDateEnd.Location = New System.Drawing.Point(341, 10)
        Me.mtbDateEnd.Mask = "00/00/0000"
        Me.mtbDateEnd.Name = "mtbDateEnd"
        Me.mtbDateEnd.Size = New System.Drawing.Size(100, 20)
        Me.mtbDateEnd.TabIndex = 14
        Me.mtbDateEnd.ValidatingType = GetType(Date)
        '
        'dtpTimeEnd
        '
        Me.dtpTimeEnd.CustomFormat = "HH:mm tt"
        Me.dtpTimeEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTimeEnd.Location = New System.Drawing.Point(469, 10)
        Me.dtpTimeEnd.Name = "dtpTimeEnd"
        Me.dtpTimeEnd.ShowUpDown = True
        Me.dtpTimeEnd.Size = New System.Drawing.Size(52, 20)
        Me.dtpTimeEnd.TabIndex = 17
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(538, 72)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(122, 23)
        Me.btnClear.TabIndex = 18
        Me.btnClear.Text = "Очистить условия"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(538, 104)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(122, 23)
        Me.btnFilter.TabIndex = 19
        Me.btnFilter.Text = "Отфильтровать"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'dpDateEnd
        '
        Me.dpDateEnd.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.MM_Fmt
        Me.dpDateEnd.Location = New System.Drawing.Point(447, 11)
        Me.dpDateEnd.Name = "dpDateEnd"
        Me.dpDateEnd.Size = New System.Drawing.Size(16, 16)
        Me.dpDateEnd.TabIndex = 15
        '
        'dpDateBegin
        '
        Me.dpDateBegin.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.MM_Fmt
        Me.dpDateBegin.Location = New System.Drawing.Point(235, 11)
        Me.dpDateBegin.Name = "dpDateBegin"
        Me.dpDateBegin.Size = New System.Drawing.Size(16, 16)
        Me.dpDateBegin.TabIndex = 11
        '
        'cmbTypeAction
        '
        Me.cmbTypeAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeAction.FormattingEnabled = True
        Me.cmbTypeAction.Items.AddRange(New Object() {"Изменена запись", "Создана запись", "Удалена запись"})
        Me.cmbTypeAction.Location = New System.Drawing.Point(129, 40)
        Me.cmbTypeAction.Name = "cmbTypeAction"
        Me.cmbTypeAction.Size = New System.Drawing.Size(392, 21)
        Me.cmbTypeAction.TabIndex = 20
        '
        'cmbAuthor
        '
        Me.cmbAuthor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAuthor.FormattingEnabled = True
        Me.cmbAuthor.Location = New System.Drawing.Point(129, 72)
        Me.cmbAuthor.Name = "cmbAuthor"
        Me.cmbAuthor.Size = New System.Drawing.Size(392, 21)
        Me.cmbAuthor.TabIndex = 21
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(109, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(18, 13)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "от"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(320, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 13)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "до"
        '
        'lblProcedure
        '
        Me.lblProcedure.AutoSize = True
        Me.lblProcedure.Location = New System.Drawing.Point(13, 109)
        Me.lblProcedure.Name = "lblProcedure"
        Me.lblProcedure.Size = New System.Drawing.Size(62, 13)
        Me.lblProcedure.TabIndex = 24
        Me.lblProcedure.Text = "Процедура"
        '
        'cmbProcedure
        '
        Me.cmbProcedure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProcedure.FormattingEnabled = True
        Me.cmbProcedure.Location = New System.Drawing.Point(129, 104)
        Me.cmbProcedure.Name = "cmbProcedure"
        Me.cmbProcedure.Size = New System.Drawing.Size(392, 21)
        Me.cmbProcedure.TabIndex = 25
        '
        'lblSection
        '
        Me.lblSection.AutoSize = True
        Me.lblSection.Location = New System.Drawing.Point(16, 141)
        Me.lblSection.Name = "lblSection"
        Me.lblSection.Size = New System.Drawing.Size(44, 13)
        Me.lblSection.TabIndex = 26
        Me.lblSection.Text = "Раздел"
        '
        'cmbSection
        '
        Me.cmbSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSection.FormattingEnabled = True
        Me.cmbSection.Items.AddRange(New Object() {"Делопроизводство", "Доходы/Расходы", "Реестр кредиторов", "Текущие требования", "Реестр жилых помещений", "Контрагенты", "Планирование"})
        Me.cmbSection.Location = New System.Drawing.Point(129, 136)
        Me.cmbSection.Name = "cmbSection"
        Me.cmbSection.Size = New System.Drawing.Size(392, 21)
        Me.cmbSection.TabIndex = 27
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(684, 136)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(488, 32)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "Внимание! Отключено сохранение данных об изменении записей." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Необходимо установить галочку ""Сохранять данные об " & _
    "изменении записей"" в параметрах"
        '
        'linkFirstPage
        '
        Me.linkFirstPage.AutoSize = True
        Me.linkFirstPage.Location = New System.Drawing.Point(984, 637)
        Me.linkFirstPage.Name = "linkFirstPage"
        Me.linkFirstPage.Size = New System.Drawing.Size(19, 13)
        Me.linkFirstPage.TabIndex = 29
        Me.linkFirstPage.TabStop = True
        Me.linkFirstPage.Text = "<<"
        Me.linkFirstPage.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkPreviousPage
        '
        Me.linkPreviousPage.AutoSize = True
        Me.linkPreviousPage.Location = New System.Drawing.Point(1009, 637)
        Me.linkPreviousPage.Name = "linkPreviousPage"
        Me.linkPreviousPage.Size = New System.Drawing.Size(13, 13)
        Me.linkPreviousPage.TabIndex = 30
        Me.linkPreviousPage.TabStop = True
        Me.linkPreviousPage.Text = "<"
        Me.linkPreviousPage.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkPage1
        '
        Me.linkPage1.AutoSize = True
        Me.linkPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.linkPage1.LinkColor = System.Drawing.Color.DimGray
        Me.linkPage1.Location = New System.Drawing.Point(1028, 637)
        Me.linkPage1.Name = "linkPage1"
        Me.linkPage1.Size = New System.Drawing.Size(13, 13)
        Me.linkPage1.TabIndex = 1
        Me.linkPage1.TabStop = True
        Me.linkPage1.Text = "1"
        Me.linkPage1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkPage2
        '
        Me.linkPage2.AutoSize = True
        Me.linkPage2.Location = New System.Drawing.Point(1063, 637)
        Me.linkPage2.Name = "linkPage2"
        Me.linkPage2.Size = New System.Drawing.Size(13, 13)
        Me.linkPage2.TabIndex = 32
        Me.linkPage2.TabStop = True
        Me.linkPage2.Text = "2"
        Me.linkPage2.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkPage3
        '
        Me.linkPage3.AutoSize = True
        Me.linkPage3.Location = New System.Drawing.Point(1097, 637)
        Me.linkPage3.Name = "linkPage3"
        Me.linkPage3.Size = New System.Drawing.Size(13, 13)
        Me.linkPage3.TabIndex = 33
        Me.linkPage3.TabStop = True
        Me.linkPage3.Text = "3"
        Me.linkPage3.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkNextPage
        '
        Me.linkNextPage.AutoSize = True
        Me.linkNextPage.Location = New System.Drawing.Point(1134, 637)
        Me.linkNextPage.Name = "linkNextPage"
        Me.linkNextPage.Size = New System.Drawing.Size(13, 13)
        Me.linkNextPage.TabIndex = 34
        Me.linkNextPage.TabStop = True
        Me.linkNextPage.Text = ">"
        Me.linkNextPage.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkLastPage
        '
        Me.linkLastPage.AutoSize = True
        Me.linkLastPage.Location = New System.Drawing.Point(1153, 637)
        Me.linkLastPage.Name = "linkLastPage"
        Me.linkLastPage.Size = New System.Drawing.Size(19, 13)
        Me.linkLastPage.TabIndex = 35
        Me.linkLastPage.TabStop = True
        Me.linkLastPage.Text = ">>"
        Me.linkLastPage.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblLogRowsCount
        '
        Me.lblLogRowsCount.AutoSize = True
        Me.lblLogRowsCount.Location = New System.Drawing.Point(12, 637)
        Me.lblLogRowsCount.Name = "lblLogRowsCount"
        Me.lblLogRowsCount.Size = New System.Drawing.Size(85, 13)
        Me.lblLogRowsCount.TabIndex = 36
        Me.lblLogRowsCount.Text = "Всего записей:"
        '
        'ActionLogForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 671)
        Me.Controls.Add(Me.lblLogRowsCount)
        Me.Controls.Add(Me.linkLastPage)
        Me.Controls.Add(Me.linkNextPage)
        Me.Controls.Add(Me.linkPage3)
        Me.Controls.Add(Me.linkPage2)
        Me.Controls.Add(Me.linkPage1)
        Me.Controls.Add(Me.linkPreviousPage)
        Me.Controls.Add(Me.linkFirstPage)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbSection)
        Me.Controls.Add(Me.lblSection)
        Me.Controls.Add(Me.cmbProcedure)
        Me.Controls.Add(Me.lblProcedure)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbAuthor)
        Me.Controls.Add(Me.cmbTypeAction)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.dtpTimeEnd)
        Me.Controls.Add(Me.dpDateEnd)
        Me.Controls.Add(Me.mtbDateEnd)
        Me.Controls.Add(Me.dtpTimeBegin)
        Me.Controls.Add(Me.dpDateBegin)
        Me.Controls.Add(Me.mtbDateBegin)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.btnOpenRecord)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1200, 710)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1200, 710)
        Me.Name = "FormActionLog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Журнал действий пользователей"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnOpenRecord As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents DateColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ActEventColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameManProcColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AuthorColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescriptionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LinkOpenColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameTableColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameSectionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IdProcedureColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mtbDateBegin As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dpDateBegin As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents dtpTimeBegin As System.Windows.Forms.DateTimePicker
    Friend WithEvents mtbDateEnd As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dpDateEnd As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents dtpTimeEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents cmbTypeAction As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAuthor As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblProcedure As System.Windows.Forms.Label
    Friend WithEvents cmbProcedure As System.Windows.Forms.ComboBox
    Friend WithEvents lblSection As System.Windows.Forms.Label
    Friend WithEvents cmbSection As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents linkFirstPage As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPreviousPage As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPage1 As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPage2 As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPage3 As System.Windows.Forms.LinkLabel
    Friend WithEvents linkNextPage As System.Windows.Forms.LinkLabel
    Friend WithEvents linkLastPage As System.Windows.Forms.LinkLabel
    Friend WithEvents lblLogRowsCount As System.Windows.Forms.Label
End Class
End Namespace
