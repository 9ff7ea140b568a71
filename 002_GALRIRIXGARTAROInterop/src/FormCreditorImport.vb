Imports GALRIRIX.Common.Sys
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Interop.Application1C
Imports GALRIRIX.Economic.Import.Сreditor

Namespace GALRIRIX.GARTARO.Interop
'Класс-форма импорта требований кредиторов
Public Class FormCreditorImport
    Inherits System.Windows.Forms.Form


#Region "Дополнительные конструкторы"

    'Создание объекта класса формы импорта требований кредиторов
    Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent()
        m_StepDescs = New String() {"Импорт реестра требований кредиторов", ""}
        m_StepSubDescs = New String() {"Укажите имя файла с реестром требований кредиторов.", "Подождите, пока идет импорт данных."}
    End Sub

    'Создание объекта класса формы импорта требований кредиторов для заданного раздела процессинга
    Sub New(ByVal manprocId As Guid, ByVal queueNo As Long, ByVal part As Long)
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent()
        m_StepDescs = New String() {"Импорт реестра требований кредиторов", ""}
        m_StepSubDescs = New String() {"Укажите имя файла с реестром требований кредиторов.", "Подождите, пока идет импорт данных."}
        ' The parameterless constructor leaves these at Guid.Empty and -1.
        mManProcId = manprocId
        mQueueNo = queueNo
        mPart = part
    End Sub
#End Region

#Region "Общие свойства класса"

    'Номер раздела процессинга, данные которого импортируются 
    Private mManProcId As Guid = Guid.Empty
    'Номер списка обработки(объединения), документы которого импортируются
    Private mQueueNo As Long = -1
    'Номер файла, документы которого импортируются
    Private mPart As Long = -1

    'Объект класса импорта требований кредиторов
    Private mimport As ImportCreditor = Nothing
    'Ошибка, возникшая при импорте
    Private mEx As System.Exception = Nothing
    'Путь к файлу журнала выполнения операции
    Private mLogFileName As String = String.Empty
    'Свойство возвращает путь к файлу журнала
    Public ReadOnly Property LogFileName() As String
        Get
            Return mLogFileName
        End Get
    End Property

    'Импорт был запущен и завершен
    Private mImportStarted As Boolean = False

#End Region

#Region "Процедуры и функции управления формой мастера импорта баз"

#Region "Переменные управления формой"

    'Текущий шаг мастера
    Protected _CurrentStep As Integer = 0
    'Список панелей мастера
    Protected _StepPanels As New ArrayList
    'Массив с описанием шагов
    Protected m_StepDescs() As String
    'Массив с описанием дополнительной информации шагов
    Protected m_StepSubDescs() As String

#End Region


#Region "Процедуры и функции для работы с мастером"

    'Процедура выполнения действий при загрузке формы
    Private Sub FormBaseImportSimple_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Добавляем панели в список
        _StepPanels.Add(Me.pnlPage1)
        ' The order of this list defines the step numbers: 0 is file selection and 1 is progress.
        ' m_StepDescs and m_StepSubDescs must keep the same order and length.
        _StepPanels.Add(Me.pnlPage3)
        'Переходим на 1ый шаг
        StepGoTo(0)

    End Sub

    'Процедура выполнения действий при закрытии формы
    Private Sub FormBaseImportSimple_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Если форма находится в режиме прерывания импорта
        e.Cancel = Not btnCancel.Enabled
        ' While an import is running, closing only requests cancellation and keeps the form open.
        ' The form closes later, when the Canceled state arrives in LoadProgress and mimport is
        ' already Nothing.
        If Not mimport Is Nothing Then
            mimport.Cancel(Me)
            e.Cancel = True
        End If

        'Если форма находится на последней странице, выставляем результат работы формы
        If _CurrentStep = (_StepPanels.Count - 1) Then
            ' Both a completed and a failed import set mImportStarted, so either one returns OK.
            ' Only closing before the import finished returns Cancel.
            If mImportStarted Then
                Me.DialogResult = DialogResult.OK
            Else
                Me.DialogResult = DialogResult.Cancel
            End If
        End If

    End Sub

    'Процедура перехода между шагами мастера
    Private Sub StepGoTo(ByVal nStep As Integer)

        Dim p As Panel
        'Прячем все панели мастера
        For Each p In _StepPanels
            p.Visible = False
            p.Enabled = False
        Next p
        'Показываем панель с требуемым номером шага
        With CType(_StepPanels(nStep), Panel)
            .Visible = True
            .Enabled = True
        End With

        'Выставляем информацию шага
        Me.lblStepDesc.Text = m_StepDescs(nStep)
        Me.lblStepSubDesc.Text = m_StepSubDescs(nStep)

        'Выставляем текущий шаг
        _CurrentStep = nStep

        'Настраиваем доступность кнопок с соответствии с текущим шагом
        Me.btnNext.Enabled = True
        ' On the last step Next closes the form, and Cancel and Back are disabled.
        Me.btnNext.Text = IIf(nStep = (_StepPanels.Count - 1), "&Закрыть", "&Далее >")
        'Кнопка "Отмена"
        Me.btnCancel.Enabled = nStep < (_StepPanels.Count - 1)
        'Настраиваем кнопку "Назад"
        Me.btnBack.Enabled = btnCancel.Enabled AndAlso nStep > 0

    End Sub

    'Процедура обработки нажатия на кнопку "Далее"
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        'Изменяем курсор пользователя на действие
        Me.Cursor = Cursors.WaitCursor

        'Перемещаемся на 1 шаг вперед
        Dim step1 As Integer = _CurrentStep + 1


        Try
            Select Case _CurrentStep
                Case 0 'Проверки при работе с 1 шагом
                    'Проверяем фокус и указание файла
                    If (Me.TextBoxPathExcel.Text.Trim.Length = 0) Then
                        Me.Cursor = Cursors.Default
                        Alert.Warning(Me, "Укажите имя файла c реестром требований кредиторов.")
                        Exit Sub
                    End If


                Case 1 'Проверки при работе с 2 шагом
                    ' On the progress step Next simply closes the form; the Closing handler sets
                    ' DialogResult.
                    Me.Close()
                    Exit Sub
            End Select

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        'Переход на следующий шаг по мастеру
        Me.StepGoTo(step1)

        'Действия связанные с выполнения шагов мастера
        Try
            Select Case _CurrentStep
                Case 0 'Действия при при переходе на 1ый шаг

                Case 1 'Действия при при переходе на 2ой шаг
                    'Если файл импорта указан, выполняем его
                    mimport = New ImportCreditor(TextBoxPathExcel.Text, chbSafeMode.Checked, mManProcId, mQueueNo, mPart, mManProcId = Guid.Empty)
                    ' The handler is attached before Import starts, so events from the first stage
                    ' are not missed.
                    AddHandler mimport.ProcArgs.Change, AddressOf LoadProgress
                    mimport.Import()

            End Select
        Catch ex As Exception
            mimport = Nothing
            Me.btnCancel.Enabled = True
            Me.Cursor = Cursors.Default
            Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try


        'Изменяем курсор пользователя на стандартный
        Me.Cursor = Cursors.Default

    End Sub

    'Процедура обработки нажатия на кнопку "Назад"
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If _CurrentStep > 0 Then
            'Включаем возможность перехода между страницами
            Me.btnNext.Enabled = True
            'переходим на предыдущий шаг
            StepGoTo(_CurrentStep - 1)
        End If
    End Sub

    'Выбор файла импорта в проводнике
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The path is replaced only when the user confirms the dialog.
        If OpenExcelFileDialog.ShowDialog() = DialogResult.OK Then
            TextBoxPathExcel.Text = OpenExcelFileDialog.FileName
        End If
    End Sub

    'Обновляем отображение этапов импорта
    Private Sub LoadProgress(ByVal stepId As Integer, ByVal procState As State)
        ' A cancelled run leaves the stage icons as they are.
        If procState = State.Canceled Then Exit Sub
        Select Case stepId
            Case 0 '0-й шаг «Анализ структуры файла».
                ' Image 0 marks the running stage, 1 a finished stage and 2 a failed stage.
                PictureBox1.Image = ImageList1.Images(0)
                If Not Label2.Font.Bold Then Label2.Font = New Font(Label2.Font, Drawing.FontStyle.Bold)
                If procState = State.Failed Then
                    PictureBox1.Image = ImageList1.Images(2)
                    Label2.ForeColor = Color.Red
                End If
            Case 1 '1-й шаг «Поиск таблиц по шаблону».
                If Label2.Font.Bold Then Label2.Font = New Font(Label2.Font, Drawing.FontStyle.Regular)
                PictureBox1.Image = ImageList1.Images(1)
                PictureBox2.Image = ImageList1.Images(0)
                If Not Label3.Font.Bold Then Label3.Font = New Font(Label3.Font, Drawing.FontStyle.Bold)
                If procState = State.Failed Then
                    PictureBox2.Image = ImageList1.Images(2)
                    Label3.ForeColor = Color.Red
                End If
            Case 2 '2-й шаг «Обработка таблиц».
                Label3.Font = New Font(Label3.Font, Drawing.FontStyle.Regular)
                PictureBox2.Image = ImageList1.Images(1)
        End Select

    End Sub

    'Обновляем форму
    Private Sub LoadProgress(ByVal sender As Object, ByVal e As ThreadProcEventArgs)
        If mimport IsNot Nothing Then
            ' The log path is copied on every event, so LogFileName stays available after mimport
            ' is set to Nothing. It is empty until the first event arrives.
            mLogFileName = mimport.LogReportFile
        End If
        LoadProgress(e.ProcStep, e.State)

        ProgressBar.Maximum = e.Count
        ' ProgressBar.Value throws if it exceeds Maximum, so the position is clamped to the count
        ' first. For example, Count 10 with Position 12 shows 10.
        If e.Count < e.Position Then e.Position = e.Count
        ProgressBar.Value = e.Position
        LabelInfo.Text = e.Message
        ' During stages that cannot be cancelled, both buttons are disabled. The Closing handler
        ' then refuses to close the form, because it reads btnCancel.Enabled.
        btnCancel.Enabled = e.CanCanceled
        btnNext.Enabled = e.CanCanceled
        Select Case e.State
            Case State.Completed
                mimport = Nothing
                btnCancel.Enabled = True
                btnNext.Enabled = True
                mImportStarted = True
                Me.Close()
            Case State.Canceled
                mimport = Nothing
                Me.Close()
            Case State.Failed
                ' The exception must be read before mimport is released below.
                mEx = mimport.ThreadException
                btnCancel.Enabled = True
                btnNext.Enabled = True
                mimport = Nothing
                LabelInfo.Text = mEx.Message
                mImportStarted = True
                Me.Close()
        End Select 'e
    End Sub
#End Region

#End Region

End Class
End Namespace
