' Runs an import from 1C:Enterprise into the procedure, one kind of item per run. Import opens 1C,
' reads the fixed-asset groups and the calculated-totals date, and shows a dialog where the user
' picks the type, date and target group. It then pairs a 1C reader (importerKM) with a writer
' (ImporterBO). ImportingKM runs RunImportThread on a worker thread behind a modal progress form.
' ThrowError saves the collected items, and 1C is closed on every path after the dialog. ThrStop,
' resumeEvent, ProcArgs.State and workerError are shared between the UI thread and the worker.
Imports System.Threading

Imports GALRIRIX.Common

Imports GALRIRIX.Interop
Imports GALRIRIX.KmImport
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data
Imports System.Runtime.InteropServices

Namespace GALRIRIX.GARTARO.Interop
Public Class Km_Import_1c
    Inherits Sys.ThreadProc
    Implements IDisposable

    ''' <summary>
    ''' Opened by Open1C and closed and disposed by Close1C.
    ''' </summary>
    Private impl As App1CProvider

    Private importerKM As BaseImporter ' Класс обертка для 1С
    Private groupKM As ItemGroupDS.ItemGroupRow ' выбранная номенклатурная группа

    ''' <summary>
    ''' Identifies the procedure that every writer is created for and that the dialog's start date
    ''' is read from.
    ''' </summary>
    Private ReadOnly _ManProcID As Guid

    '''<summary>Флаг прерывания основного потока импорта по событию от окна импорта</summary>
    Private ThrStop As Boolean = False
    '''<summary>Ожидание событий</summary>
    Private Shared resumeEvent As EventWaitHandle = New AutoResetEvent(False)
    '''<summary>Ошибка, возникшая в потоке импорта</summary>
    Private workerError As Exception

    Private _logReport As WriteLog
    Private log As log4net.ILog
    ''' <summary>
    ''' The totals date picked in the dialog; ImportingKM copies it into calculateDate before each
    ''' worker pass.
    ''' </summary>
    Private newDate As Date
    '''<summary>Владелец формы (форма, открывающая форму импорта (FormImportKm))</summary>
    Private _ownner As Object
    Private ImporterBO As KmImport.BaseKmImportBO

    ''' <summary>
    ''' Read by the worker thread as the date passed to DoQuery.
    ''' </summary>
    Private calculateDate As Date

    Public Sub New(ByVal View As Object, ByVal ManProcID As Guid)

        _ManProcID = ManProcID
        _logReport = New WriteLog
        impl = New App1CProvider
        log = log4net.LogManager.GetLogger(GetType(Km_Import_1c))
        _ownner = View
    End Sub

    ''' <summary>
    ''' The result comes from IsOpen, because OpenInitApp1C only logs startup failures and never
    ''' rethrows them.
    ''' </summary>
    Private Function Open1C() As Boolean
        ' Открытие 1С
        OpenInitApp1C()

        Return impl.IsOpen
    End Function

#Region "находим 1С выполняем предварительые действия"

    ''' <summary>
    ''' Initialization failures get installation and already-running hints; any other failure gets a
    ''' generic startup message.
    ''' </summary>
    Private Sub OpenInitApp1C()

        Try
            impl.OpenApp1C()
        Catch ex As InitializeApp1CException
            log.Error(ex)
            _logReport.WriteLogText(ex.Message)
            _logReport.WriteLogText("Проверьте, что программа 1С установлена на компьютере")
            _logReport.WriteLogText("и в данный момент не запущена.")
        Catch ex As Exception
            log.Error(ex)
            _logReport.WriteLogText("Ошибка при запуске программы 1С.Предприятие!")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Dispose runs even when the session never opened.
    ''' </summary>
    Private Sub Close1C()
        ' Закрытие 1С

        If impl.IsOpen Then
            impl.CloseApp1C()
        End If

        impl.Dispose()
    End Sub

#Region "Основной код Импорта."
    ''' <summary>
    ''' Progress settings go onto ProcArgs before any worker starts; the worker later reads
    ''' ProcArgs.State to detect cancellation.
    ''' </summary>
    Public Sub Import()
        ProcArgs.CanCanceled = True
        ProcArgs.UseReversInc = True
        ProcArgs.UseAutoInc = True
        ProcArgs.Count = 5
        ProcArgs.Position = 0

        _logReport.WriteLogText("Импорт конкурсной массы из 1С.Предприятие")
        _logReport.WriteLogText("")

        Open1C()

        ' Startup failures were already logged by OpenInitApp1C.
        If Not impl.IsOpen Then
            Return
        End If

        ' получить список номенклатурных групп основных средств в 1С
        Dim enumGroup1c As IList = GetGroupOS()

        ' Nothing means GetGroupOS hit a COM error and logged it.
        If enumGroup1c Is Nothing Then
            Close1C()
            Return
        End If

        Dim formImportKm As FormMassaImport1C = Nothing
        ' Until the Finally block further down is in effect, any failure while building the dialog
        ' must close 1C here before rethrowing.
        Try
            ' окно диалога импорта основных средств
            ' чтобы найти самую пераначальную дату в ММФ по данной процедуре мы найдем
            ' дату начала этой процедуры, так как первая дата всегда совпадает с этой
            Dim dtMmf As Date = ManagerProcedureBO.GetByManProcId(_ManProcID, Nothing).ManagerProcedure(0).procedure_start

            formImportKm = New FormMassaImport1C(dtMmf, _ManProcID)

            formImportKm.Fill1cGroup(enumGroup1c)

            ' Queries the 1C server, so it must run while the session is still open.
            formImportKm.EndCalculatedРеriod = Me.GetCalculatedDate()
        Catch
            Close1C()
            Throw
        End Try
        _logReport.WriteLogText("")

        ' A cancelled dialog ends the import before anything is read or saved.
        If formImportKm.ShowDialog(CType(_ownner, System.Windows.Forms.Form)) = DialogResult.Cancel Then

            _logReport.WriteLogText("Импорт отменен пользователем.")
            Close1C()

            Return

        End If

        newDate = formImportKm.SelectDate

        ' Выбранный администратором элемент номенклатурного справочника 
        groupKM = formImportKm.SelectItemAssistantGroup

        ' Выбранный администратором элемент справочника Группы ОС о 1С
        ' Или другой элемент , если выбрали другой вид импорта

        Try
            ' Must run before the dispatch, since each import method reads through importerKM; an
            ' unsupported type throws, and the Catch below logs it.
            SetImportData(formImportKm.TypeKmForImport)

            Select Case formImportKm.TypeKmForImport
                Case typeKM.OS
                    ' Основные средства
                    OsKM_Import(formImportKm.SelectItem1cGroup)
                Case typeKM.Money

                    ' Денежные средства
                    BankMoneyKM_Import()
                Case typeKM.Material
                    ' Материалы
                    MaterialKM_Import()
                Case typeKM.WorkInProcess
                    ' Внеоборотные активы
                    WorkInProcKM_Import()
                Case typeKM.NDS
                    ' НДС
                    NDSKM_Import()
                Case typeKM.DebtorDepts
                    ' Дебиторская задолженость
                    DebtorKM_Import()
                Case Else
                    GALRIRIX.GARTARO.Common.Alert.NotImplemented()
            End Select

        Catch ex As Exception

            ' Errors are logged, not rethrown, so the Finally block is the single place where 1C
            ' is closed after the dialog.
            _logReport.WriteLogText("В процессе импорта конкурсной массы, произошла ошибка.")
            _logReport.WriteLogText("")
            _logReport.WriteLogText(ex.Message)
            log.Error(ex.Message, ex)
        Finally
            Close1C()
        End Try

    End Sub

    Private Function GetCalculatedDate() As Date
        Dim calculatedDate As Date = impl.Server1C.EndOfCalculatedPeriodBT()
        _logReport.WriteLogText("Получена дата расчитанных бухгалтерских итогов: " + calculatedDate.ToLongDateString)
        Return calculatedDate
    End Function

    ''' <summary>
    ''' Returns Nothing only on a COMException; other exceptions propagate to the caller. The value
    ''' assigned in the Try block is what the final Return yields.
    ''' </summary>
    Public Function GetGroupOS() As IEnumItem()
        ' получить список требуемых элементов из 1С
        Try
            GetGroupOS = EnumImport1C.ImportEnum("ГруппыОС", impl.Server1C)
        Catch ex As COMException
            _logReport.WriteLogText("Произошла ошибка!")
            _logReport.WriteLogText("")
            _logReport.WriteLogText(ex.Message)
            _logReport.WriteLogText("")
            log.Error(ex.Message, ex)
            Return Nothing
        End Try

        Return GetGroupOS
    End Function

    ''' <summary>
    ''' The importer set for Money is only the first of two; BankMoneyKM_Import swaps in
    ''' CashMoneyImport1C for its second pass.
    ''' </summary>
    Public Sub SetImportData(ByVal item As GALRIRIX.KmImport.typeKM)
        Select Case item
            Case typeKM.DebtorDepts
                importerKM = New DebtorDeptsImport1C
            Case typeKM.Material
                importerKM = New MaterialImport1C
            Case typeKM.OS
                importerKM = New OSImport1C
            Case typeKM.NDS
                importerKM = New NDSImport1C
            Case typeKM.WorkInProcess
                importerKM = New WorkInProcImport1C
            Case typeKM.Money
                importerKM = New BankMoneyImport1C

            Case Else
                Throw New ApplicationException("System error: not supported import argument")
        End Select
    End Sub

#Region "Импорт денежных средств."
    ''' <summary>
    ''' Both passes feed the same MoneyImportBO, so bank and cash items are saved together, and only
    ''' if both passes finish without error or cancellation.
    ''' </summary>
    Private Sub BankMoneyKM_Import()
        _logReport.WriteLogText("Импорт денежных средств.")
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ImporterBO = New KmImport.MoneyImportBO(_ManProcID, newDate)

        If ImportingKM("денежных средст") Then

            ' импорт денежных средств из 1С
            importerKM = New CashMoneyImport1C

            If ImportingKM("денежных средст") Then
                ' отправляем импортированные данные в базу
                ThrowError("При добавлении импортированных денежных средств, произошла ошибка.")
            End If

        End If

        _logReport.WriteLogText("Импорт денежных средств закончен.")

    End Sub
#End Region

#Region "Импорт материалов."
    ''' <summary>
    ''' Materials go into the group chosen in the dialog, through its group_id.
    ''' </summary>
    Private Sub MaterialKM_Import()
        _logReport.WriteLogText("Импорт материалов.")
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ImporterBO = New KmImport.MaterialImportBO(_ManProcID, groupKM.group_id)

        If ImportingKM("материалов") Then
            ' отправляем импортированные данные в базу
            ThrowError("При добавлении записи импортированных материалов произошла ошибка.")

        End If

        _logReport.WriteLogText("Импорт материалов закончен.")
    End Sub
#End Region

#Region "Импорт записей о внеоборотных активах."
    ''' <summary>
    ''' The log line and the writer both take the group chosen in the dialog.
    ''' </summary>
    Private Sub WorkInProcKM_Import()
        _logReport.WriteLogText(String.Format("Импорт объектов внеоборотных активов в группу '{0}'.", Me.groupKM.name))
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ImporterBO = New KmImport.WorkInProcImportBO(_ManProcID, groupKM.group_id)

        If ImportingKM("внеоборотных активов") Then
            ' отправляем импортированные данные в базу
            ThrowError("При добавлении записи о внеоборотных активов произошла ошибка.")
        End If

        _logReport.WriteLogText("Импорт внеоборотных активов закончен.")
    End Sub
#End Region

#Region "Импорт записей о НДС."
    ''' <summary>
    ''' Follows the same single-pass pattern as the other imports: collect on the worker, then save
    ''' only on success.
    ''' </summary>
    Private Sub NDSKM_Import()
        _logReport.WriteLogText(String.Format("Импорт НДС, в группу {0}", groupKM.name))
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ImporterBO = New KmImport.NDSImportBO(_ManProcID, groupKM.group_id)

        If ImportingKM("НДС") Then
            ThrowError("При добавлении записи о НДС, произошла ошибка.")
        End If

        _logReport.WriteLogText("Импорт НДС закончен.")
    End Sub
#End Region

#Region "Импорт записей о дебиторской задолжности."
    ''' <summary>
    ''' This writer takes only the procedure id, with no target group.
    ''' </summary>
    Private Sub DebtorKM_Import()
        _logReport.WriteLogText("Импорт дебиторской задолженности.")
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ImporterBO = New KmImport.DeptorsDebtsImportBO(_ManProcID)
        If ImportingKM("дебиторской задолженности") Then
            ThrowError("При импорте дебиторской задолженности, произошла ошибка.")
        End If

        _logReport.WriteLogText("Импорт дебиторской задолженности закончен.")
    End Sub
#End Region

#Region "Импорт объектов основных средств."

    ''' <summary>Импорт объектов основных средств</summary>
    ''' <param name="Group1C">номенклатурная группа из 1С</param>
    Private Sub OsKM_Import(ByVal Group1C As IEnumItem)

        ' Group1C is the 1C group chosen in the dialog; it is handed to OSImportBO along with the
        ' target group.
        _logReport.WriteLogText(String.Format("Импорт объектов основныx средств группы '{0}' из 1С в группу '{1}'",
                                              Group1C.Present, groupKM.name))
        _logReport.WriteLogText("Импорт итогов на " & newDate.ToLongDateString)
        _logReport.WriteLogText("")

        ' Создаем переменную которая обращается к базу
        ' при импорте объекта основных средств
        ImporterBO = New KmImport.OSImportBO(_ManProcID, groupKM.group_id, Group1C)

        If ImportingKM("основных средств") Then

            ThrowError("При добавлении импортированных объектов основных средств, произошла ошибка.")
        End If

        _logReport.WriteLogText("Импорт основных средств закончен.")
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when the worker ends without an error and without cancellation; callers
    ''' save only on True. ShowDialog blocks the UI thread until the progress form closes, and only
    ''' then are the worker's results inspected.
    ''' </summary>
    Private Function ImportingKM(ByVal itemsName As String) As Boolean

        ImporterBO.logReport = _logReport

        ' Получаем дату
        calculateDate = newDate
        ' Cleared so that an error left over from an earlier pass, such as the first money pass,
        ' is not reported again.
        workerError = Nothing

        Try
            ' The worker body is RunImportThread; it must be assigned before Start.
            CurrentThread = New Thread(AddressOf RunImportThread)
            Start()


            Dim ff As New GALRIRIX.GARTARO.Common.FormProgress("Импорт " & itemsName & " из 1С", Me)
            ff.ShowDialog(CType(_ownner, System.Windows.Forms.Form))

            ' Worker exceptions cannot cross threads, so the one captured in RunImportThread is
            ' rethrown here, wrapped, where the Catch logs it and returns False.
            If workerError IsNot Nothing Then
                Throw New ApplicationException(workerError.Message, workerError)
            End If

            If Me.ProcArgs.State = Sys.State.Canceled Then
                _logReport.WriteLogText("Импорт " & itemsName & " отменен пользователем.")
                Return False

            End If

        Catch ex As Exception

            _logReport.WriteLogText("При импорте " & itemsName & " произошла ошибка.")
            _logReport.WriteLogText("")
            _logReport.WriteLogText(ex.Message)
            log.Error(ex.Message, ex)
            _logReport.WriteLogText("")
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Saves through ImporterBO.AddItems; a failure is logged with the caller's message and
    ''' swallowed, so the import method still logs its completion line.
    ''' </summary>
    Private Sub ThrowError(ByVal stError As String)
        Try
            _logReport.WriteLogText("")
            ImporterBO.AddItems()
            _logReport.WriteLogText("")
        Catch ex As Exception
            _logReport.WriteLogText(stError)
            _logReport.WriteLogText("")
            _logReport.WriteLogText(ex.Message)
            log.Error(ex.Message, ex)
            _logReport.WriteLogText("")
        End Try

    End Sub

    Public ReadOnly Property logReport() As WriteLog
        Get
            Return _logReport
        End Get
    End Property

#End Region

#Region "RunImportThread"
    ''' <summary>
    ''' Runs on the worker thread: DoQuery runs once, then items are pulled until GetNextKmItem
    ''' returns Nothing. The pause and cancel checks sit both before and after each fetch, so a
    ''' pending Cancel prompt holds both the 1C read and the write.
    ''' </summary>
    Private Sub RunImportThread()
        Dim ItemKm As IKmItem

        Try

            importerKM.DoQuery(calculateDate, impl.Server1C)

            While True

                ' ThrStop is raised by Cancel while its confirmation question is open, and the
                ' worker blocks here until Cancel sets resumeEvent.
                If ThrStop Then
                    ' ожидаем сигнал на продолжения процесса
                    resumeEvent.WaitOne()
                End If

                ' Checked again after resuming, since the user may have confirmed the cancel while
                ' the worker waited.
                If Me.ProcArgs.State = Sys.State.Canceled Then Exit While

                ItemKm = importerKM.GetNextKmItem
                If ItemKm Is Nothing Then Exit While

                If ThrStop Then
                    ' ожидаем сигнал на продолжения процесса
                    resumeEvent.WaitOne()
                End If

                If Me.ProcArgs.State = Sys.State.Canceled Then Exit While

                ProcArgs.Message = ItemKm.Name
                ImporterBO.AddKmItem(ItemKm)


            End While

        Catch ex As Exception
            ' Stored for ImportingKM to rethrow on the UI thread after the progress form closes.
            workerError = ex
        Finally
            ' Marks Finished whether the loop ends normally or throws, unless cancelled.
            If ProcArgs.State <> Sys.State.Canceled Then
                ' Marking Finished also covers the error path; ImportingKM tells the two apart
                ' through workerError.
                ProcArgs.State = Sys.State.Finished
            End If
        End Try

    End Sub
#End Region

#Region "Cancel"
    ''' <summary>
    ''' ThrStop is raised before the question so the worker pauses while the user decides. It is
    ''' cleared before resumeEvent.Set, so the released worker does not wait again. If the worker was not
    ''' waiting, the AutoResetEvent stays signalled until the next Cancel resets it.
    ''' </summary>
    Public Overrides Sub Cancel(ByVal form As System.Windows.Forms.Form)

        ' Reset clears a signal left from an earlier Cancel, so the worker really waits during
        ' this question.
        resumeEvent.Reset()
        ThrStop = True
        ' A Yes answer sets ProcArgs.State to Canceled, which the worker checks after it resumes.
        ThreadCanceled = GALRIRIX.Common.Alert.YesNo(form, "Вы действительно хотите прервать процесс?")
        If ThreadCanceled Then
            ProcArgs.State = Sys.State.Canceled

        End If

        ThrStop = False
        resumeEvent.Set()

    End Sub
#End Region

#Region "IDisposable Support"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' не используется
    End Sub
#End Region

End Class
End Namespace
