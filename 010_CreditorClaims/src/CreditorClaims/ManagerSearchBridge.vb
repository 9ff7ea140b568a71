' Connects the manager search and registration form to online licensing, the trial-contract
' service and local manager storage. Interface methods take JSON or plain text and run network or
' database work off the UI thread, then return strings or Booleans. Long operations run either on
' a BackgroundWorker or through a delegate's BeginInvoke, and the calling method spins
' Application.DoEvents until the work ends, so the caller gets a synchronous answer while the form
' keeps repainting. Worker threads hand results back through instance fields and toggle the busy
' picture and progress label through Control.Invoke. The trial flow needs ContractStart first,
' because it stores the idTrial that the later contract calls send.
Imports GARTARO.ServerLicense.Models
Imports GARTARO.ServerLicense.Ralt
Imports Interop.Probili
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.WebForms

Namespace CreditorClaims
Public Class ManagerSearchBridge
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch

#Region "Variables"
    ''' <summary>
    ''' Shared log for every instance; several workers log failures here instead of rethrowing them
    ''' to the caller.
    ''' </summary>
    Private Shared logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerSearchForm2))

    ''' <summary>
    ''' Form this bridge serves. Every UI change below targets it: busy picture, progress label,
    ''' visibility, closing and dialog result. Workers marshal those changes to its thread through
    ''' Invoke.
    ''' </summary>
    Private safManagerSearchForm As ManagerSearchForm2
    ''' <summary>
    ''' Last model deserialized by a save path. CloseOnlineForm reads it to prefill the registration
    ''' wizard, so it stays Nothing until a save has parsed JSON.
    ''' </summary>
    Private managerSearchModel As GALRIRIX.GARTARO.WebForms.ManagerSearchForm.ManagerSearchModel
    ''' <summary>
    ''' Id of the manager just created. It must be set before SetSroInfo runs, because that method
    ''' loads the record by this id.
    ''' </summary>
    Private managerID As Guid

    ''' <summary>
    ''' Client for the trial-contract service used by the *Impl functions; one instance per bridge,
    ''' so the whole contract flow goes through the same object.
    ''' </summary>
    Private ReadOnly _raltClient As New GARTARO.ServerLicense.Ralt.RaltAPI()

    ''' <summary>
    ''' Trial id returned by a successful contract start. While it is empty, ContractStart starts a
    ''' new contract; once set, ContractStart resends the code instead, and ContractReg,
    ''' ContractRegEmail and ContractRegConfirm pass it to the service.
    ''' </summary>
    Private idTrial As String = Nothing
#End Region

#Region "Delegate"
    ''' <summary>
    ''' Parameterless delegate type, so the show/hide methods can be passed to Control.Invoke from
    ''' worker threads.
    ''' </summary>
    Public Delegate Sub UiAction()
    Public Delegate Sub SimpleAction()
    Public Delegate Sub CloseFormAction()

    ''' <summary>
    ''' Prebuilt delegates for the busy indicators. Workers pass them to Invoke so the Visible
    ''' changes run on the form's thread; code already on that thread invokes the delegate directly.
    ''' </summary>
    Dim PictureBoxOnDelegate As New UiAction(AddressOf ShowPictureBox)
    Dim PictureBoxOffDelegate As New UiAction(AddressOf HidePictureBox)
    Dim LabelProgressBarOnDelegate As New UiAction(AddressOf ShowProgressLabel)
    Dim LabelProgressBarOffDelegate As New UiAction(AddressOf HideProgressLabel)
    ''' <summary>
    ''' Despite its type name, this delegate runs ShowTrialLimitWarning. It is called synchronously
    ''' right after closeForm in the non-Enterprise save path.
    ''' </summary>
    Dim CloseFormDelegate As New CloseFormAction(AddressOf ShowTrialLimitWarning)
#End Region

#Region "Picturebox"
    ''' <summary>
    ''' The four toggles below set control properties directly, so they must run on the form's
    ''' thread; other code reaches them through the delegates above.
    ''' </summary>
    Public Sub ShowPictureBox()
        safManagerSearchForm.PictureBox1.Visible = True
    End Sub

    Public Sub HidePictureBox()
        safManagerSearchForm.PictureBox1.Visible = False
    End Sub

    Public Sub ShowProgressLabel()
        safManagerSearchForm.lblProgress.Visible = True
    End Sub

    Public Sub HideProgressLabel()
        safManagerSearchForm.lblProgress.Visible = False
    End Sub

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The form passed in becomes the target of all UI updates. Nothing else is set here, so trial,
    ''' manager and result state all start empty.
    ''' </summary>
    Public Sub New(ByVal sender As ManagerSearchForm2)
        safManagerSearchForm = sender
    End Sub
#End Region


#Region "Verify"
    ''' <summary>
    ''' Converts the access check result to text for the interface caller, e.g. True becomes "True".
    ''' </summary>
    Public Function VerifyConnection() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.VerifyConnection
        Return GALRIRIX.GARTARO.Common.Settings.VerifyingAccessLink("").ToString
    End Function
#End Region

#Region "Link"
    ''' <summary>
    ''' An empty url is ignored; any other value still goes through the scheme filter in StartLink.
    ''' </summary>
    Public Sub openPublicLink(url As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.openPublicLink
        If url <> String.Empty Then
            StartLink(url)
        End If
    End Sub

    ''' <summary>
    ''' Only absolute http, https and mailto URIs are handed to the shell. Anything else, such as a
    ''' bare host name without a scheme (which fails TryCreate as absolute) or a file URI, is only
    ''' logged as a warning.
    ''' </summary>
    Private Shared Sub StartLink(url As String)
        Dim parsed As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, parsed) AndAlso
            (parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps OrElse parsed.Scheme = Uri.UriSchemeMailto) Then
            ' Process.Start with a URI string opens it through the default handler registered for
            ' its scheme.
            Process.Start(parsed.AbsoluteUri)
        Else
            logger.WarnFormat("Ссылка не открыта: {0}", url)
        End If
    End Sub
#End Region

#Region "Save info for manager"

    ''' <summary>
    ''' Runs SaveManagerInBackground on a worker and pumps messages until it finishes. The call
    ''' therefore returns only after the save, alert or close has happened, while the form still
    ''' repaints.
    ''' </summary>
    Public Sub saveManagerInfo(json As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.saveManagerInfo
        Dim managerInfoWorker As New System.ComponentModel.BackgroundWorker
        AddHandler managerInfoWorker.DoWork, AddressOf SaveManagerInBackground
        If Not managerInfoWorker.IsBusy Then
            managerInfoWorker.RunWorkerAsync(json)
        End If
        ' IsBusy stays True until the DoWork handler returns. DoEvents lets the worker's Invoke
        ' calls execute on this thread; a blocking wait here would leave those calls waiting
        ' forever.
        While managerInfoWorker.IsBusy
            Application.DoEvents()
        End While
    End Sub


    ''' <summary>
    ''' Set once a manager and its login are created in this session. ShowTrialLimitWarning clears
    ''' it after showing the renewal form, so the warning appears once per creation.
    ''' </summary>
    Private safIsManagerCreated As Boolean = False
    ''' <summary>
    ''' License info returned by the name-based RegisterOnline call. Its Login is filled from the
    ''' created record and decides whether auto-login is set up.
    ''' </summary>
    Private safLicenseAPI As LicenseInfo

    ''' <summary>
    ''' Shows the key-renewal dialog only when all four hold: a manager was just created, license
    ''' info exists, the license has no trial start date, and more than one manager is stored. For
    ''' example, a second manager added on a non-trial license hides the search form and opens the
    ''' dialog owned by it.
    ''' </summary>
    Public Sub ShowTrialLimitWarning()
        If safIsManagerCreated And Not IsNothing(safLicenseAPI) Then
            If String.IsNullOrEmpty(LicenseService.License.trial_date_start) And ManagerBO.GetManagersCount() > 1 Then
                safManagerSearchForm.Visible = False
                Dim frmMess As New KeyRenewalForm(safLicenseAPI)
                frmMess.ShowDialog(safManagerSearchForm)
                safIsManagerCreated = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so every UI change goes through Invoke. The Enterprise edition
    ''' saves locally via SaveEnterprise. Other editions register online first, then either download
    ''' the licensee database (trial manager) or create a local record, and finally set auto-login
    ''' and close the form.
    ''' </summary>
    Public Sub SaveManagerInBackground(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        ' The worker argument is the JSON string passed in by saveManagerInfo.
        Dim data As String = (e.Argument).ToString
        If GartaroState.ProductEdition = "Enterprise" Then

            SaveEnterprise(data)

            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        Else
            Try
                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
                Me.managerSearchModel = serializer.Deserialize(Of ManagerSearchForm.ManagerSearchModel)(data)
                NormalizeManager(Me.managerSearchModel)

                ' When the JSON has no full name, it is built as "last first middle". For example,
                ' last "L", first "F" and an empty middle name give "L F " with a trailing space,
                ' which the later Trim removes.
                If Me.managerSearchModel.fio Is Nothing Or Me.managerSearchModel.fio = String.Empty Then
                    Me.managerSearchModel.fio = Me.managerSearchModel.lastName.Trim() + " " + Me.managerSearchModel.firstName.Trim() + " " + Me.managerSearchModel.middleName.Trim()
                End If

                ' Collapses double spaces, e.g. "L  F" becomes "L F"; a single pass turns each
                ' pair into one space.
                Me.managerSearchModel.fio = Me.managerSearchModel.fio.Replace("  ", " ")

                ' A manager with the same trimmed name triple already stored stops the save.
                ' DialogResult None keeps the form open, and Finally still hides the busy picture.
                If ManagerBO.CheckName(Me.managerSearchModel.firstName.Trim(), Me.managerSearchModel.middleName.Trim(), Me.managerSearchModel.lastName.Trim()) Then
                    Alert.Warning(safManagerSearchForm, "Управляющий с таким именем уже существует.")
                    safManagerSearchForm.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If

                ' Online manager descriptor: registry number, full name, an empty procedure list
                ' and the add source.
                Dim manExt As New GARTARO.ServerLicense.Models.managers(Me.managerSearchModel.efrsb_numb.Trim,
                                  Me.managerSearchModel.fio.Trim, New List(Of GARTARO.ServerLicense.Models.procedure)(), source_manager.add)

                ' Registers the account online with email and phone. The response decides success,
                ' and its error text feeds the alert when no license comes back.
                Dim lr As GARTARO.ServerLicense.Models.license_response = LicenseChecker.RegisterOnline(manExt, Me.managerSearchModel.email, Me.managerSearchModel.phone, "FormManagerSearch")

                ' Success needs both a response and an unpacked license. The license is then made
                ' current before any later step reads LicenseService.License.
                If Not lr Is Nothing And Not lr.license_unpacked Is Nothing Then

                    LicenseService.IsActivated = True
                    LicenseService.License = lr.license_unpacked

                    LicenseChecker.RegisterManagerOnline(manExt)

                    ' A second, name-based registration call yields the license info kept in
                    ' safLicenseAPI, which is used for the login and the renewal warning.
                    safLicenseAPI = LicenseChecker.RegisterOnline(Me.managerSearchModel.lastName.Trim, Me.managerSearchModel.middleName.Trim, Me.managerSearchModel.firstName.Trim, Me.managerSearchModel.efrsb_numb.Trim)


                    ' Trial managers get their data by downloading the licensee database, with
                    ' progress shown in lblProgress. A download failure is only logged, so
                    ' registration continues to the login step.
                    If lr.license_unpacked.trial_manager Then
                        Try
                            safManagerSearchForm.Invoke(LabelProgressBarOnDelegate)

                            ' The label is passed so the download can report progress on it.
                            LicenseChecker.DownloadDatabaseByLicensee(safManagerSearchForm.lblProgress)
                        Catch ex As Exception
                            logger.ErrorFormat("Ошибка получении базы данных: {0}", ex.Message)
                        Finally
                            ' Finally hides the label even when the download throws.
                            If safManagerSearchForm.InvokeRequired Then
                                safManagerSearchForm.Invoke(LabelProgressBarOffDelegate)
                            Else
                                LabelProgressBarOffDelegate.Invoke()
                            End If
                        End Try

                    Else
                        ' Non-trial managers get a local record. The last flag is True when the
                        ' online license reports at least one debtor; a count of 0 passes False.
                        Dim resultData As GARTARO.ServerLicense.Models.create_manager_record = ManagerBO.CreateManagerRecord(
                                Me.managerSearchModel.firstName.Trim(), Me.managerSearchModel.middleName.Trim(), Me.managerSearchModel.lastName.Trim(), Me.managerSearchModel.efrsb_numb.Trim(), LicenseService.DeptorCountFromLicenseOnline > 0)

                        ' An empty login leaves safLicenseAPI.Login as the name-based registration
                        ' returned it.
                        If resultData.login <> String.Empty Then
                            safLicenseAPI.Login = resultData.login
                        End If

                        ' A manager id means a record exists, so the id is stored and used at once
                        ' by SetSroInfo to fill in the INN and SRO data.
                        If resultData.manager_id <> String.Empty Then
                            managerID = New Guid(resultData.manager_id)

                            Me.SetSroInfo(Me.managerSearchModel)

                        End If
                    End If

                    ' Auto-login is written only when the license has a trial start date or
                    ' exactly one manager is stored. It saves the flag, the last login and the
                    ' hash of the default user password.
                    If safLicenseAPI.Login <> String.Empty Then
                        safIsManagerCreated = True
                        If LicenseService.License.trial_date_start IsNot Nothing Or ManagerBO.GetAll.Manager.Count = 1 Then
                            Settings.Instance.AIsAutoLogin = True
                            Settings.Instance.ALastLogin = safLicenseAPI.Login
                            Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
                        End If

                    End If

                    ' closeForm runs first and the renewal check second; the check may hide the
                    ' form and resets safIsManagerCreated.
                    closeForm()

                    CloseFormDelegate.Invoke()

                Else
                    ' No license came back, so the server's error text picks the alert wording in
                    ' AlertProblemWithRegistrationStep.
                    AlertProblemWithRegistrationStep(lr.error)
                End If

            Catch ex As Exception
                ' Any exception, including a failed deserialization, shows the generic
                ' registration alert and is logged with its message only.
                AlertProblemWithRegistrationStep()
                logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
            Finally
                ' Finally hides the busy picture on every exit, including the duplicate-name Exit
                ' Sub.
                If safManagerSearchForm.InvokeRequired Then
                    safManagerSearchForm.Invoke(PictureBoxOffDelegate)
                Else
                    PictureBoxOffDelegate.Invoke()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Passes each of the three name parts to the common control-character helper; fio is not
    ''' passed.
    ''' </summary>
    Private Sub NormalizeManager(searchManagerModel As ManagerSearchForm.ManagerSearchModel)
        GALRIRIX.GARTARO.Common.StringUtils.ClearControlCharInString(searchManagerModel.lastName)
        GALRIRIX.GARTARO.Common.StringUtils.ClearControlCharInString(searchManagerModel.firstName)
        GALRIRIX.GARTARO.Common.StringUtils.ClearControlCharInString(searchManagerModel.middleName)
    End Sub

    ''' <summary>
    ''' With the old registration method flag set, errors close this form and hand off to the
    ''' registration wizard instead of alerting. Otherwise the wording depends on the server error:
    ''' text containing the already-issued-trial phrase gets the repeated-trial message, anything
    ''' else the generic one. Both end with support contacts built from
    ''' Settings.Instance.SupportEmail.
    ''' </summary>
    Private Sub AlertProblemWithRegistrationStep(Optional errorMessage As String = "")
        If GARTARO.ServerLicense.SLFunctions.UseOldRegMethod Then
            CloseOnlineForm()
        Else
            Dim errorText As String
            ' An empty or Nothing message always takes the generic wording; AndAlso keeps Contains
            ' from being called on Nothing.
            If Not String.IsNullOrEmpty(errorMessage) AndAlso errorMessage.Contains("Для данного управляющего уже выдавался триал") Then
                errorText = "Вы уже регистрировали ознакомительную версию ПАУ." & Environment.NewLine & Environment.NewLine & "Обратитесь в техническую поддержку: " & Environment.NewLine & "Email: " & Settings.Instance.SupportEmail & Environment.NewLine & "Телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02" & Environment.NewLine & "Режим работы: пн.-пт. 07.00-19.00(мск)" & Environment.NewLine & vbTab & "             сб.-вс. 10.00-14.00(мск)"
            Else
                errorText = "Возникла ошибка на шаге регистрации." & Environment.NewLine & Environment.NewLine & "Обратитесь в техническую поддержку: " & Environment.NewLine & "Email: " & Settings.Instance.SupportEmail & Environment.NewLine & "Телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02" & Environment.NewLine & "Режим работы: пн.-пт. 07.00-19.00(мск)" & Environment.NewLine & vbTab & "             сб.-вс. 10.00-14.00(мск)"
            End If
            Alert.Warning(safManagerSearchForm, errorText)
        End If
    End Sub
#End Region

#Region "Proxy settings"

    ''' <summary>
    ''' Parses proxy settings and tests access through the proxy only when it is enabled and a login
    ''' or address is given. Settings are saved only if that test passes. Returns "True" when no
    ''' test runs; for example, useProxy False leaves the stored settings untouched.
    ''' </summary>
    Public Function saveProxySettings(json As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.saveProxySettings
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim proxySettings As ManagerSearchForm.ProxySettings = serializer.Deserialize(Of ManagerSearchForm.ProxySettings)(json)
        Dim verifyAccess As Boolean = True

        If proxySettings.useProxy And (proxySettings.login <> String.Empty Or proxySettings.address <> String.Empty) Then
            ' Trim on address, port, login and password requires all four to be present in the
            ' JSON.
            verifyAccess = GALRIRIX.GARTARO.Common.Settings.VerifyingAccessLink(proxySettings.useProxy, proxySettings.address.Trim(), proxySettings.port.Trim(), proxySettings.login.Trim(), proxySettings.password.Trim, "")
            If verifyAccess Then
                Settings.Instance.AUseProxy = True
                Settings.Instance.AProxyLogin = proxySettings.login.Trim()
                Settings.Instance.AProxyPassword = proxySettings.password.Trim()
                Settings.Instance.AProxyServer = proxySettings.address.Trim()
                ' The port text must be an integer string, since CInt converts it here, after the
                ' access test has already used it.
                Settings.Instance.AProxyPort = CInt(proxySettings.port.Trim())
            End If
        End If

        Return verifyAccess.ToString
    End Function
#End Region

#Region "Close"
    ''' <summary>
    ''' Sets DialogResult to OK after closing the form, unlike the confirmation and transfer paths,
    ''' which set Cancel.
    ''' </summary>
    Public Sub closeForm() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.closeForm
        safManagerSearchForm.Close()
        safManagerSearchForm.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Fallback for the old registration method. With a parsed model, it closes the form and opens
    ''' the registration wizard prefilled with last, middle and first name and the registry number;
    ''' without one, it only warns.
    ''' </summary>
    Private Sub CloseOnlineForm()
        If Not Me.managerSearchModel Is Nothing Then
            closeForm()
            Dim fm As New RegistrationWizard
            fm.M1(Me.managerSearchModel.lastName.Trim(), Me.managerSearchModel.middleName.Trim(), Me.managerSearchModel.firstName.Trim(), Me.managerSearchModel.efrsb_numb.Trim())
        Else
            Alert.Warning(safManagerSearchForm, "Ошибка на шаге регистрации, обратитесь в тех поддержку.")
        End If
    End Sub

#End Region

#Region "Save manager info"
    ''' <summary>
    ''' Enterprise save: builds a new manager row in a fresh dataset, rejects duplicate names, fills
    ''' fields only for superusers, creates the record, then adds SRO data and closes the form.
    ''' Exceptions are logged and skip closeForm, so the form stays open.
    ''' </summary>
    Private Sub SaveEnterprise(data As String)
        Try
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()

            managerSearchModel = serializer.Deserialize(Of ManagerSearchForm.ManagerSearchModel)(data)
            NormalizeManager(Me.managerSearchModel)

            Dim ds As New ManagerDS()
            ' The row is added before the name check, but the dataset only reaches
            ' CreateEnterprise after the check passes.
            Dim manager As ManagerDS.ManagerRow = ManagerBO.NewManagerRow(ds)
            ds.Manager.AddManagerRow(manager)

            If ManagerBO.CheckName(Me.managerSearchModel.firstName.Trim(), Me.managerSearchModel.middleName.Trim(), Me.managerSearchModel.lastName.Trim()) Then
                Alert.Warning(safManagerSearchForm, "Управляющий с таким именем уже существует.")
                safManagerSearchForm.DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Else
                ' Only superusers get names, registry number and a zero default_post_address
                ' written; for others, the row keeps whatever NewManagerRow gave it.
                If GartaroState.IsSuperuser Then
                    DBCommon.SetDbValue(manager, "lastname", Me.managerSearchModel.lastName.Trim(), DBCommon.DBTypeEnum.STRING)
                    DBCommon.SetDbValue(manager, "firstname", Me.managerSearchModel.firstName.Trim(), DBCommon.DBTypeEnum.STRING)
                    DBCommon.SetDbValue(manager, "middlename", Me.managerSearchModel.middleName.Trim(), DBCommon.DBTypeEnum.STRING)
                    DBCommon.SetDbValue(manager, "efir_regnum", Me.managerSearchModel.efrsb_numb.Trim(), DBCommon.DBTypeEnum.STRING)
                    DBCommon.SetDbValue(manager, "default_post_address", 0, DBCommon.DBTypeEnum.INTEGER)

                    ' ------ достаем пол для манагера
                    Dim morpher As Slepov.Russian.Morpher.Склонятель = New Slepov.Russian.Morpher.Склонятель
                    Dim man As Slepov.Russian.Morpher.IСклоняемое
                    ' Gender is inferred from the full name. The analyser's value is converted to
                    ' Boolean and negated, so 0 stores True and any nonzero value stores False; a
                    ' failed analysis stores False.
                    man = morpher.Проанализировать(Me.managerSearchModel.fio) ' Определяем пол человека
                    If Not man Is Nothing Then
                        DBCommon.SetDbValue(manager, "sex", Not CBool(man.РодЧисло), DBCommon.DBTypeEnum.BOOLEAN)
                    Else
                        DBCommon.SetDbValue(manager, "sex", False, DBCommon.DBTypeEnum.BOOLEAN)
                    End If
                    '-------------------------------------------
                End If

                ' CreateEnterprise returns the new id, which SetSroInfo needs right after.
                managerID = ManagerBO.CreateEnterprise(ds)

                SetSroInfo(Me.managerSearchModel)

                closeForm()
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Loads the just-created manager by managerID and takes its first row, so the id must point to
    ''' an existing record. INN is copied every time. SRO fields are filled only when an SRO
    ''' registration number was entered, preferring registry data matched by SRO INN and falling
    ''' back to the values typed in the form.
    ''' </summary>
    Private Sub SetSroInfo(managerSearchModel As ManagerSearchForm.ManagerSearchModel)

        Dim manDS As ManagerDS = ManagerBO.GetById(managerID)
        Dim man As ManagerDS.ManagerRow = manDS.Manager(0)
        man.inn = managerSearchModel.inn.Trim()

        If managerSearchModel.sroRegNum <> String.Empty Then

            ' base_url is shared by the client type, so it is set before the instance is created
            ' and used.
            efrsb.Client.base_url = Settings.Instance.BaseEfrsbUrl

            Dim efrsbClient As New efrsb.Client
            ' The current license id serves as the client's access token.
            efrsbClient.license_token = LicenseService.License.license_id

            Dim sroList As List(Of efrsb.СРО) = Nothing

            ' A failed list request is logged with the URL and leaves sroList as Nothing, which
            ' sends the code to the form-value fallback below.
            Try
                sroList = efrsbClient.Список_СРО_АУ()
            Catch ex As Exception
                logger.ErrorFormat("url - {0}/gartaro-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {1}", efrsb.Client.base_url, ex)
            End Try

            Dim sroFull As efrsb.СРО = Nothing
            If Not sroList Is Nothing Then
                ' The first SRO whose INN equals the entered sro_inn wins; no match also leads to
                ' the fallback.
                sroFull = sroList.FirstOrDefault(Function(sro) sro.ИНН = managerSearchModel.sro_inn)
            End If

            Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
            ' sro_adress holds a JSON object with index, subject, locality and address. It is
            ' mapped into an address model whose full text and JSON form are both stored.
            Dim sro_address As ManagerSearchForm.SroAdressModel = js.Deserialize(Of ManagerSearchForm.SroAdressModel)(managerSearchModel.sro_adress)

            Dim ad As New AddressModel

            ad.индекс = sro_address.index
            ad.субъект.text = sro_address.subject
            ad.город.text = sro_address.locality
            ad.улица.text = sro_address.address
            ad.полныйАдрес = StringUtils.GetFullAddress(ad.индекс, ad.субъект.text, ad.город.text, ad.улица.text)

            man.sro_address = ad.полныйАдрес
            man.sro_address_json = js.Serialize(ad)

            If Not sroFull Is Nothing Then
                man.shortsro = sroFull.Сокращённое_наименование
                man.memberof = sroFull.Наименование
                ' Registry number and registration date are joined as "<number> от <date>".
                man.member_no = sroFull.Регистрационный_номер + " от " + sroFull.Дата_регистрации
                man.sro_inn = sroFull.ИНН
                man.sro_ogrn = sroFull.ОГРН
            Else
                man.shortsro = managerSearchModel.sroName
                man.memberof = managerSearchModel.sro_title
                man.member_no = managerSearchModel.sroRegNum
                man.sro_inn = managerSearchModel.sro_inn
                man.sro_ogrn = managerSearchModel.sro_ogrn
            End If
        End If

        ' Update runs even when no SRO number was given, so the INN change is saved as well.
        ManagerBO.Update(manDS)
    End Sub

#End Region


#Region "SMS"

    ''' <summary>
    ''' Sends a confirmation code by phone or email through SendConfirmCodeWorker and returns the
    ''' text the worker left in m_SendCode.
    ''' </summary>
    Public Function sendConfirmCode(login As String, loginType As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.sendConfirmCode
        Dim confirmCode As New System.ComponentModel.BackgroundWorker
        AddHandler confirmCode.DoWork, AddressOf SendConfirmCodeWorker
        Dim args As New List(Of Object)
        args.Add(login)
        args.Add(loginType)
        confirmCode.RunWorkerAsync(args)
        While confirmCode.IsBusy
            Application.DoEvents()
        End While
        Return m_SendCode
    End Function


    ''' <summary>
    ''' Picks the channel from loginType: "phone" sends an SMS, "email" a letter, and any other
    ''' value stores an empty result. Exceptions are swallowed, so m_SendCode then keeps the value
    ''' from the previous call.
    ''' </summary>
    Public Sub SendConfirmCodeWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            Dim args As List(Of Object) = e.Argument
            Dim data As String = args(0).ToString()
            Dim loginType As String = args(1).ToString()

            Dim resultCode As String = String.Empty

            If loginType = "phone" Then
                resultCode = LicenseChecker.RegisterOnlineSendSMS(data.Trim())
            ElseIf loginType = "email" Then
                resultCode = LicenseChecker.RegisterOnlineSendLetter(data.Trim())
            End If
            m_SendCode = resultCode
        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Result fields written by the workers and read by the public methods after their wait loops
    ''' end; they persist between calls.
    ''' </summary>
    Private m_ConfirmResult As String = String.Empty
    Private m_SendCode As String = String.Empty
    Private m_sendConfirmCodeTrial As String = String.Empty

    ''' <summary>
    ''' After the worker verifies the code, a "True" result hides the form, closes it with Cancel,
    ''' refreshes license data and opens the congratulation form. The same text is returned either
    ''' way.
    ''' </summary>
    Public Function verifyConfirmCode(login As String, code As String, loginType As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.verifyConfirmCode
        Dim testConfirmCode As New System.ComponentModel.BackgroundWorker
        AddHandler testConfirmCode.DoWork, AddressOf VerifyConfirmCodeWorker
        Dim args As New List(Of Object)
        args.Add(login)
        args.Add(code)
        args.Add(loginType)

        testConfirmCode.RunWorkerAsync(args)
        While testConfirmCode.IsBusy
            Application.DoEvents()
        End While

        ' m_ConfirmResult holds Boolean.ToString output, so success is compared against "True".
        If m_ConfirmResult = "True" Then

            safManagerSearchForm.Visible = False
            safManagerSearchForm.Close()
            safManagerSearchForm.DialogResult = DialogResult.Cancel

            GartaroState.RefreshLicenseData()

            LicenseChecker.OpenFormOfCongratulation(LicenseService.License.active_manager_count, String.Empty, safManagerSearchForm)

        End If

        Return m_ConfirmResult

    End Function

    ''' <summary>
    ''' Passes login, code and login type to the verifier; on an exception, m_ConfirmResult keeps
    ''' its old value.
    ''' </summary>
    Public Sub VerifyConfirmCodeWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            Dim args As List(Of Object) = e.Argument
            Dim data As String = args(0).ToString()
            Dim secondData As String = args(1).ToString()
            Dim loginType As String = args(2).ToString()

            Dim resultCode As Boolean = LicenseChecker.RegisterOnlineVerifySMSCode(data, secondData, loginType)
            m_ConfirmResult = resultCode.ToString()

        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

#End Region

#Region "Trial SMS"

    ''' <summary>
    ''' Sends a trial SMS to the given phone via SendTrialCodeWorker and returns the server's
    ''' result, or "Error" when the send threw.
    ''' </summary>
    Public Function sendConfirmCodeTrial(phone As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.sendConfirmCodeTrial
        Dim confirmCode As New System.ComponentModel.BackgroundWorker
        AddHandler confirmCode.DoWork, AddressOf SendTrialCodeWorker
        confirmCode.RunWorkerAsync(phone)
        While confirmCode.IsBusy
            Application.DoEvents()
        End While
        Return m_sendConfirmCodeTrial
    End Function

    ''' <summary>
    ''' Unlike the other workers, a failure here alerts the user, closes the form and stores "Error"
    ''' for the caller.
    ''' </summary>
    Public Sub SendTrialCodeWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            Dim args As String = e.Argument.ToString()

            m_sendConfirmCodeTrial = LicenseChecker.RegisterOnlineSendTrialSMS(args)
        Catch ex As Exception
            AlertProblemWithRegistrationStep()
            logger.ErrorFormat("Ошибка при отправке кода: {0}", ex.Message)
            closeForm()
            m_sendConfirmCodeTrial = "Error"
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

#End Region

#Region "Trial Mode"
    ''' <summary>
    ''' Signature shared by ContractStartImpl and ResendCodeImpl, so ContractStart can pick either
    ''' and run it the same way.
    ''' </summary>
    Private Delegate Function StartContractDelegate(json As String) As RaltResult

    ''' <summary>
    ''' Starts the trial contract on first use and resends the code once idTrial is set. BeginInvoke
    ''' runs the chosen function on a pool thread while this thread shows the busy picture and pumps
    ''' messages. EndInvoke then returns the result and rethrows any exception the function raised.
    ''' A server error shows a support message with a mail link; any other failure alerts and closes
    ''' the form.
    ''' </summary>
    Public Function ContractStart(json As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.ContractStart
        Dim resultDelegate As StartContractDelegate = Nothing

        If String.IsNullOrEmpty(Me.idTrial) Then
            resultDelegate = New StartContractDelegate(AddressOf ContractStartImpl)
        Else
            resultDelegate = New StartContractDelegate(AddressOf ResendCodeImpl)
        End If

        Dim iar As IAsyncResult = resultDelegate.BeginInvoke(json, Nothing, Me)
        ' Called directly because this method runs on the form's thread.
        Me.PictureBoxOnDelegate.Invoke()
        While Not iar.IsCompleted
            Application.DoEvents()
        End While
        Me.PictureBoxOffDelegate.Invoke()

        Dim res As RaltResult = resultDelegate.EndInvoke(iar)

        If Not res.IsSuccess Then
            If res.ErrorType = RaltAPIErrors.raltServerError Then
                ShowLinkMessageForSupport(res.Message)
            Else
                AlertProblemWithRegistrationStep()
                closeForm()
            End If
        End If

        Return res.IsSuccess
    End Function

    Private Function ContractStartImpl(args As String) As RaltResult
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim pi As ManagerRegistrationRequest = serializer.Deserialize(Of ManagerRegistrationRequest)(args)

        Dim ralt_manager As New RaltManager
        ralt_manager.Lastname = pi.Lastname
        ralt_manager.Firstname = pi.Firstname
        ralt_manager.Middlename = pi.Middlename
        ralt_manager.EFRSB_Number = pi.EFRSB_Number
        ralt_manager.INN = pi.INN
        ralt_manager.Phone = pi.Phone

        ' Numeric types 1, 2 and 3 map to the three manager kinds; any other number leaves
        ' RaltManager's default.
        Select Case pi.ManagerRegType
            Case 1
                ralt_manager.ManagerRegType = RaltManagerRegType.ArbitrManager
            Case 2
                ralt_manager.ManagerRegType = RaltManagerRegType.CreditManager
            Case 3
                ralt_manager.ManagerRegType = RaltManagerRegType.TutorManager
        End Select

        Dim startResult As RaltContractStartResult = _raltClient.ContractStart(ralt_manager, Settings.Instance.PRODUCT_VERSION_FULL)
        If startResult.IsSuccess Then
            ' Storing the id switches later ContractStart calls to ResendCodeImpl and supplies it
            ' to the other contract calls.
            Me.idTrial = startResult.IdTrial
        End If

        Return startResult
    End Function

    ''' <summary>
    ''' Builds the same manager data as ContractStartImpl and asks the service to resend the code
    ''' for the current idTrial; idTrial itself is not changed.
    ''' </summary>
    Private Function ResendCodeImpl(args As String) As RaltResult
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim pi As ManagerRegistrationRequest = serializer.Deserialize(Of ManagerRegistrationRequest)(args)

        Dim ralt_manager As New RaltManager
        ralt_manager.Lastname = pi.Lastname
        ralt_manager.Firstname = pi.Firstname
        ralt_manager.Middlename = pi.Middlename
        ralt_manager.EFRSB_Number = pi.EFRSB_Number
        ralt_manager.INN = pi.INN
        ralt_manager.Phone = pi.Phone

        Select Case pi.ManagerRegType
            Case 1
                ralt_manager.ManagerRegType = RaltManagerRegType.ArbitrManager
            Case 2
                ralt_manager.ManagerRegType = RaltManagerRegType.CreditManager
            Case 3
                ralt_manager.ManagerRegType = RaltManagerRegType.TutorManager
        End Select

        Return _raltClient.ResendCode(Me.idTrial, ralt_manager)
    End Function
    Private Delegate Function RegisterContractDelegate(code As String) As RaltResult

    ''' <summary>
    ''' Confirms the code received after ContractStart, using the same background run, busy picture
    ''' and error handling as ContractStart.
    ''' </summary>
    Public Function ContractReg(code As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.ContractReg
        Dim resultDelegate As New RegisterContractDelegate(AddressOf ContractRegImpl)

        Dim iar As IAsyncResult = resultDelegate.BeginInvoke(code, Nothing, Me)
        Me.PictureBoxOnDelegate.Invoke()
        While Not iar.IsCompleted
            Application.DoEvents()
        End While
        Me.PictureBoxOffDelegate.Invoke()

        Dim res As RaltResult = resultDelegate.EndInvoke(iar)

        If Not res.IsSuccess Then
            If res.ErrorType = RaltAPIErrors.raltServerError Then
                ShowLinkMessageForSupport(res.Message)
            Else
                AlertProblemWithRegistrationStep()
                closeForm()
            End If
        End If
        Return res.IsSuccess
    End Function

    ''' <summary>
    ''' Uses idTrial, so ContractStart must have succeeded first.
    ''' </summary>
    Private Function ContractRegImpl(code As String) As RaltResult
        Dim res As RaltResult = _raltClient.ContractReg(Me.idTrial, code)

        Return res
    End Function

    Private Delegate Function RegisterEmailDelegate(email As String) As RaltResult

    ''' <summary>
    ''' Sends the email for the current trial. Only an invalid email format returns False and keeps
    ''' the form open. A server error shows the support message and then, like success and other
    ''' errors, closes the form and returns True.
    ''' </summary>
    Public Function ContractRegEmail(email As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.ContractRegEmail
        Dim resultDelegate As New RegisterEmailDelegate(AddressOf RegisterContractEmail)

        Dim iar As IAsyncResult = resultDelegate.BeginInvoke(email, Nothing, Me)
        Me.PictureBoxOnDelegate.Invoke()
        While Not iar.IsCompleted
            Application.DoEvents()
        End While
        Me.PictureBoxOffDelegate.Invoke()

        Dim res As RaltResult = resultDelegate.EndInvoke(iar)

        If res.ErrorType = RaltAPIErrors.raltServerError Then
            ShowLinkMessageForSupport(res.Message)
        ElseIf res.ErrorType = RaltAPIErrors.invalidEmailFormat Then
            Alert.Warning(safManagerSearchForm, "Адрес электронной почты не соответствует формату.")
            Return False
        End If

        closeForm()
        Return True
    End Function

    ''' <summary>
    ''' Sends the email with the idTrial stored by ContractStartImpl; the service result passes
    ''' through unchanged.
    ''' </summary>
    Public Function RegisterContractEmail(email As String) As RaltResult
        Dim res As RaltResult = _raltClient.ContractRegEmail(Me.idTrial, email)

        Return res
    End Function

    Private Delegate Function ConfirmContractDelegate() As RaltResult

    Private Delegate Function WaitLicenseDelegate() As license_response

    ''' <summary>
    ''' Final trial step: rejects duplicate names, confirms the contract, polls for the license,
    ''' then registers the manager online. It then either downloads the licensee database (trial
    ''' manager) or creates a local record with auto-login and SRO data. Returns True once a license
    ''' arrives, even if the download then failed.
    ''' </summary>
    Public Function ContractRegConfirm(json As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.ContractRegConfirm
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        ' fio is used as sent. Unlike the non-Enterprise save path, it is not rebuilt from name
        ' parts, so the JSON must carry it for manExt below.
        Dim mm As ManagerSearchForm.ManagerSearchModel = serializer.Deserialize(Of ManagerSearchForm.ManagerSearchModel)(json)

        Me.PictureBoxOnDelegate.Invoke()
        If CheckNameForTrial(mm) Then
            Alert.Warning(safManagerSearchForm, "Управляющий с таким именем уже существует.")
            Me.PictureBoxOffDelegate.Invoke()
            Return False
        End If

        Dim confirmDelegate As New ConfirmContractDelegate(AddressOf ContractRegConfirmImpl)

        ' There is no busy toggle around this call; the picture was shown before the name check
        ' and is hidden on the exits below.
        Dim iar As IAsyncResult = confirmDelegate.BeginInvoke(Nothing, Me)
        While Not iar.IsCompleted
            Application.DoEvents()
        End While

        Dim res As RaltResult = confirmDelegate.EndInvoke(iar)

        If res.ErrorType = RaltAPIErrors.raltServerError Then
            Dim errMess As String = CreateTextForLinkMessage(res.Message)
            ShowLinkMessageForSupport(errMess)
            Me.PictureBoxOffDelegate.Invoke()
            Return False
        End If

        If Not res.IsSuccess Then
            AlertProblemWithRegistrationStep()
            Return False
        End If

        ' License polling runs in the background too, so the form stays responsive during its
        ' waits.
        Dim licenseRequestImpl As New WaitLicenseDelegate(AddressOf LicenceRequestImpl)

        iar = licenseRequestImpl.BeginInvoke(Nothing, Me)
        While Not iar.IsCompleted
            Application.DoEvents()
        End While
        Dim lic_res As license_response = licenseRequestImpl.EndInvoke(iar)

        Dim manExt As New GARTARO.ServerLicense.Models.managers(mm.efrsb_numb.Trim,
                                  mm.fio.Trim, New List(Of GARTARO.ServerLicense.Models.procedure)(), source_manager.add)

        Try

            If Not IsNothing(lic_res) And Not IsNothing(lic_res.license_unpacked) Then
                LicenseService.IsActivated = True
                LicenseService.License = lic_res.license_unpacked

                LicenseChecker.RegisterManagerOnline(manExt)

                If lic_res.license_unpacked.trial_manager Then
                    Try
                        LabelProgressBarOnDelegate.Invoke()

                        LicenseChecker.DownloadDatabaseByLicensee(safManagerSearchForm.lblProgress)
                    Catch ex As Exception
                        logger.ErrorFormat("Ошибка получении базы данных: {0}", ex.Message)
                    Finally
                        LabelProgressBarOffDelegate.Invoke()
                    End Try
                Else
                    Dim resultData As GARTARO.ServerLicense.Models.create_manager_record = ManagerBO.CreateManagerRecord(
                                mm.firstName.Trim(), mm.middleName.Trim(), mm.lastName.Trim(), mm.efrsb_numb.Trim(), LicenseService.DeptorCountFromLicenseOnline > 0)

                    If Not IsNothing(resultData) Then
                        safIsManagerCreated = True

                        ' Here auto-login is set whenever a login is returned, with no trial-date
                        ' or manager-count condition.
                        If Not String.IsNullOrEmpty(resultData.login) Then
                            Settings.Instance.AIsAutoLogin = True
                            Settings.Instance.ALastLogin = resultData.login
                            Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
                        End If

                        If resultData.manager_id <> String.Empty Then
                            managerID = New Guid(resultData.manager_id)
                            SetSroInfo(mm)
                        End If
                    End If
                End If

                Return True

            Else
                ' No license after polling, so the last error text chooses the alert wording
                ' before the form closes.
                AlertProblemWithRegistrationStep(lic_res.error)
                closeForm()
                Return False
            End If

        Catch ex As Exception
            AlertProblemWithRegistrationStep()
            closeForm()
            logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
            Return False
        Finally
            ' Finally hides the busy picture on both Return paths inside the Try and on
            ' exceptions.
            Me.PictureBoxOffDelegate.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' True when a manager with the same trimmed first, middle and last name is already stored.
    ''' </summary>
    Private Function CheckNameForTrial(searchModel As ManagerSearchForm.ManagerSearchModel) As Boolean
        Return ManagerBO.CheckName(searchModel.firstName.Trim(), searchModel.middleName.Trim(), searchModel.lastName.Trim())
    End Function

    ''' <summary>
    ''' On success, the contract number is kept both in LicenseService and in ContractStorage before
    ''' the result goes back to ContractRegConfirm.
    ''' </summary>
    Private Function ContractRegConfirmImpl() As RaltResult
        Dim res As RaltContractRegResult = _raltClient.ContractRegConfirm(Me.idTrial)

        If res.IsSuccess Then
            LicenseService.ContractNumber = res.ContractNumber
            ContractStorage.Save(res.ContractNumber)
        End If

        Return res

    End Function

    ''' <summary>
    ''' Polls for the trial license. The loop runs while num_try &gt;= 0 and decrements first, so a
    ''' start of 3 allows at most four attempts (3→2, 2→1, 1→0, 0→-1), each after a 2-second sleep,
    ''' about 8 seconds of waiting. An exception becomes a response carrying its message. The loop
    ''' stops at the first response with an unpacked license; otherwise the last response is
    ''' returned.
    ''' </summary>
    Private Function LicenceRequestImpl() As license_response
        Dim num_try As Integer = 3
        Dim res As license_response = Nothing

        While num_try >= 0
            num_try -= 1
            Threading.Thread.Sleep(2000)
            Try
                res = LicenseChecker.RegisterOnlineVerifyCodeTrialManager()
            Catch ex As Exception
                res = New license_response()
                res.error = ex.Message
            End Try
            If (Not res Is Nothing) And (Not res.license_unpacked Is Nothing) Then
                Exit While
            End If
        End While

        Return res
    End Function

    ''' <summary>
    ''' Shows the message with the support address as a clickable mailto link. start is the first
    ''' occurrence of the address in the final text and length is its length, so the link covers
    ''' exactly that span.
    ''' </summary>
    Private Sub ShowLinkMessageForSupport(errMess As String)
        Dim messageForUser As String = CreateTextForLinkMessage(errMess)

        Dim start As Integer = messageForUser.IndexOf(Settings.Instance.SupportEmail)
        Dim length As Integer = Settings.Instance.SupportEmail.Length()
        Dim target As String = String.Format("mailto:{0}", Settings.Instance.SupportEmail)

        GARTARO.Data.CS.CustomMessageBox.LinkMessageBox.Show(Me.safManagerSearchForm, messageForUser, start, length, target, Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
    End Sub

    ''' <summary>
    ''' Builds the user text: the trimmed error, a full stop added unless it already ends in "." or
    ''' "!", a blank line, then the support sentence. For example, "Server busy" becomes "Server
    ''' busy." plus two line breaks plus the support sentence; an empty error gives only the support
    ''' sentence.
    ''' </summary>
    Private Function CreateTextForLinkMessage(errMess As String) As String
        Dim MessageForUser As System.Text.StringBuilder = New System.Text.StringBuilder()

        MessageForUser.Append(errMess.Trim())

        If MessageForUser.Length > 0 Then
            If Not MessageForUser.Chars(MessageForUser.Length - 1) = "." AndAlso Not MessageForUser.Chars(MessageForUser.Length - 1) = "!" Then
                MessageForUser.Append(".")
            End If

            MessageForUser.AppendLine()
            MessageForUser.AppendLine()
        End If

        MessageForUser.AppendFormat("Обратитесь в техническую поддержку {0}.", Settings.Instance.SupportEmail)

        Return MessageForUser.ToString()
    End Function
#End Region


#Region "Get Edition"
    ''' <summary>
    ''' Returns the same edition string that selects the Enterprise save path.
    ''' </summary>
    Public Function getEdition() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.getEdition
        Return GartaroState.ProductEdition
    End Function
#End Region

#Region "TrailData"
    ''' <summary>
    ''' Preset value returned by getDataOfTrialManager when the access check fails or the fetch
    ''' throws.
    ''' </summary>
    Private trialData As String = "Тестов Тест Тестович 999999"

    ''' <summary>
    ''' Fetches trial manager data in the background and returns either the server text or
    ''' trialData's current value.
    ''' </summary>
    Public Function getDataOfTrialManager() As String
        Dim InfoTrailManagerWorker As New System.ComponentModel.BackgroundWorker
        AddHandler InfoTrailManagerWorker.DoWork, AddressOf LoadTrialManagerData
        InfoTrailManagerWorker.RunWorkerAsync()
        While InfoTrailManagerWorker.IsBusy
            Application.DoEvents()
        End While
        Return trialData
    End Function

    ''' <summary>
    ''' Has no parameters, yet VB's relaxed delegate conversion lets it serve as a DoWork handler.
    ''' It fetches data only when the access check passes, and every error is swallowed, so
    ''' trialData keeps its previous value.
    ''' </summary>
    Public Sub LoadTrialManagerData()
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            If GALRIRIX.GARTARO.Common.Settings.VerifyingAccessLink("") Then
                Try
                    trialData = LicenseChecker.RegisterOnlineGetInfoTrialData()
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub
#End Region

#Region "Instruction"
    ''' <summary>
    ''' Same filtering as openPublicLink: empty text is ignored and the rest must pass StartLink's
    ''' scheme check.
    ''' </summary>
    Public Sub openLink(url As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.openLink
        If url <> String.Empty Then
            StartLink(url)
        End If
    End Sub

    ''' <summary>
    ''' Takes the article id as text. Non-numeric input is logged; numeric ids are turned into a URL
    ''' by the instruction helper and opened through openLink. Helper errors are logged with the
    ''' full exception.
    ''' </summary>
    Public Sub OpenSupportLink(articleIdText As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.OpenSupportLink
        Try
            Dim articleId As Integer = 0

            If Integer.TryParse(articleIdText, articleId) Then
                Dim url As String = Interop.Instruction.InstructionUrlHelper.GetUrl(articleId)
                openLink(url)
            Else
                logger.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", articleIdText)
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
        End Try
    End Sub
#End Region

#Region "GetLogin"
    ''' <summary>
    ''' Prefers the license phone and falls back to the email when the phone is Nothing or empty.
    ''' </summary>
    Public Function getAccountLogin() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.getAccountLogin
        Dim AccountLogin As String
        If Not LicenseService.License.phone Is Nothing And Not LicenseService.License.phone = String.Empty Then
            AccountLogin = LicenseService.License.phone
        Else
            AccountLogin = LicenseService.License.email
        End If
        Return AccountLogin
    End Function
#End Region

#Region "Registration blocking"
    ''' <summary>
    ''' Result of the last blocking-code request, returned by sendBlockingCode.
    ''' </summary>
    Private m_blockingCode As String = String.Empty

    ''' <summary>
    ''' Requests a blocking code for the login through SendBlockingCodeWorker and returns the
    ''' worker's result.
    ''' </summary>
    Public Function sendBlockingCode(login As String, loginType As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.sendBlockingCode
        Dim blockingWorker As New System.ComponentModel.BackgroundWorker
        AddHandler blockingWorker.DoWork, AddressOf SendBlockingCodeWorker
        Dim args As New List(Of Object)
        args.Add(login)
        args.Add(loginType)
        blockingWorker.RunWorkerAsync(args)
        While blockingWorker.IsBusy
            Application.DoEvents()
        End While
        Return m_blockingCode
    End Function


    ''' <summary>
    ''' Passes the type before the data to the service, the reverse of the argument list order.
    ''' Exceptions are swallowed and leave m_blockingCode unchanged.
    ''' </summary>
    Public Sub SendBlockingCodeWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            Dim args As List(Of Object) = e.Argument
            Dim data As String = args(0).ToString
            Dim onType As String = args(1).ToString

            Dim findCurrentManager As String = String.Empty
            findCurrentManager = LicenseChecker.RegisterOnlineGetBlockingCode(onType, data.Trim)

            m_blockingCode = findCurrentManager

        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

#End Region

#Region "Verify blocking code"

    Private m_blockingMessageResult As String = String.Empty

    ''' <summary>
    ''' Verifies a blocking code. The list order is login, type, code, and the worker passes them on
    ''' in that order.
    ''' </summary>
    Public Function verifyBlockingCode(login As String, loginType As String, code As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.verifyBlockingCode
        Dim verifyWorker As New System.ComponentModel.BackgroundWorker
        AddHandler verifyWorker.DoWork, AddressOf VerifyBlockingCodeWorker
        Dim args As New List(Of Object)
        args.Add(login)
        args.Add(loginType)
        args.Add(code)
        verifyWorker.RunWorkerAsync(args)
        While verifyWorker.IsBusy
            Application.DoEvents()
        End While
        Return m_blockingMessageResult
    End Function

    ''' <summary>
    ''' Stores the service's message text; on an exception, the previous message stays.
    ''' </summary>
    Public Sub VerifyBlockingCodeWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            Dim args As List(Of Object) = e.Argument
            Dim data As String = args(0).ToString()
            Dim loginType As String = args(1).ToString()
            Dim secondData As String = args(2).ToString()

            Dim blockingMessageResult As String = LicenseChecker.RegisterOnlineVerifyBlockingCode(data, loginType, secondData)

            m_blockingMessageResult = blockingMessageResult

        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

#End Region

#Region "ExitApp"

    ''' <summary>
    ''' Application.Exit closes all forms and ends the message loops.
    ''' </summary>
    Public Sub exitApp() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.exitApp
        Application.Exit()
    End Sub

#End Region

#Region "Transfer of workplace"
    ''' <summary>
    ''' Set by TransferWorkplaceWorker; keeps its previous value (False initially) when the transfer
    ''' throws.
    ''' </summary>
    Private safIsTransferWorkplace As Boolean

    ''' <summary>
    ''' Transfers the workplace using the given data. On success, the form is hidden and closed with
    ''' Cancel, and the congratulation form is shown owned by it.
    ''' </summary>
    Public Function transferWorkplace(data As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.transferWorkplace
        Dim workplaceWorker As New System.ComponentModel.BackgroundWorker
        AddHandler workplaceWorker.DoWork, AddressOf TransferWorkplaceWorker
        workplaceWorker.RunWorkerAsync(data)
        While workplaceWorker.IsBusy
            Application.DoEvents()
        End While

        If safIsTransferWorkplace Then
            safManagerSearchForm.Visible = False
            safManagerSearchForm.Close()
            safManagerSearchForm.DialogResult = DialogResult.Cancel

            LicenseChecker.OpenFormOfCongratulation(LicenseService.License.active_manager_count, String.Empty, safManagerSearchForm)
        End If

        Return safIsTransferWorkplace

    End Function

    Public Sub TransferWorkplaceWorker(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        safManagerSearchForm.Invoke(PictureBoxOnDelegate)
        Try
            ' The service result is converted to text and then to Boolean, so it must read as a
            ' Boolean or a number. Any other text makes CBool throw, which is swallowed and leaves
            ' the flag unchanged.
            Dim data As String = CStr(LicenseChecker.RegisterOnlineTransferWorkplace(e.Argument.ToString))
            safIsTransferWorkplace = CBool(data)
        Catch ex As Exception
        Finally
            If safManagerSearchForm.InvokeRequired Then
                safManagerSearchForm.Invoke(PictureBoxOffDelegate)
            Else
                PictureBoxOffDelegate.Invoke()
            End If
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Lets the interface caller write informational lines to this class's log.
    ''' </summary>
    Public Sub log(message As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.log
        logger.Info(message)
    End Sub

    ''' <summary>
    ''' Reports the form's shared IsAutomatic flag.
    ''' </summary>
    Public Function isNeedConfirmData() As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.isNeedConfirmData
        Return ManagerSearchForm2.IsAutomatic
    End Function

    ''' <summary>
    ''' Opens the proxy settings dialog modally, without an owner.
    ''' </summary>
    Public Sub openProxySettings() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.openProxySettings
        Dim form As New ProxySettingsForm()
        form.ShowDialog()
    End Sub

#Region "Support"
    ''' <summary>
    ''' The same address is built into the alert and link messages above.
    ''' </summary>
    Public Function GetSupportEmail() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.GetSupportEmail
        Return Settings.Instance.SupportEmail
    End Function
    Public Function GetInfoEmail() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function
#End Region

#Region "IsWindowsServer"

    ''' <summary>
    ''' Проверяет, является ли система Windos Server
    ''' </summary>
    ''' <returns></returns>
    Public Function IsWindowsServer() As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IBridgeManagerSearch.IsWindowsServer
        ' Assigning to the function name sets its return value.
        IsWindowsServer = WinAPIWrapper.IsWindowsServer()
    End Function

#End Region

#Region "Request models"
    ''' <summary>
    ''' Deserialization target for the contract JSON, so property names must match the JSON keys.
    ''' ManagerRegType is read as 1, 2 or 3 by the Select Case blocks, matching the three constants.
    ''' </summary>
    Friend Class ManagerRegistrationRequest
        Public Const RegTypeOne As Integer = 1
        Public Const RegTypeTwo As Integer = 2
        Public Const RegTypeThree As Integer = 3

        Public Property Lastname As String
        Public Property Firstname As String
        Public Property Middlename As String
        Public Property INN As String
        Public Property EFRSB_Number As String
        Public Property ManagerRegType As Integer
        Public Property Phone As String
    End Class
#End Region

End Class
End Namespace
