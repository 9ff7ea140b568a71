Public Class SettlementForm
    Inherits System.Windows.Forms.Form

    'Идентификатор запрашиваемого объекта СПРАВОЧНИКА ПРОГРАММЫ (-1 - новый объект)
    Protected _settlementId As Long = -1
    'Переменная определяет тип создаваемого объекта (Новый объект или копия существующего)
    Protected _isNew As Boolean
    'Переменные объявления объектов слоев DAL
    Protected _settlementData As Directory
    Protected _regionData As Directory
    Protected _subRegionData As Directory

    Public Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Конструктор формы. Принимает идентификатор записи справочника ПРОГРАММЫ.
    ''' </summary>
    Public Sub New(ByVal SettlementID As Long)
        ' Calling Me.New() runs InitializeComponent before the ID is stored.
        Me.New()

        'Инициализация формы: SettlementID - Текущая запись справочника программы
        '                     Если SettlementID = -1 значит редактируется новая запись
        Me._settlementId = SettlementID

    End Sub

    ''' <summary>
    ''' Заполнение полей формы данными редактируемой (добавляемой) записи справочника. 
    ''' </summary>
    Private Sub SettlementForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'проверка на предмет списка изменений (True - новая запись    ; False - редактирование записи)
        _isNew = (Me._settlementId = -1)

        ' Regions must be bound before Fillform sets cmbRegion.SelectedValue. Without the bound
        ' list there is nothing for the stored ID to match.
        Me._regionData = RegionCatalog.LoadRegions()
        'Указываем в выпадающие списки таблицы их заполнения 
        cmbRegion.DataSource = Me._regionData.Regions
        ' DataSource is set first, so SelectedValueChanged already runs before ValueMember exists.
        ' At that point SelectedValue is the row object, not an SByte, and FilterDetailsCombo
        ' disables the district list.
        cmbRegion.DisplayMember = "FullName"
        cmbRegion.ValueMember = "ID"

        'Диалоги добавления и правки объекта различаются только текстом заголовка формы 
        'и технологией заполнения полей данными.
        If _isNew Then
            'Тип объекта - новая запись (добавление объекта)
            Me.Text = "Свойства — Новый населенный пункт"

            'Создаем локальный (вложенный) набор данных
            _settlementData = New Directory
            'Создаем строку с пустыми полями в набор и возвращаем её нам в БЛ
            Dim dr As Directory.SettlementRow = _settlementData.Settlements.NewSettlementsRow()
            'Добавляем строку в таблицу
            _settlementData.Settlements.AddSettlementsRow(dr)

        Else
            'Тип объекта - существующая запись (изменение объекта)
            Me.Fillform()
            Me.txtName.Select()

        End If

        'Устанавливаем кнопку OK в положение Enable или Disable в зависимости от полноты заполнения полей
        Me.btnOK.Enabled = Me.DataValidate()

    End Sub

    ''' <summary>
    ''' Заполнение полей редактируемой записи (только!) данными из БД
    ''' </summary>
    Private Sub Fillform()
        ' A load error is shown and the form is then closed, since there is no record to edit.
        Try
            'Получаем Запись по ИД
            _settlementData = SettlementRepository.LoadSettlement(Me._settlementId)
            'Получаем строку
            Dim dr As Directory.SettlementRow = _settlementData.Settlements(0)
            Dim sd As Directory.SettlementTable = _settlementData.Settlements

            'Обновляем заголовок формы
            Me.Text = "Свойства — " & Program.GetRowValue(dr, sd.SettlementFullNameColumn.ColumnName, Program.DataFieldType.TypeString)

            'Устанавливаем в выпадающий список Регионов значение соотв Строке. 
            cmbRegion.SelectedValue = Convert.ToSByte(dr.region_id)

            'Заполняем районы
            Me.FilterDetailsCombo()
            'Устанавливаем в выпадающий список Районов значение соотв Строке. 
            If Not dr.Issubregion_idNull() Then
                ' The value must be an SByte like the bound IDs, because the ComboBox matches
                ' SelectedValue by value and type. A Byte with the same number would select
                ' nothing.
                cmbSubRegion.SelectedValue = Convert.ToSByte(dr.subregion_id)
            End If
            'Далее: заполняем остальные поля формы
            'abbreviation
            cmbAbbr.Text = Program.GetRowValue(dr, sd.abbreviationColumn.ColumnName, Program.DataFieldType.TypeString)
            'name
            txtName.Text = Program.GetRowValue(dr, sd.nameColumn.ColumnName, Program.DataFieldType.TypeString)
            'post_index
            txtIndex.Text = Program.GetRowValue(dr, sd.post_indexColumn.ColumnName, Program.DataFieldType.TypeString)
            'phone_code
            txtPhoneCode.Text = Program.GetRowValue(dr, sd.phone_codeColumn.ColumnName, Program.DataFieldType.TypeString)

        Catch ex As Exception
            'Сообщение пользователю
            Program.ShowExceptionDialog(ex)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Заполняем список значений районов, согласно выбранного Региона.
    ''' Если регион не выбран, список районов сбрасывается и становится недоступен.
    ''' </summary>
    Private Sub FilterDetailsCombo()
        'Снимаем привязку элементов от данной процедурой каскадного выпадающего списка 
        'Затем если регион не выбран, сбрасываем привязку,
        'иначе привязываем к выбранному элементу номер и наименование.
        cmbSubRegion.DataBindings.Clear()

        Dim t_num As Object = cmbRegion.SelectedValue
        ' Anything but an SByte, including Nothing when no region is selected, counts as "no
        ' region". In that case the district list is cleared and disabled.
        If TypeOf t_num Is SByte Then
            ' A negative ID throws OverflowException when converted to Byte.
            Me._subRegionData = RegionCatalog.LoadSubRegions(Convert.ToByte(CSByte(t_num)))
            cmbSubRegion.Enabled = True
            cmbSubRegion.DataSource = Me._subRegionData.SubRegions
            cmbSubRegion.DisplayMember = "FullName"
            cmbSubRegion.ValueMember = "SubRegionID"
        Else
            ' Clearing DataSource empties the list, so SelectedValue becomes Nothing and saving
            ' stores district 0.
            cmbSubRegion.DataSource = Nothing
            cmbSubRegion.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Data validation callback procedure
    ''' </summary>
    ''' <returns>Validation result</returns>
    Private Function DataValidate() As Boolean
        'Проверка заполнения важнейших полей записи и привязки к ним элементов экрана
        Dim val As New InputValidation.ControlValidator(Me.tipValidation)
        val.ValidateMinLength(Me.cmbRegion, -1)
        val.ValidateMinLength(Me.cmbAbbr, -1)
        val.ValidateMinLength(Me.txtName, -1)

        'Валидация почтового индекса и телефонного кода
        val.ValidatePattern(Me.txtIndex, "^\d{6}$", "Некорректный почтовый индекс")
        ' The code must be 3 to 7 digits: "095" passes, "95" fails. TextBox MaxLength 7 matches
        ' the upper bound, and the postal index above requires exactly 6 digits, matching
        ' MaxLength 6.
        val.ValidatePattern(Me.txtPhoneCode, "^\d{3,7}$", "Некорректный телефонный код")

        'Возвращаем результат проверки структуры полей
        Return val.Validated
    End Function

    ''' <summary>
    ''' Проверка заполнения всех значений полей ввода данных
    ''' </summary>
    Private Sub CheckFields(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtPhoneCode.TextChanged, txtName.TextChanged, txtIndex.TextChanged, _
            cmbRegion.SelectedValueChanged, cmbRegion.TextChanged, _
            cmbAbbr.SelectedValueChanged, cmbAbbr.TextChanged
        'обновляем состояние кнопки "ОК" - если заполнены все важнейшие поля, 
        'кнопка активна и доступна, если не заполнено хотя бы одно важнейшее поле,
        'то кнопка недоступна, см. функцию валидации.
        Me.btnOK.Enabled = Me.DataValidate()
    End Sub

    ''' <summary>
    ''' Автозаполнение полного наименования населенного пункта
    ''' </summary>
    Private Sub CalcFullName(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtName.TextChanged, cmbAbbr.SelectedValueChanged, cmbAbbr.TextChanged
        ' The full name is the type, a space and the name: "село" and "Ивановка" give "село
        ' Ивановка". An empty type leaves a leading space, which the Trim on save removes.
        Me.txtFullName.Text = Me.cmbAbbr.Text & " " & _
                              Me.txtName.Text
    End Sub

    ''' <summary>
    ''' Вызов процедуры заполнения основных элеметов управления районами при смене региона
    ''' с последующей фильтраций районов
    ''' </summary>
    Private Sub SetSubRegionList(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbRegion.SelectedValueChanged
        'Обновляем список районов
        Me.FilterDetailsCombo()
    End Sub

    ''' <summary>
    ''' Сохранение значений редактируемой записи в БД
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Ожидание данных с БД
        Me.Cursor = Cursors.WaitCursor
        ' Row 0 is the blank row added in Load for a new record, or the loaded row when editing.
        Try
            'Обновление значения ТЕКУЩЕЙ записи в датасете ЗНАЧЕНИЯМИ,
            'находящимися в окне редактирования.
            'Для этого получаем ТЕКУЩИЙ объект строки, с которой работаем (СТОИТ ИНДЕКС 0)
            Dim dr As Directory.SettlementRow = _settlementData.Settlements(0)
            Dim sd As Directory.SettlementTable = _settlementData.Settlements
            '(здесь присваиваем значения элементов управления ввода в значения полей нашей строки
            'Region_id
            dr.region_id = Convert.ToByte(CSByte(Me.cmbRegion.SelectedValue))
            'subRegion_id
            If TypeOf cmbSubRegion.SelectedValue Is SByte Then
                dr.subregion_id = Convert.ToByte(CSByte(Me.cmbSubRegion.SelectedValue))
            Else
                ' With no district selected, 0 is stored rather than DBNull.
                dr.subregion_id = 0
            End If
            'abbreviation
            Program.SetRowValue(dr, sd.abbreviationColumn.ColumnName, Me.cmbAbbr.Text.Trim, Program.DataFieldType.TypeString)
            'name
            Program.SetRowValue(dr, sd.nameColumn.ColumnName, Me.txtName.Text.Trim, Program.DataFieldType.TypeString)
            'post_index
            Program.SetRowValue(dr, sd.post_indexColumn.ColumnName, Me.txtIndex.Text.Trim, Program.DataFieldType.TypeString)
            'phone_code
            Program.SetRowValue(dr, sd.phone_codeColumn.ColumnName, Me.txtPhoneCode.Text.Trim, Program.DataFieldType.TypeString)
            'Полное наименование
            Program.SetRowValue(dr, sd.SettlementFullNameColumn.ColumnName, Me.txtFullName.Text.Trim, Program.DataFieldType.TypeString)

            'Обновляем значения набора данных в БД
            If _isNew Then
                ' _isNew is fixed once in Load, so the same dialog always either inserts or
                ' updates, never both.
                SettlementRepository.InsertSettlement(_settlementData)
            Else
                SettlementRepository.UpdateSettlement(_settlementData)
            End If

        Catch ex As Exception
            'Сообщение об ошибке
            Program.ShowExceptionDialog(ex)

            ' OK carries DialogResult.OK, so the click would close the form even when the save
            ' failed. Resetting it to None keeps the dialog open with the user's input, so they
            ' can correct it and retry.
            Me.DialogResult = DialogResult.None

        Finally
            'Установка обычного курсора
            Me.Cursor = Cursors.Default

        End Try

    End Sub

End Class
