' Hosts a local HTML page where the user picks a bankruptcy procedure to register, and answers
' that page's calls asynchronously through window.externalObj.success or fail, keyed by a GUID
' callback id that each call returns at once. At construction, procedures for the managers in
' m_tblManager are read from the database into m_data. Datamart, Bankrotech and Efir procedures
' are loaded on thread-pool threads into separate cached lists, and each list drops items whose
' INN, OGRN or SNILS already appears in m_data. GetProceduresAsync merges the cached lists
' according to a JSON filter on a reusable BackgroundWorker. SelectAsyncNewProcedure builds a
' CourtProcedureInfo for the chosen item and, if it passes the licence and duplicate checks,
' closes the dialog with OK.
#Region "Imports"

Imports GALRIRIX.GARTARO.CaseBook.Procedures
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports log4net
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports System.Runtime.InteropServices
Imports System.Text.Encoding
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports System.Threading
Imports System.Threading.Thread
Imports System.Linq
Imports GALRIRIX.GARTARO.WebForms.Model
Imports Newtonsoft.Json

#End Region

Namespace CreditorClaims
''' <summary>
''' ComVisible exposes the public members to COM, which the WinForms WebBrowser requires of an
''' object that page script calls into.
''' </summary>
<ComVisible(True)>
Public Class ProcedureSelectionForm
    Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase
    Implements IExternalSelectNewProcedure

#Region "Const and members"

    ''' <summary>
    ''' One shared logger records the failures of every load, of the list worker and of the
    ''' selection worker.
    ''' </summary>
    Private Shared log As ILog = LogManager.GetLogger(GetType(ProcedureSelectionForm))

    ''' <summary>
    ''' Read by InitControls only outside enterprise mode, to load a single manager row; the
    ''' parameterless constructor leaves it Guid.Empty.
    ''' </summary>
    Private m_selectedManager As Guid

    ''' <summary>
    ''' The caller reads this after the dialog closes: None on cancel or Escape, ProcedureSelected
    ''' after a successful selection, RegisterWithStandartForm for the standard-form route.
    ''' </summary>
    Public Result As RegistrationStep

    ''' <summary>
    ''' Filled by the selection worker. It is assigned before the duplicate-debtor check, so it
    ''' stays set even when that check rejects the procedure.
    ''' </summary>
    Public SelectedProcedureInfo As CourtProcedureInfo

    Private m_isFirstLoad As Boolean = True

    ''' <summary>Гарячая кнопка <see cref="Keys.F5"/>.</summary>
    Private Const m_hotkeyF5 As Integer = 1

    ''' <summary>
    ''' Procedures already in the database for every loaded manager. Every external list is
    ''' deduplicated against this list, and it is set to Nothing when the form closes.
    ''' </summary>
    Private m_data As List(Of Procedure)

#Region "Members for datamart"

    ''' <summary>
    ''' Nothing until a datamart load succeeds, and reset to Nothing on failure or cancel; the list
    ''' worker reads it only when the filter asks for datamart data.
    ''' </summary>
    Private m_dataLoadedFromDatamart As List(Of Procedure)

    Private m_datamartProcedureLoader As DatamartProcedureLoader = Nothing

    ''' <summary>
    ''' The thread-pool thread running the current datamart load, kept so CancelDatamartLoad can
    ''' abort it; Nothing when idle.
    ''' </summary>
    Private m_executingDataMart As Thread = Nothing

    ''' <summary>
    ''' 0 while idle and 1 while a load is queued or running; it is switched only through
    ''' Interlocked, so two page calls cannot both start a load.
    ''' </summary>
    Private m_datamartLoadRequested As Integer = 0

#End Region

#Region "Members for bankrotech"

    ''' <summary>
    ''' These four Bankrotech fields play the same roles as their datamart counterparts above.
    ''' </summary>
    Private m_dataLoadedFromBankrotech As List(Of Procedure)

    Private m_bankrotechProcedureLoader As BankrotechProcedureLoader = Nothing

    Private m_executingBankrotech As Thread = Nothing

    Private m_bankrotechLoadRequested As Integer = 0

#End Region

#Region "Members for efir"

    ''' <summary>
    ''' These four Efir fields play the same roles as their datamart counterparts above.
    ''' </summary>
    Private m_dataLoadedFromEfir As List(Of Procedure)

    Private m_efirProcedureLoader As EfirProcedureLoader = Nothing

    Private m_executingEfir As Thread = Nothing

    Private m_efirLoadRequested As Integer = 0

#End Region

    Private m_databaseProceduresLoader As DatabaseProceduresLoader = Nothing

    ''' <summary>
    ''' Управляющие компании в режиме предприятия
    ''' </summary>
    Private m_tblManager As ManagerDS = Nothing

    ''' <summary>
    ''' The licence id and contract number are passed to the datamart and Efir loaders at
    ''' construction.
    ''' </summary>
    Private m_license_id As String

    Private m_key_pc As String

    ''' <summary>
    ''' A single worker serves every GetProceduresAsync call. It is created in
    ''' PrepareBackgroundWorker and released in DisposeBackgroundWorker.
    ''' </summary>
    Private m_bwGetProcedures As BackgroundWorker
    ''' <summary>
    ''' Контейнер для последнего вставленного аргумента
    ''' </summary>
    Private m_asyncGetProceduresArguments As New Stack(Of BwArgs)
    ''' <summary>
    ''' Guards both the busy check with its start and the pending-request stack, so starting and
    ''' queueing requests never interleave between GetProceduresAsync and the completion handler.
    ''' </summary>
    Private ReadOnly syncBw As New Object

    ''' <summary>
    ''' A new worker is created for each selection. The field holds the latest one so the closing
    ''' handler can request its cancellation.
    ''' </summary>
    Private m_selectNewProcedureBW As BackgroundWorker = Nothing

#End Region

#Region "Init and load"

    ''' <summary>
    ''' DialogResult starts as Cancel, so any close path that does not set it reports a cancellation
    ''' to the caller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitControls()
        m_selectedManager = Guid.Empty
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' m_selectedManager must be set before InitControls, because outside enterprise mode
    ''' InitControls loads the manager row by this id.
    ''' </summary>
    Public Sub New(managerId As Guid)
        InitializeComponent()
        m_selectedManager = managerId
        InitControls()
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Order matters here: licence values feed the loaders, m_tblManager must exist before
    ''' LoadProceduresFromDatabase walks its rows, and the list worker is created before the page
    ''' can ask for lists.
    ''' </summary>
    Private Sub InitControls()

        'На некоторых компах разрешение 1024*768 и форма выходит за границы экварана - чтобы это поправить начинаем подгонку снизу
        If Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height
            Me.Width += 20
        End If
        ' Makes the current size, possibly already shrunk to the working area, the smallest size
        ' the user can resize to.
        Me.MinimumSize = New Size(Me.Width, Me.Height)
        m_license_id = LicenseService.License.license_id
        m_key_pc = LicenseService.ContractNumber
        m_datamartProcedureLoader = New DatamartProcedureLoader(m_license_id, m_key_pc, Common.g_IsEnterprise)
        m_bankrotechProcedureLoader = New BankrotechProcedureLoader()
        m_efirProcedureLoader = New EfirProcedureLoader(m_license_id)
        m_databaseProceduresLoader = New DatabaseProceduresLoader()
        ' Enterprise mode works with every manager, so all later loads and lookups iterate over
        ' all rows. Otherwise the table holds only the selected manager.
        If Common.g_IsEnterprise Then
            m_tblManager = ManagerBO.GetAll(Nothing)
        Else
            m_tblManager = ManagerBO.GetById(m_selectedManager)
        End If
        ' Runs synchronously during construction, so m_data is complete before any external load
        ' deduplicates against it.
        LoadProceduresFromDatabase()
        ' Navigation is deferred to Load, so the page only starts calling back once the form is
        ' being shown.
        AddHandler Me.Load, AddressOf WebBrowserFormLoad
        Me.KeyPreview = True
        AddHandler Me.WebBrowser.PreviewKeyDown, AddressOf WebBrowserPreviewKeyDown
        PrepareBackgroundWorker()
    End Sub

    Sub WebBrowserFormLoad(sender As Object, e As EventArgs)
        Me.WebBrowser.Navigate(PathHelper.FastCreateProcedureHtmlPath)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)

    End Sub

    ''' <summary>
    ''' Marking F5 as an input key keeps it from being handled as a command key, so it reaches the
    ''' control's normal key handling.
    ''' </summary>
    Private Sub WebBrowserPreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.F5 Then
            e.IsInputKey = True
        End If
    End Sub

    ''' <summary>
    ''' Always returns False, whatever Common.g_IsEnterprise holds; the rest of the class reads the
    ''' global flag directly.
    ''' </summary>
    Public Function IsEnterprise() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Escape behaves like CancelCloseForm: it sets Cancel and None, then closes.
    ''' </summary>
    Private Sub frmProcedureSelect_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)
        If e.KeyValue = Keys.Escape Then
            DialogResult = DialogResult.Cancel
            Result = RegistrationStep.None
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Called from the selection completion handler after the page has received its success
    ''' callback.
    ''' </summary>
    Public Sub OkCloseForm()
        DialogResult = DialogResult.OK
        Result = RegistrationStep.ProcedureSelected
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also reports OK, so callers must tell this route from a real selection by Result, not by
    ''' DialogResult.
    ''' </summary>
    Public Sub SkipCloseForm()
        DialogResult = DialogResult.OK
        Result = RegistrationStep.RegisterWithStandartForm
        Me.Close()
    End Sub
    ''' <summary>
    ''' The page's cancel action; CloseForm and Escape also lead here.
    ''' </summary>
    Public Sub CancelCloseForm() Implements IExternalSelectNewProcedure.CancelCloseForm
        DialogResult = DialogResult.Cancel
        Result = RegistrationStep.None
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets the outcome without closing; the dialog stays open until something else closes it.
    ''' </summary>
    Public Sub GoStandartProcedureForm()
        DialogResult = DialogResult.OK
        Result = RegistrationStep.RegisterWithStandartForm
    End Sub

    ''' <summary>
    ''' The form name passed to the base class.
    ''' </summary>
    Public Overrides Function GetFormName() As String
        Return "fastCreateProcedure"
    End Function

    ''' <summary>
    ''' Routes the base class's close request through the cancel path, so it reports Cancel and
    ''' None.
    ''' </summary>
    Public Overrides Sub CloseForm()
        CancelCloseForm()
    End Sub

#End Region


#Region "Procedure load settings"
    ''' <summary>
    ''' The JSON shape exchanged with the page by GetFormSettings and SaveProcedureLoadSettings. Its
    ''' property names are the JSON keys.
    ''' </summary>
    Private Class FormSettings
        Public Property RegisterFromDatamart As Boolean

        Public Property RegisterFromBankrotech As Boolean

        Public Property RegisterFromEfir As Boolean

        Public Property IsTrial As Boolean

    End Class

    ''' <summary>
    ''' In trial mode RegisterFromBankrotech is forced to False even if the stored setting is True.
    ''' For example, a stored True with IsTrial True is sent as False, and IsTrial is sent so the
    ''' page can tell why.
    ''' </summary>
    Public Function GetFormSettings() As String Implements IExternalSelectNewProcedure.GetFormSettings
        Dim settings = New FormSettings() _
            With {.RegisterFromBankrotech = GALRIRIX.GARTARO.Common.Settings.Instance.ARegisterFromBankrotech AndAlso Not StartupModule.PendingConfig.IsTrial,
                  .RegisterFromDatamart = GALRIRIX.GARTARO.Common.Settings.Instance.ARegisterFromDatamart,
                  .RegisterFromEfir = GALRIRIX.GARTARO.Common.Settings.Instance.ARegisterFromEfir,
                  .IsTrial = StartupModule.PendingConfig.IsTrial}
        Return Newtonsoft.Json.JsonConvert.SerializeObject(settings)
    End Function

    ''' <summary>
    ''' Null or empty input is ignored. Malformed JSON throws before any setting is assigned, so it
    ''' is only logged. IsTrial is never saved, and a trial page that echoes back its settings
    ''' stores Bankrotech as False.
    ''' </summary>
    Public Sub SaveProcedureLoadSettings(value As String) Implements IExternalSelectNewProcedure.SaveProcedureLoadSettings
        If String.IsNullOrEmpty(value) Then
            Return
        End If

        Try
            Dim procedureLoadSettings = Newtonsoft.Json.JsonConvert.DeserializeObject(Of FormSettings)(value)
            Settings.Instance.ARegisterFromDatamart = procedureLoadSettings.RegisterFromDatamart
            Settings.Instance.ARegisterFromBankrotech = procedureLoadSettings.RegisterFromBankrotech
            Settings.Instance.ARegisterFromEfir = procedureLoadSettings.RegisterFromEfir

        Catch ex As Exception
            log.Error("Произошла ошибка при сохранении настроек формы выбора процедуры для регистрации", ex)
        End Try
    End Sub
#End Region

#Region "Check deptor"

    ''' <summary>
    ''' Returns the first debtor row matching manager, short name and INN, or Nothing when no row
    ''' matches.
    ''' </summary>
    Private Function CheckDeptor(managerId As Guid, shortName As String, inn As String) As DeptorDS.DeptorRow
        Dim ds = BO.DeptorBO.GetByNameByInn(managerId, shortName, inn, Guid.Empty)
        If ds.Deptor.Count > 0 Then
            Return ds.Deptor(0)
        End If
        Return Nothing
    End Function

    Friend Const LicenceLimitWarning As String = "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." & vbCrLf & "Создание нового предприятия ЗАПРЕЩЕНО! Обратитесь в сервисный центр."

    ''' <summary>
    ''' True means another debtor may be created. A missing config or a MaxDeptors of zero or less
    ''' means no limit; otherwise the manager's debtor count is compared with the limit. For
    ''' example, with MaxDeptors 5, five existing debtors give False and four give True.
    ''' </summary>
    Friend Shared Function IsCheckLicenzeLimit(managerId As Guid) As Boolean
        If Not StartupModule.PendingConfig Is Nothing Then
            If StartupModule.PendingConfig.MaxDeptors > 0 Then
                Dim manDTCount = BO.DeptorBO.GetByManagerId(managerId, True)
                If manDTCount.Deptor.Count >= StartupModule.PendingConfig.MaxDeptors Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return True


    End Function

#End Region

#Region "Datamart actions"

    ''' <summary>
    ''' CompareExchange flips the flag from 0 to 1 only when idle, so only the first of two
    ''' overlapping calls queues work. The second throws, and the exception goes back to the calling
    ''' page script. The id is returned before the work starts, and the page matches the later
    ''' success or fail call to it.
    ''' </summary>
    Public Function LoadFromDatamartToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromDatamartToStoreAsync
        Dim callbackId = Guid.NewGuid()
        If Interlocked.CompareExchange(m_datamartLoadRequested, 1, 0) = 0 Then
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf LoadProcedureDatamartBackground), New BwArgs(callbackId, String.Empty))
        Else
            Throw New System.Exception("Загрузка процедур с витрины ещё не завершена")
        End If

        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Loads per manager. Outside enterprise mode the first failing manager fails the whole load.
    ''' In enterprise mode errors are collected and the load fails only if every manager failed; for
    ''' example, with 3 managers and 2 failures the third manager's procedures are still published.
    ''' </summary>
    Private Sub LoadProcedureDatamartBackground(state As Object)
        If state IsNot Nothing AndAlso TypeOf state Is BwArgs Then
            ' The worker's thread is stored so CancelDatamartLoad can abort it.
            m_executingDataMart = CurrentThread
            Dim arguments = DirectCast(state, BwArgs)
            Try


                Dim loadedFromDatamart = New List(Of Procedure)()

                Dim exceptions = New List(Of Exception)()
                For Each manager In m_tblManager.Manager
                    Try
                        Dim datamartProcedures As List(Of Procedure) = m_datamartProcedureLoader.GetProcedures(manager)
                        ' Drops items whose INN, OGRN or SNILS already came from an earlier
                        ' manager in this load, so a debtor seen by two managers appears once;
                        ' duplicates inside a single manager's batch are kept.
                        datamartProcedures = PrepareProcedures(loadedFromDatamart, datamartProcedures)
                        loadedFromDatamart.AddRange(datamartProcedures)
                    Catch ex As Exception
                        If Not Common.g_IsEnterprise Then
                            Throw
                        Else
                            exceptions.Add(ex)
                        End If
                    End Try
                Next
                ' The Count greater than zero test is needed because with an empty manager table
                ' both counts are zero, and First would then throw on an empty list.
                If Common.g_IsEnterprise AndAlso exceptions.Count > 0 AndAlso exceptions.Count = m_tblManager.Manager.Count Then
                    Throw exceptions.First()
                End If
                ' Removes procedures whose keys already exist in the database list, so the page
                ' never sees a database procedure twice.
                loadedFromDatamart = PrepareProcedures(m_data, loadedFromDatamart)

                ' In demonstration mode, masked names and random INNs are attached before the list
                ' is published.
                If Settings.Instance.IsUseFakeDataForDemonstrate Then
                    PrepareFakeNameAndInn(loadedFromDatamart)
                End If
                ' The field is assigned only after all processing, so the list worker never reads
                ' a half-built datamart list.
                m_dataLoadedFromDatamart = loadedFromDatamart

                ' Skips notifying the page when the browser's handle is gone, for example after
                ' the closing handler has disposed it.
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsSuccess = True
                    WebBrowser.InvokeScript("window.externalObj.success", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As System.Threading.ThreadAbortException
                m_dataLoadedFromDatamart = Nothing
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsCancelled = True
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As Exception
                m_dataLoadedFromDatamart = Nothing
                log.Error("Произошла ошибка при загрузке процедур с витрины данных", ex)
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.ErrorText = ex.Message
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Finally
                ' Clearing the thread reference and the request flag is what allows the next load
                ' of this source to start.
                m_executingDataMart = Nothing
                Interlocked.Exchange(m_datamartLoadRequested, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Aborts the running datamart thread if there is one; with no load running nothing happens,
    ''' and any exception from the abort is ignored.
    ''' </summary>
    Public Sub CancelDatamartLoad() Implements IExternalSelectNewProcedure.CancelDatamartLoad
        Try
            If m_executingDataMart IsNot Nothing Then
                m_executingDataMart.Abort()
            End If
        Catch
        End Try

    End Sub
#End Region

#Region "Bankrotech and lawfact actions"


    ''' <summary>
    ''' Same single-flight pattern as the datamart load, with its own flag, so the three sources can
    ''' load in parallel but each only once at a time.
    ''' </summary>
    Public Function LoadFromBankrotechToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromBankrotechToStoreAsync
        Dim callbackId = Guid.NewGuid()
        If Interlocked.CompareExchange(m_bankrotechLoadRequested, 1, 0) = 0 Then
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf LoadProcedureBankrotechBackground), New BwArgs(callbackId, Nothing))
        Else
            Throw New System.Exception("Загрузка процедур с сайта суда ещё не завершена")
        End If
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' Unlike the datamart load, managers' batches are not deduplicated against each other, only
    ''' against m_data.
    ''' </summary>
    Private Sub LoadProcedureBankrotechBackground(state As Object)
        If state IsNot Nothing AndAlso TypeOf state Is BwArgs Then
            m_executingBankrotech = CurrentThread
            Dim arguments = DirectCast(state, BwArgs)
            Try
                Dim loadedFromBankrotech = New List(Of Procedure)()
                ' Запрос с сайта суда не производится в трайл версии
                If Not StartupModule.PendingConfig.IsTrial Then
                    Dim exceptions = New List(Of Exception)()
                    For Each manager In m_tblManager.Manager
                        Try
                            Dim bankrotechProcedures As List(Of Procedure) = m_bankrotechProcedureLoader.GetProcedures(manager)
                            loadedFromBankrotech.AddRange(bankrotechProcedures)
                        Catch ex As Exception
                            If Not Common.g_IsEnterprise Then
                                Throw
                            Else
                                exceptions.Add(ex)
                            End If
                        End Try
                    Next
                    If Common.g_IsEnterprise AndAlso exceptions.Count > 0 AndAlso exceptions.Count = m_tblManager.Manager.Count Then
                        Throw exceptions.First()
                    End If

                    loadedFromBankrotech = PrepareProcedures(m_data, loadedFromBankrotech)

                    If Settings.Instance.IsUseFakeDataForDemonstrate Then
                        PrepareFakeNameAndInn(loadedFromBankrotech)
                    End If
                End If
                m_dataLoadedFromBankrotech = loadedFromBankrotech
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsSuccess = True
                    WebBrowser.InvokeScript("window.externalObj.success", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As System.Threading.ThreadAbortException
                m_dataLoadedFromBankrotech = Nothing
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsCancelled = True
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As Exception
                m_dataLoadedFromBankrotech = Nothing
                log.Error("Произошла ошибка при загрузке процедур с BankroTECH", ex)
                m_dataLoadedFromBankrotech = Nothing
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.ErrorText = ex.Message
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Finally
                m_executingBankrotech = Nothing
                Interlocked.Exchange(m_bankrotechLoadRequested, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Aborts a running Bankrotech load the same way the datamart cancel does.
    ''' </summary>
    Public Sub CancelBankrotechLoad() Implements IExternalSelectNewProcedure.CancelBankrotechLoad
        Try
            If m_executingBankrotech IsNot Nothing Then
                m_executingBankrotech.Abort()
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "Efir actions"

    ''' <summary>
    ''' Same single-flight pattern as the other two sources.
    ''' </summary>
    Public Function LoadFromEfirToStoreAsync() As String Implements IExternalSelectNewProcedure.LoadFromEfirToStoreAsync
        Dim callbackId = Guid.NewGuid()
        If Interlocked.CompareExchange(m_efirLoadRequested, 1, 0) = 0 Then
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf LoadProcedureEfirBackground), New BwArgs(callbackId, Nothing))

        Else
            Throw New System.Exception("Загрузка процедур с ЕФРСБ ещё не завершена")
        End If

        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' As with Bankrotech, batches from different managers are merged without deduplicating them
    ''' against each other.
    ''' </summary>
    Private Sub LoadProcedureEfirBackground(state As Object)
        If state IsNot Nothing AndAlso TypeOf state Is BwArgs Then
            m_executingEfir = CurrentThread
            Dim arguments = DirectCast(state, BwArgs)
            Try
                Dim loadedFromEfir = New List(Of Procedure)()

                Dim exceptions = New List(Of Exception)()
                For Each manager In m_tblManager.Manager
                    Try
                        Dim efirProcedures = m_efirProcedureLoader.GetProcedures(manager)
                        loadedFromEfir.AddRange(efirProcedures)
                    Catch ex As Exception
                        If Not Common.g_IsEnterprise Then
                            Throw
                        Else
                            exceptions.Add(ex)
                        End If
                    End Try
                Next
                If Common.g_IsEnterprise AndAlso exceptions.Count > 0 AndAlso exceptions.Count = m_tblManager.Manager.Count Then
                    Throw exceptions.First()
                End If
                ' Специально не передаем текущий список процедур.
                ' Отфильтруем только в списке которые получилось запросить с эфрсб
                loadedFromEfir = PrepareProcedures(m_data, loadedFromEfir)

                If Settings.Instance.IsUseFakeDataForDemonstrate Then
                    PrepareFakeNameAndInn(loadedFromEfir)
                End If
                m_dataLoadedFromEfir = loadedFromEfir

                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsSuccess = True
                    WebBrowser.InvokeScript("window.externalObj.success", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As System.Threading.ThreadAbortException
                m_dataLoadedFromEfir = Nothing
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.IsCancelled = True
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Catch ex As Exception
                m_dataLoadedFromEfir = Nothing
                log.Error("Произошла ошибка при загрузке процедур с ЕФРСБ", ex)
                If WebBrowser.IsHandleCreated Then
                    Dim result = New SuccessResult()
                    result.ErrorText = ex.Message
                    WebBrowser.InvokeScript("window.externalObj.fail", arguments.CallbackId, JsonConvert.SerializeObject(result))
                End If
            Finally
                m_executingEfir = Nothing
                Interlocked.Exchange(m_efirLoadRequested, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Aborts a running Efir load the same way the datamart cancel does.
    ''' </summary>
    Public Sub CancelEfirLoad() Implements IExternalSelectNewProcedure.CancelEfirLoad
        Try
            If m_executingEfir IsNot Nothing Then
                m_executingEfir.Abort()
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "Get procedures"

    ''' <summary>
    ''' The worker is created once and reused for every list request; the completion handler
    ''' restarts it for the newest pending request.
    ''' </summary>
    Private Sub PrepareBackgroundWorker()
        m_bwGetProcedures = New BackgroundWorker()
        m_bwGetProcedures.WorkerSupportsCancellation = True

        AddHandler m_bwGetProcedures.DoWork, AddressOf m_bwGetProcedures_DoWork
        AddHandler m_bwGetProcedures.RunWorkerCompleted, AddressOf m_bwGetProcedures_RunWorkerCompleted
    End Sub

    ''' <summary>
    ''' Detaches the handlers and disposes the worker; the field is Nothing afterwards. Only the
    ''' closing handler calls it.
    ''' </summary>
    Private Sub DisposeBackgroundWorker()
        RemoveHandler m_bwGetProcedures.DoWork, AddressOf m_bwGetProcedures_DoWork
        RemoveHandler m_bwGetProcedures.RunWorkerCompleted, AddressOf m_bwGetProcedures_RunWorkerCompleted

        m_bwGetProcedures.Dispose()
        m_bwGetProcedures = Nothing
    End Sub

    ''' <summary>
    ''' Starts the worker when it is idle, otherwise pushes the request. The completion handler runs
    ''' only the most recent pending request and discards the rest; for example, if B and C arrive
    ''' while A runs, C runs next and B never gets a callback.
    ''' </summary>
    Public Function GetProceduresAsync(filter As String) As String Implements IExternalSelectNewProcedure.GetProceduresAsync
        Dim callbackId = Guid.NewGuid()
        SyncLock syncBw
            If Not m_bwGetProcedures.IsBusy = True Then
                m_bwGetProcedures.RunWorkerAsync(New BwArgs(callbackId, filter))
            Else
                m_asyncGetProceduresArguments.Push(New BwArgs(callbackId, filter))
            End If
        End SyncLock

        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' The JSON filter from the page. The boolean flags choose the sources to merge and whether
    ''' only active items count; Inn and CaseNumber narrow the merged list.
    ''' </summary>
    Private Class GetProceduresFilter
        Public Property InGartaro As Boolean
        Public Property IsActive As Boolean
        Public Property LoadFromBankrotech As Boolean
        Public Property LoadFromDatamart As Boolean
        Public Property LoadFromEfir As Boolean
        Public Property Inn As String
        Public Property CaseNumber As String
    End Class

    ''' <summary>
    ''' Serialized to the page by the three loaders; each outcome sets only one of its fields.
    ''' </summary>
    Private Class SuccessResult
        Public Property IsSuccess As Boolean
        Public Property IsCancelled As Boolean
        Public Property ErrorText As String
    End Class

    ''' <summary>
    ''' A null or empty filter yields an empty Data string, which the completion handler reports
    ''' through fail.
    ''' </summary>
    Private Sub m_bwGetProcedures_DoWork(sender As Object, e As DoWorkEventArgs)

        Dim filter As GetProceduresFilter
        Dim args As BwArgs = CType(e.Argument, BwArgs)
        Dim filterString = args.Data
        If String.IsNullOrEmpty(filterString) Then
            e.Result = New BwArgs(args.CallbackId, String.Empty)
            Return
        End If

        filter = JsonConvert.DeserializeObject(Of GetProceduresFilter)(filterString)

        Dim def_cancelable As BackgroundWorker = Nothing
        def_cancelable = TryCast(sender, BackgroundWorker)
        Dim canceler = Function() def_cancelable IsNot Nothing AndAlso def_cancelable.CancellationPending

        Dim procedures = New List(Of Procedure)
        Try
            ' Merge order sets priority: datamart is taken whole, then Efir and then Bankrotech
            ' items are added only when their keys are not already present. For example, a debtor
            ' INN present in both datamart and Efir keeps the datamart copy.
            If filter.LoadFromDatamart AndAlso Not m_dataLoadedFromDatamart Is Nothing Then
                procedures.AddRange(m_dataLoadedFromDatamart)
            End If
            If filter.LoadFromEfir AndAlso Not m_dataLoadedFromEfir Is Nothing Then
                Dim accumulatedProcedures As List(Of Procedure) = PrepareProcedures(procedures, m_dataLoadedFromEfir)
                procedures.AddRange(accumulatedProcedures)
            End If

            If filter.LoadFromBankrotech AndAlso Not m_dataLoadedFromBankrotech Is Nothing Then
                Dim accumulatedProcedures As List(Of Procedure) = Nothing
                ' The IsActive flag only narrows the Bankrotech and database lists; datamart and
                ' Efir items are merged whether active or not.
                If filter.IsActive Then
                    accumulatedProcedures = (From item In m_dataLoadedFromBankrotech
                                                Where item.IsActive).ToList()
                Else
                    accumulatedProcedures = m_dataLoadedFromBankrotech
                End If
                accumulatedProcedures = PrepareProcedures(procedures, accumulatedProcedures)
                procedures.AddRange(accumulatedProcedures)

                ' In enterprise mode an INN or case number also triggers live Bankrotech lookups
                ' across all managers on this worker thread. This only happens when Bankrotech
                ' data is requested and already loaded, and the results are deduplicated like the
                ' cached items.
                If Common.g_IsEnterprise Then
                    If Not String.IsNullOrEmpty(filter.Inn) Then
                        Dim innProcedures = m_bankrotechProcedureLoader.GetProceduresByDebtorInn(filter.Inn, m_tblManager)
                        innProcedures = PrepareProcedures(procedures, innProcedures)
                        procedures.AddRange(innProcedures)
                    End If
                    If Not String.IsNullOrEmpty(filter.CaseNumber) Then
                        Dim caseProcedure = m_bankrotechProcedureLoader.GetProcedureByCaseNumber(filter.CaseNumber, m_tblManager)
                        Dim caseProcedures = New List(Of Procedure)
                        If caseProcedure IsNot Nothing Then
                            caseProcedures.Add(caseProcedure)
                        End If
                        caseProcedures = PrepareProcedures(procedures, caseProcedures)
                        procedures.AddRange(caseProcedures)
                    End If
                End If
            End If

            ' Database procedures are added last and without deduplication. External lists were
            ' already stripped of database keys when loaded, so database items always show.
            If filter.InGartaro Then
                Dim accumulatedProcedures As List(Of Procedure)
                If filter.IsActive Then
                    accumulatedProcedures = (From item In m_data
                                                Where item.IsActive).ToList
                Else
                    accumulatedProcedures = m_data
                End If
                procedures.AddRange(accumulatedProcedures)
            End If

            ' An item is kept when its case number contains the filter's case number, or its INN
            ' contains the filter's INN; matching is substring and case-sensitive. For example, an
            ' Inn filter of 7701 keeps 770123456789.
            If Not String.IsNullOrEmpty(filter.Inn) OrElse Not String.IsNullOrEmpty(filter.CaseNumber) Then
                procedures = procedures.Where(
                Function(item)
                    If Not String.IsNullOrEmpty(filter.CaseNumber) AndAlso item.CaseNumber IsNot Nothing AndAlso item.CaseNumber.Contains(filter.CaseNumber) Then
                        Return True
                    ElseIf Not String.IsNullOrEmpty(filter.Inn) AndAlso item.Inn IsNot Nothing AndAlso item.Inn.Contains(filter.Inn) Then
                        Return True
                    End If
                    Return False
                End Function).ToList()
            End If

            ' Упорядочим по алфавиту
            procedures = (From item In procedures
                          Order By item.ManagerName, item.InGartaro, item.IsActive Descending, item.RegistrationDate Descending, item.DebtorName).ToList()

            ' The list was ordered by manager name, then items outside the database first, then
            ' active items first, newest registrations first and debtor name. An empty list still
            ' serializes to a non-empty JSON array, so it reaches success, not fail.
            e.Result = New BwArgs(args.CallbackId, JsonConvert.SerializeObject(procedures))

        Catch ex As Exception
            ' Any failure while merging or querying becomes an empty Data string and therefore a
            ' fail callback.
            log.Error("Произошла ошибка при загрузке списка процедур", ex)
            e.Result = New BwArgs(args.CallbackId, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Обработчик завершения асинхронной задачи
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_bwGetProcedures_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' A non-empty Data is a JSON list and goes to success; an empty one goes to fail, with
        ' that empty string as its payload.
        Dim result As BwArgs = CType(e.Result, BwArgs)

        If Not String.IsNullOrEmpty(result.Data) Then
            WebBrowser.InvokeScript("window.externalObj.success", result.CallbackId, result.Data)
        Else
            WebBrowser.InvokeScript("window.externalObj.fail", result.CallbackId, result.Data)
        End If

        SyncLock syncBw
            ' Takes the newest pending request and clears the older ones, then restarts the worker
            ' under the same lock GetProceduresAsync uses.
            If m_asyncGetProceduresArguments.Count > 0 Then
                Dim lastArguments As BwArgs = m_asyncGetProceduresArguments.Pop()
                m_asyncGetProceduresArguments.Clear()

                m_bwGetProcedures.RunWorkerAsync(lastArguments)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reuses the existing list when present, so calling it again replaces the contents instead of
    ''' appending. InitControls calls it once.
    ''' </summary>
    Private Sub LoadProceduresFromDatabase()
        If m_data Is Nothing Then
            m_data = New List(Of Procedure)
        Else
            m_data.Clear()
        End If

        For Each manager In m_tblManager.Manager
            Dim loadedProcedure As List(Of Procedure) = m_databaseProceduresLoader.GetProcedures(manager)
            m_data.AddRange(loadedProcedure)
        Next
        If Settings.Instance.IsUseFakeDataForDemonstrate Then
            PrepareFakeNameAndInn(m_data)
        End If
    End Sub

#Region "Prepare to unique procedures"

    ''' <summary>
    ''' Подготовина списка процедур для отправки в браузер.
    ''' Процедура контролирует уникальность процедуры.
    ''' </summary>
    ''' <param name="loadedProcedureList">Уже подготовленный список процедур на проверку вхождения</param>
    ''' <param name="newLoadedProceduresData">Новый список процедур, который требует обработки и уникальности</param>
    Private Function PrepareProcedures(ByVal loadedProcedureList As List(Of Procedure),
                                       ByVal newLoadedProceduresData As List(Of Procedure)) As List(Of Procedure)
        ' Passes run in the order INN, OGRN, SNILS, each filtering the survivors of the previous
        ' pass against the same existing list. An item is dropped if any non-empty key matches,
        ' and an item with all three keys empty always survives.
        Dim headSet = UnionByInn(loadedProcedureList, newLoadedProceduresData)
        headSet = UnionByOgrn(loadedProcedureList, headSet)
        headSet = UnionBySnils(loadedProcedureList, headSet)

        Return headSet
    End Function

    ''' <summary>
    ''' The three wrappers differ only in which identifier is the key.
    ''' </summary>
    Private Function UnionByInn(loadedProcedureList As List(Of Procedure),
                                newLoadedProceduresData As List(Of Procedure)) As List(Of Procedure)
        Return UnionBy(loadedProcedureList, newLoadedProceduresData, Function(arg) arg.Inn)
    End Function

    Private Function UnionByOgrn(loadedProcedureList As List(Of Procedure),
                                 newLoadedProceduresData As List(Of Procedure)) As List(Of Procedure)
        Return UnionBy(loadedProcedureList, newLoadedProceduresData, Function(arg) arg.Ogrn)
    End Function

    Private Function UnionBySnils(loadedProcedureList As List(Of Procedure),
                                  newLoadedProceduresData As List(Of Procedure)) As List(Of Procedure)
        Return UnionBy(loadedProcedureList, newLoadedProceduresData, Function(arg) arg.Snils)
    End Function

    ''' <summary>
    ''' Обработает список <paramref name="newLoadedProceduresData"/> контролируя элементы которые отсутствуют 
    ''' в текущем списке <paramref name="loadedProcedureList"/> основываясь на ключе выборке
    ''' принимая в качестве ключа результат применения <paramref name="selector"/> к обрабатываемым данным.
    ''' </summary>
    Private Function UnionBy(loadedProcedureList As List(Of Procedure),
                             newLoadedProceduresData As List(Of Procedure),
                             selector As Func(Of Procedure, String)) As List(Of Procedure)
        ' Grouping before ToDictionary prevents a duplicate-key exception when several existing
        ' items share a key. Only ContainsKey is used later, so which item in a group is kept does
        ' not change the result.
        Dim existingMap As Dictionary(Of String, Procedure) = Nothing
        existingMap = loadedProcedureList _
            .Where(Function(arg) Not String.IsNullOrEmpty(selector(arg))) _
            .GroupBy(Function(arg) selector(arg), Function(arg) arg) _
            .Select(Function(arg) arg.OrderByDescending(Function(element) element.IsActive)) _
            .Select(Function(arg) arg.First()) _
            .ToDictionary(Function(arg) selector(arg), Function(arg) arg)

        Dim newData = New List(Of Procedure)()
        For Each item In newLoadedProceduresData

            Dim key As String = selector(item)
            ' Keys are compared exactly with the dictionary's default comparer. Duplicates within
            ' the new list are not checked against each other.
            If Not String.IsNullOrEmpty(key) Then
                If Not existingMap.ContainsKey(key) Then
                    newData.Add(item)
                End If
            Else ' ключ отсутствует в загружаемых данных 
                newData.Add(item)
            End If
        Next
        Return newData
    End Function

#End Region

    ''' <summary>
    ''' Each call creates its own worker and overwrites the field. The callback id is returned
    ''' before the work starts.
    ''' </summary>
    Public Function SelectAsyncNewProcedure(param As String) As String Implements IExternalSelectNewProcedure.SelectAsyncNewProcedure
        m_selectNewProcedureBW = New BackgroundWorker()
        m_selectNewProcedureBW.WorkerSupportsCancellation = True

        Dim callbackId = Guid.NewGuid()
        AddHandler m_selectNewProcedureBW.DoWork, AddressOf m_SelectNewProcedureBW_DoWork
        AddHandler m_selectNewProcedureBW.RunWorkerCompleted, AddressOf m_SelectNewProcedureBW_RunWorkerCompleted
        m_selectNewProcedureBW.RunWorkerAsync(New BwArgs(callbackId, param))
        Return callbackId.ToString()
    End Function

    ''' <summary>
    ''' The param is the chosen procedure as JSON. The result is TrueString or FalseString, carried
    ''' back with the callback id.
    ''' </summary>
    Public Sub m_SelectNewProcedureBW_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim args As BwArgs = CType(e.Argument, BwArgs)
        Dim procedureJs = args.Data


        Try
            Dim procedure = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Procedure)(procedureJs)
            Dim info = New CourtProcedureInfo()

            ' The manager is matched by INN first, then by short name; when neither matches, the
            ' first manager row is used.
            Dim currentCompany = GetCurrentCompany(procedure)
            If currentCompany Is Nothing Then
                currentCompany = m_tblManager.Manager(0)
            End If

            If Not currentCompany Is Nothing Then
                info.ManagerId = currentCompany.manager_id

                ' The licence limit is checked before any remote lookups. Exceeding it warns the
                ' user and reports False, and the form stays open.
                If (Not IsCheckLicenzeLimit(info.ManagerId)) Then
                    Alert.Warning(Me, LicenceLimitWarning)
                    e.Result = New BwArgs(args.CallbackId, Boolean.FalseString)
                    Return
                End If
            End If

            info.Debtor = New CourtDebtorInfo()

            ' Enrichment runs datamart, then Efir, then Bankrotech, each in its own swallowing try
            ' so a failing source only leaves fields unset. The first source that supplies an
            ' address wins. Bankrotech, when enabled and reachable, overwrites CourtName even with
            ' an empty value and is the only source of JudgeName.
            If Settings.Instance.ARegisterFromDatamart Then
                ' Первое - пробуем получить из датамарта
                Try
                    Dim detailProcedure = m_datamartProcedureLoader.GetDetailProcedureInfo(procedure, currentCompany)

                    If Not String.IsNullOrEmpty(detailProcedure.DebtorAddress) Then
                        info.Debtor.Address = ParseProcedureAddress(detailProcedure.DebtorAddress)
                    End If

                    If Not String.IsNullOrEmpty(detailProcedure.CourtName) Then
                        info.CourtName = detailProcedure.CourtName
                    End If
                Catch
                End Try
            End If

            If Settings.Instance.ARegisterFromEfir Then
                ' Второе - не хватает - пробуем с efir
                Try
                    Dim registrationNumber = String.Empty
                    ' A null registration number on the manager row is sent to the Efir loader as
                    ' an empty string.
                    If Not currentCompany.Isefir_regnumNull() Then
                        registrationNumber = currentCompany.efir_regnum
                    End If
                    Dim detailEfirProcedure = m_efirProcedureLoader.GetDetailProcedureInfo(procedure, registrationNumber)
                    If info.Debtor.Address Is Nothing AndAlso Not String.IsNullOrEmpty(detailEfirProcedure.DebtorAddress) Then
                        info.Debtor.Address = ParseProcedureAddress(detailEfirProcedure.DebtorAddress)
                    End If
                Catch
                End Try
            End If
            If Settings.Instance.ARegisterFromBankrotech Then
                ' Третье - не хватает - пробуем получить все возможное у lawfact
                Try
                    Dim detailBankrotechProcedure = m_bankrotechProcedureLoader.GetDetailProcedureInfo(procedure)
                    If info.Debtor.Address Is Nothing AndAlso Not String.IsNullOrEmpty(detailBankrotechProcedure.DebtorAddress) Then
                        info.Debtor.Address = ParseProcedureAddress(detailBankrotechProcedure.DebtorAddress)
                    End If
                    info.JudgeName = detailBankrotechProcedure.JudgeName
                    info.CourtName = detailBankrotechProcedure.CourtName
                Catch
                End Try
            End If

            info.OrderNumber = procedure.CaseNumber
            ' A matched court contact supplies CourtID; without a court name or a match, CourtID
            ' keeps its default.
            If Not String.IsNullOrEmpty(info.CourtName) Then
                Dim contact = MatchCourt(info.CourtName)
                If Not contact Is Nothing Then
                    info.CourtID = contact.contact_id
                End If

            End If

            ' A type given by the procedure wins. Otherwise INN length decides: the 12-digit form
            ' used for individuals gives physical, and anything else, including no INN, gives
            ' bankruptcy_determination. For example, a 10-digit INN gives
            ' bankruptcy_determination.
            If procedure.ProcedureTypeId.HasValue Then
                info.ProcedureType = procedure.ProcedureTypeId.Value
            End If

            If info.ProcedureType = Guid.Empty Then
                If Not String.IsNullOrEmpty(procedure.Inn) Then
                    If procedure.Inn.Length = 12 Then
                        info.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.physical)
                    Else
                        info.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.bankruptcy_determination)
                    End If
                Else
                    info.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.bankruptcy_determination)
                End If
            End If
            ' Today's date as a short date string in the current culture.
            info.OrderDate = DateTime.Now.ToShortDateString
            info.NextSessionDate = Nothing
            info.NextSessionTimeHours = Nothing
            info.NextSessionTimeMinutes = Nothing
            info.FinishDate = Nothing
            info.FileName = Nothing
            info.FullFileName = Nothing
            info.CourtDocumentType = 4
            info.ProjectGroupId = 1

            ' An empty Id marks the debtor as new. Full and short names both take the listed
            ' debtor name, and the remaining person and leader fields are cleared explicitly.
            info.Debtor.Id = Guid.Empty
            info.Debtor.FullName = procedure.DebtorName
            info.Debtor.ShortName = procedure.DebtorName
            info.Debtor.Inn = procedure.Inn
            info.Debtor.Ogrn = procedure.Ogrn
            ' Guarantees a non-null address even when no source supplied one.
            If info.Debtor.Address Is Nothing Then
                info.Debtor.Address = New GALRIRIX.GARTARO.Domain.Address.Address()
            End If
            info.Debtor.LeaderLastName = Nothing
            info.Debtor.LeaderFirstName = Nothing
            info.Debtor.LeaderMiddleName = Nothing
            info.Debtor.LeaderFullName = Nothing
            info.Debtor.LeaderType = Nothing
            info.Debtor.LastName = Nothing
            info.Debtor.FirstName = Nothing
            info.Debtor.MiddleName = Nothing
            info.Debtor.Snils = Nothing
            info.DateResolution = Nothing
            ' The default cost depends on the type just decided, so this call must stay after the
            ' type is inferred.
            info.Cost = GetDefaultCost(info.ProcedureType)
            SelectedProcedureInfo = info

            ' If a debtor with this manager, short name and INN already has at least one
            ' procedure, the selection is refused with a warning and False.
            Dim dt = CheckDeptor(SelectedProcedureInfo.ManagerId, SelectedProcedureInfo.Debtor.ShortName, SelectedProcedureInfo.Debtor.Inn)
            If Not dt Is Nothing Then
                Dim man_dt = BO.ManagerProcedureBO.GetByDeptorId(dt.deptor_id, True)
                If man_dt.ManagerProcedure.Count > 0 Then
                    Alert.Warning(Me, "Такая процедура уже существует!")
                    e.Result = New BwArgs(args.CallbackId, Boolean.FalseString)
                    Return
                End If
            End If
            ' The completion handler compares Data with TrueString to decide between success and
            ' fail.
            e.Result = New BwArgs(args.CallbackId, Boolean.TrueString)
        Catch ex As Exception
            ' Any unexpected error is logged, a generic message suggests the old form, and False
            ' is reported.
            log.Error("Произошла ошибка при подготовке данных выбранной процедуры", ex)

            Dim errorTextBuilder = New System.Text.StringBuilder()


            errorTextBuilder.AppendLine("Произошла ошибка при подготовке данных выбранной процедуры")
            errorTextBuilder.AppendLine()
            errorTextBuilder.Append("Попробуйте зарегистрировать эту процедуру позже, либо зарегистрируйте ее вручную, нажав кнопку ""Перейти к старой форме""")
            Alert.Warning(Me, errorTextBuilder.ToString())
            e.Result = New BwArgs(args.CallbackId, Boolean.FalseString)
        End Try

    End Sub

    ''' <summary>
    ''' Detaches and disposes the finished worker first, so each selection's worker is released
    ''' exactly once.
    ''' </summary>
    Public Sub m_SelectNewProcedureBW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' Just free resources
        Dim def_cancelable As BackgroundWorker = Nothing
        def_cancelable = TryCast(sender, BackgroundWorker)
        If def_cancelable IsNot Nothing Then
            RemoveHandler def_cancelable.DoWork, AddressOf m_SelectNewProcedureBW_DoWork
            RemoveHandler def_cancelable.RunWorkerCompleted, AddressOf m_SelectNewProcedureBW_RunWorkerCompleted
            def_cancelable.Dispose()
            def_cancelable = Nothing
        End If

        ' Then manager return
        If Not e.Cancelled Then
            Dim result = DirectCast(e.Result, BwArgs)
            If WebBrowser.IsHandleCreated Then
                If result.Data = Boolean.TrueString Then
                    WebBrowser.InvokeScript("window.externalObj.success", result.CallbackId, result.Data)
                    OkCloseForm()
                Else
                    WebBrowser.InvokeScript("window.externalObj.fail", result.CallbackId, result.Data)
                End If
            End If

        End If
    End Sub

#Region "Util"

    ''' <summary>
    ''' Rows with a null INN are skipped when matching the procedure's manager INN. The fallback
    ''' compares StringUtils.ShortName of each row's names, with null parts as empty strings, with
    ''' the procedure's manager name; Nothing when neither matches.
    ''' </summary>
    Private Function GetCurrentCompany(procedure As Procedure) As ManagerDS.ManagerRow
        Dim managers = m_tblManager.Manager.Where(Function(controlledPc) Not controlledPc.IsinnNull()).FirstOrDefault(Function(controlledPc) controlledPc.inn = procedure.ManagerInn)
        If Not managers Is Nothing Then
            Return managers
        End If

        For Each manager In m_tblManager.Manager
            Dim lastName As String = String.Empty
            Dim firstName As String = String.Empty
            Dim middleName As String = String.Empty
            If Not manager.IslastnameNull Then lastName = manager.lastname
            If Not manager.IsfirstnameNull Then firstName = manager.firstname
            If Not manager.IsmiddlenameNull Then middleName = manager.middlename
            Dim newManagerName = StringUtils.ShortName(firstName, middleName, lastName)
            If newManagerName = procedure.ManagerName Then
                Return manager
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The cost is chosen by type and returned as a string: 45000 for external_manage, 25000 for
    ''' physical or physical_restructuring, and 30000 for every other type.
    ''' </summary>
    Private Function GetDefaultCost(procedureType As Guid) As String
        Dim cost As String
        If procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.external_manage) Then
            cost = "45000"
        ElseIf procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.physical) OrElse procedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.physical_restructuring) Then
            cost = "25000"
        Else
            cost = "30000"

        End If
        Return cost
    End Function

    ''' <summary>
    ''' Nothing yields an empty Address. Parsed parts are trimmed, and missing ones become empty
    ''' strings, as does an unknown region code. AddressString is the formatted form only when post
    ''' index, region, city and street are all found; otherwise it is the raw input, for example
    ''' when the post index is missing.
    ''' </summary>
    Friend Shared Function ParseProcedureAddress(str As String) As GALRIRIX.GARTARO.Domain.Address.Address
        If str Is Nothing Then
            Return New GALRIRIX.GARTARO.Domain.Address.Address()
        End If

        Dim postIndex = Parser.GetPostIndex(str)
        Dim region = Parser.GetRegion(str)
        Dim city = Parser.GetCity(str)
        Dim address = Parser.GetAddress(str)

        Dim debtorAddress = New GALRIRIX.GARTARO.Domain.Address.Address()
        debtorAddress.PostIndex = If(Not String.IsNullOrEmpty(postIndex), postIndex.Trim(), String.Empty)
        debtorAddress.Subject = If(Not String.IsNullOrEmpty(region), region.Trim(), String.Empty)
        debtorAddress.City = If(Not String.IsNullOrEmpty(city), city.Trim(), String.Empty)
        debtorAddress.Street = If(Not String.IsNullOrEmpty(address), address.Trim(), String.Empty)

        debtorAddress.RegionCode = RegionAddressHelper.CodeByRegion(debtorAddress.Subject, False)
        If debtorAddress.RegionCode Is Nothing Then debtorAddress.RegionCode = String.Empty

        If (Not String.IsNullOrEmpty(debtorAddress.PostIndex) AndAlso
            Not String.IsNullOrEmpty(debtorAddress.Subject) AndAlso
            Not String.IsNullOrEmpty(debtorAddress.City) AndAlso
            Not String.IsNullOrEmpty(debtorAddress.Street)) Then
            debtorAddress.AddressString = debtorAddress.ToReadblestring()
        Else
            debtorAddress.AddressString = str
        End If
        Return debtorAddress
    End Function

    ''' <summary>
    ''' Exact lookup among court contacts first. If that fails and the name contains the
    ''' abbreviation АС, every occurrence is replaced with Арбитражный суд and the lookup is
    ''' retried, so АС X becomes Арбитражный суд X. Returns the first match or Nothing.
    ''' </summary>
    Private Function MatchCourt(ByVal courtName As String) As ContactDS.ContactRow

        Dim courtType = DBCommon.ContactType.court
        Dim courts = ContactBO.GetContactByNameByType(courtName, courtType)
        If Not courts Is Nothing Then
            If courts.Contact.Count > 0 Then
                Return courts.Contact(0)
            End If
        End If

        If courtName.Contains("АС") Then
            courts = ContactBO.GetContactByNameByType(courtName.Replace("АС", "Арбитражный суд"), courtType)
            If Not courts Is Nothing Then
                If courts.Contact.Count > 0 Then
                    Return courts.Contact(0)
                End If
            End If
        End If

        Return Nothing
    End Function
#End Region


#End Region

#Region "Faked data proxing"

    ''' <summary>
    ''' Подмена персональной информации в тестовых сценариях. Подменяются: ИНН и ФИО
    ''' </summary>
    Private Sub PrepareFakeNameAndInn(procedures As List(Of Procedure))
        ' One Random per call. The real DebtorName and Inn stay untouched; only the Fake
        ' properties are filled.
        Dim rnd = New Random()
        For Each procedure In procedures
            procedure.FakeInn = CreateFakeInn(rnd)
            procedure.FakeDebtorName = CreateFakeName(procedure.DebtorName)
        Next
    End Sub

    ''' <summary>
    ''' Splits on single spaces and strips double quotes. Words longer than 3 characters become
    ''' their first two characters plus five asterisks, and shorter words are kept. For example,
    ''' Ромашка becomes Ро*****, while ООО stays as is.
    ''' </summary>
    Private Function CreateFakeName(original As String) As String

        Dim parts = original.Split(New Char() {" "c})
        Dim resultBuilder = New System.Text.StringBuilder()
        For t = 0 To parts.Length - 1
            Dim part As String = parts(t).Replace("""", "")
            If part.Length > 3 Then
                resultBuilder.Append(part.Substring(0, 2))
                resultBuilder.Append("*"c, 5)
            Else
                resultBuilder.Append(part)
            End If

            If t < parts.Length - 1 Then
                resultBuilder.Append(" ")
            End If
        Next
        Return resultBuilder.ToString()
    End Function

    ''' <summary>
    ''' Always 12 independent random digits, leading zeros possible, whatever the real INN's length;
    ''' no control digits are computed.
    ''' </summary>
    Private Function CreateFakeInn(rnd As Random) As String
        Dim inn = New System.Text.StringBuilder()
        For i = 0 To 11
            inn.Append(rnd.Next(0, 10))
        Next
        Return inn.ToString()
    End Function
#End Region

#Region "Datamart consents"

    ''' <summary>
    ''' Delegates to the application controller by command name.
    ''' </summary>
    Public Sub OpenDatamartConsentsUrl()
        GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand("OpenDatamartConsents")
    End Sub

#End Region

    ''' <summary>
    ''' Although named FormClosed, it handles FormClosing. The browser is disposed first, so loads
    ''' aborted below skip their callbacks on the handle check; then the workers are released, the
    ''' running loads aborted and every cached list dropped.
    ''' </summary>
    Private Sub WebBrowserFormBase_FormClosed(sender As Object, e As EventArgs) Handles MyBase.FormClosing

        ' освободим WebBrowser, если он еще жив
        If WebBrowser IsNot Nothing Then
            RemoveHandler WebBrowser.PreviewKeyDown, AddressOf WebBrowserPreviewKeyDown
            WebBrowser.Dispose()
        End If

        ' CancelAsync only requests cancellation, and the worker keeps running until its DoWork
        ' returns.
        If Not m_selectNewProcedureBW Is Nothing Then
            If m_selectNewProcedureBW.IsBusy = True Then
                m_selectNewProcedureBW.CancelAsync()
            End If
        End If

        ' The list worker is disposed here, after which m_bwGetProcedures is Nothing.
        DisposeBackgroundWorker()

        CancelBankrotechLoad()
        m_dataLoadedFromBankrotech = Nothing

        CancelDatamartLoad()
        m_dataLoadedFromDatamart = Nothing

        CancelEfirLoad()
        m_dataLoadedFromEfir = Nothing

        m_data = Nothing
    End Sub

End Class
End Namespace
