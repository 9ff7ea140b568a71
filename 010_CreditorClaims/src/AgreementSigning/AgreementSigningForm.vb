' Collects an insolvency manager's details, fills them into a terms-of-use template, and signs and
' uploads the result with a certificate chosen by the user. On load, the text boxes are filled
' from the manager record. A background worker fetches the current agreement's metadata and file,
' and saves the file in the manager's folder. Every edit to a field or a certificate change
' rebuilds the agreement text from a pristine template copy. Sending signs the JSON payload and
' the agreement text, zips both with their signatures, posts the archive, and opens a browser page
' based on the reply.
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.AUCommunity
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GARTARO.Common.CS.DSign
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.ManagerDS
Imports GARTARO.UIBase
Imports log4net

Namespace AgreementSigning
Public Class AgreementSigningForm

    Public Shared Log As ILog = LogManager.GetLogger(GetType(AgreementSigningForm))
    ''' <summary>
    ''' Name of the subfolder, inside the manager's storage folder, that holds the downloaded
    ''' agreement file.
    ''' </summary>
    Private Const AGREEMENTS_STORAGE As String = "Соглашения от сторонних сервисов"
    ''' <summary>
    ''' Set by the background worker. It is read by OpenAUCommunityAgreement and
    ''' bw_RunWorkerCompleted to decide whether document placeholders are filled and whether the
    ''' open button is enabled.
    ''' </summary>
    Private _canDownloadAgreement As Boolean = False
    Private _agreementSigned As Boolean = False
    Private _bw As BackgroundWorker
    Private _selectedCert As X509Certificate2
    Private ReadOnly _managerId As Guid
    Private ReadOnly _manager As ManagerRow
    ''' <summary>
    ''' Payload that becomes app.json. JavaScriptSerializer uses these lower-case property names as
    ''' the JSON keys, so renaming a property changes the uploaded format.
    ''' </summary>
    Private NotInheritable Class SigningPayload

        Public Property name As String
        Public Property surname As String
        Public Property middle_name As String
        Public Property reg_num As String
        Public Property phone As String
        Public Property email As String
        Public Property thumb As String
        Public Property region_id As String
        Public Property birthday As String

    End Class

    Private ReadOnly _AUInfo As SigningPayload = New SigningPayload()

    ''' <summary>
    ''' Starts as an empty instance and is replaced with the server's metadata on the worker thread
    ''' in bw_DoWork.
    ''' </summary>
    Private _agreementInfo As GALRIRIX.GARTARO.Analytics.AUCommunity.Model.CurrentAgreementInfo = New GALRIRIX.GARTARO.Analytics.AUCommunity.Model.CurrentAgreementInfo()
    Private _signedAUCommunityAgreementXML() As Byte
    Private _signedAgreementText() As Byte
    ''' <summary>
    ''' Working copy of the template. Placeholders are replaced in place, so once filled, a
    ''' placeholder cannot be filled again.
    ''' </summary>
    Private _AgreementText As String = ""
    ''' <summary>
    ''' Unmodified template kept so the working copy can be reset before each refill.
    ''' </summary>
    Private ReadOnly _AgreementTextEtalon As String = ""

    ''' <summary>
    ''' Loads the manager row and the terms-of-use template before the form is shown, so both are
    ''' available to the Load handler.
    ''' </summary>
    Public Sub New(managerId As System.Guid)
        InitializeComponent()
        _managerId = managerId
        _manager = BO.ManagerBO.GetById(_managerId).Manager(0)
        _AgreementText = APIClubAU.GetTermsOfUseTemplate()
        _AgreementTextEtalon = _AgreementText
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub lnkSelectCert_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSelectCert.LinkClicked
        ' "MY" is the current user's personal certificate store, which holds certificates with
        ' private keys usable for signing.
        Dim store As New X509Store("MY", StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        'Выбираем сертификат из хранилища текущего пользователя
        Dim selectedcertscollection As X509Certificate2Collection
        Try
            ' If the user cancels, an empty collection is returned, which the Count check below
            ' handles.
            selectedcertscollection = X509Certificate2UI.SelectFromCollection(store.Certificates, "Выберите сертификат", "Сертификат для подписания соглашения об электронном взаимодействии", X509SelectionFlag.SingleSelection)
        Finally
            store.Close()
        End Try
        If (selectedcertscollection.Count > 0) Then
            _selectedCert = selectedcertscollection(0)
            ' Setting this text raises TextChanged, so txtManager_Changed runs before the next
            ' line. It clears the check box and rebuilds the agreement with this certificate's
            ' serial number and issuer.
            Me.txtSelectedCert.Text = COperations.CertificateInfoByPrefix(_selectedCert.Subject.ToString, "CN=")

            If (Me.checkBoxOk.Checked) Then
                Me.btnSend.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every check is called regardless of earlier failures. The result is the context's Validated
    ''' flag after all of them have run.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim validation As New ValidationContext(Me.tipValidation)

        validation.ValidateRequired(Me.txtManagerEfirNum, -1, False) ' Регистрационный номер в Единой федеральной системе информации
        validation.ValidateRequired(Me.txtManagerEmail, -1, False) ' Адрес электронной почты
        validation.ValidateRequired(Me.txtManagerLastName, -1, False) ' Фамилия
        validation.ValidateRequired(Me.txtManagerFirstName, -1, False) ' Имя
        validation.ValidateRequired(Me.txtManagerMiddleName, -1, False) ' Отчество

        validation.ValidateRequired(Me.txtPhone) ' Сотовый телефон
        ' Валидация сотового
        validation.ValidateCellPhone(Me.txtPhone)
        ' Валидация email
        validation.ValidateEmail(Me.txtManagerEmail)
        Return validation.Validated
    End Function

    ''' <summary>
    ''' Runs for every field edit and certificate change. Any change forces the user to re-confirm
    ''' their data, and the agreement text is rebuilt.
    ''' </summary>
    Private Sub txtManager_Changed(sender As Object, e As EventArgs) Handles txtManagerFirstName.TextChanged, txtManagerLastName.TextChanged, txtManagerMiddleName.TextChanged, txtPhone.TextChanged, txtManagerEfirNum.TextChanged, txtManagerEmail.TextChanged, txtSelectedCert.TextChanged
        Me.checkBoxOk.Checked = False
        Validate()
        ' Resetting to the pristine template is required. Without it, placeholders replaced
        ' earlier would keep the old values; for example, "%name%" already replaced by "Ivan"
        ' would stay "Ivan" after the name is edited.
        _AgreementText = _AgreementTextEtalon
        ShowAUCommunityAgreement()
        ' Document placeholders are filled after the personal ones, and only if the download
        ' succeeded.
        OpenAUCommunityAgreement()
    End Sub

    ''' <summary>
    ''' The box stays checked only when validation passes. When it is checked with invalid data,
    ''' setting it to False raises this event once more. That second pass sees it unchecked, sets
    ''' False again (which raises no further event), and revalidates.
    ''' </summary>
    Private Sub ChkValidated(sender As Object, e As EventArgs) Handles checkBoxOk.CheckedChanged
        Dim validated As Boolean = Me.Validate

        If (Me.checkBoxOk.Checked = True And validated = False) Or Me.checkBoxOk.Checked = False Then
            Me.checkBoxOk.Checked = False
            Me.Validate()
        End If
    End Sub

    ''' <summary>
    ''' Also replaces the certificate field text with a prompt when no certificate is chosen.
    ''' </summary>
    Private Function CertificateSelected() As Boolean
        If (_selectedCert Is Nothing) Then
            Me.txtSelectedCert.Text = "Выберите сертификат..."
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub OpenAgreement(sender As Object, e As EventArgs) Handles btnOpen.Click
        ' The file name comes from the server metadata, so this path exists only after the worker
        ' has saved the agreement.
        Dim agreementFilePath = Path.Combine(GetAgreementStorage(), _agreementInfo.Name)
        If (File.Exists(agreementFilePath)) Then
            Process.Start(agreementFilePath)
        Else
            MessageBox.Show("Файл пользовательского соглашения отсутсвует")
        End If
    End Sub

    ''' <summary>
    ''' Each Text assignment raises TextChanged, so the agreement is rebuilt once per field while
    ''' the form loads.
    ''' </summary>
    Private Sub AgreementSigningForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.txtManagerFirstName.Text = _manager.firstname
        Me.txtManagerLastName.Text = _manager.lastname
        Me.txtManagerMiddleName.Text = If(_manager.IsmiddlenameNull, String.Empty, _manager.middlename)
        Me.txtManagerEfirNum.Text = _manager.efir_regnum
        Me.txtPhone.Text = If(_manager.IscelphoneNull, String.Empty, _manager.celphone)
        Me.txtManagerEmail.Text = If(_manager.IsemailNull, String.Empty, _manager.email)

        _bw = New BackgroundWorker()
        _bw.WorkerReportsProgress = True
        _bw.WorkerSupportsCancellation = True
        AddHandler _bw.DoWork, AddressOf bw_DoWork
        AddHandler _bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted

        ' The worker is created just above, so it is never busy here. Its handlers are removed
        ' again on completion.
        If Not _bw.IsBusy Then
            _bw.RunWorkerAsync()
        End If
    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            ' Runs off the UI thread. The metadata is stored in a field that is later read on the
            ' UI thread, after the worker completes.
            _agreementInfo = APIClubAU.GetCurrentAgreementInfo()
            Dim newClubAgreement As Byte() = APIClubAU.DowloadFromURL(_agreementInfo.Url)
            APIClubAU.SaveAgreementToUserStorage(GetAgreementStorage(), newClubAgreement, _agreementInfo.Name)
            ' The text box may only be touched on the UI thread, so the refresh is marshalled with
            ' Invoke.
            Me.Invoke(New Action(AddressOf ShowAUCommunityAgreement))

            ' A null download result marks the agreement as unavailable, which later makes
            ' bw_RunWorkerCompleted warn the user and close the form.
            If newClubAgreement Is Nothing Then
                _canDownloadAgreement = False
            Else
                BO.FileStorageBO.GetManagerFolderPath(CreditorClaims.GartaroState.Manager_ID, Nothing)
                _canDownloadAgreement = True
            End If
        Catch ex As Exception
            MessageBox.Show("Ошибка при получении соглашения: " & ex.Message)
            _canDownloadAgreement = False
        End Try

    End Sub

    ''' <summary>
    ''' Replaces each personal placeholder with the current field values. For example, "%surname%"
    ''' with txtManagerLastName set to "Petrov" becomes "Petrov". Region and birthday always get
    ''' fixed "no data" text.
    ''' </summary>
    Private Sub ShowAUCommunityAgreement()
        _AgreementText = _AgreementText.Replace("%name%", Me.txtManagerFirstName.Text)
        _AgreementText = _AgreementText.Replace("%surname%", Me.txtManagerLastName.Text)
        _AgreementText = _AgreementText.Replace("%middle_name%", Me.txtManagerMiddleName.Text)
        _AgreementText = _AgreementText.Replace("%email%", Me.txtManagerEmail.Text)
        _AgreementText = _AgreementText.Replace("%phone%", Me.txtPhone.Text)
        _AgreementText = _AgreementText.Replace("%efrsb_number%", Me.txtManagerEfirNum.Text)
        If _selectedCert IsNot Nothing Then
            ' Fills the serial number and the issuer's CN when a certificate is chosen, and a
            ' "select a certificate" prompt otherwise.
            _AgreementText = _AgreementText.Replace("%cert_number%", _selectedCert.SerialNumber.ToString)
            _AgreementText = _AgreementText.Replace("%cert_uc%", COperations.CertificateInfoByPrefix(_selectedCert.Issuer.ToString, "CN="))
        Else
            _AgreementText = _AgreementText.Replace("%cert_number%", "[необходимо выбрать сертификат]")
            _AgreementText = _AgreementText.Replace("%cert_uc%", "[необходимо выбрать сертификат]")
        End If
        _AgreementText = _AgreementText.Replace("%region%", "[нет данных]")
        _AgreementText = _AgreementText.Replace("%birthday%", "[нет данных]")
        Me.txtAgreement.Text = _AgreementText
    End Sub

    ''' <summary>
    ''' Fills the document's name, size, date, MD5 and URL from the server metadata. If the download
    ''' failed, these placeholders stay unreplaced, but the text box is still refreshed.
    ''' </summary>
    Private Sub OpenAUCommunityAgreement()
        If _canDownloadAgreement Then
            _AgreementText = _AgreementText.Replace("%doc_name%", _agreementInfo.Name)
            ' CStr formats the size and date with the current culture's settings.
            _AgreementText = _AgreementText.Replace("%doc_size%", CStr(_agreementInfo.Size))
            _AgreementText = _AgreementText.Replace("%doc_date%", CStr(_agreementInfo.Date))
            _AgreementText = _AgreementText.Replace("%doc_md5%", _agreementInfo.MD5)
            _AgreementText = _AgreementText.Replace("%doc_url%", _agreementInfo.Url)
        End If
        Me.txtAgreement.Text = _AgreementText
    End Sub

    Private Function GetAgreementStorage() As String
        ' Looks up the manager again on each call and appends the agreements subfolder to the
        ' manager's storage path.
        Return Path.Combine(BO.FileStorageBO.GetManagerFolderPath(BO.ManagerBO.GetById(_managerId), Nothing), AGREEMENTS_STORAGE)
    End Function

    ''' <summary>
    ''' Runs on the UI thread after the worker finishes. The handlers are detached because the
    ''' worker is used only once.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        RemoveHandler _bw.DoWork, AddressOf bw_DoWork
        RemoveHandler _bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        OpenAUCommunityAgreement()
        If Not _canDownloadAgreement Then
            ' The box has only an OK button, so dismissing it closes the form.
            If MessageBox.Show("Нет соединения с сервером, шаблон заявления не получен. Вы можете попробовать позже или обратиться в тех. поддержку.") = DialogResult.OK Then
                Me.Close()
            End If
        End If
        btnOpen.Enabled = _canDownloadAgreement
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: confirmation box, certificate, then agreement metadata. Each
    ''' failure shows a message and returns before anything is signed.
    ''' </summary>
    Private Sub SendAndOpen(sender As Object, e As EventArgs) Handles btnSend.Click
        If (Not checkBoxOk.Checked) Then
            MessageBox.Show("Перед подписанием, пожалуйста," & Environment.NewLine & Environment.NewLine & _
                            " 1) проверьте что ваши данные указаны верно (ФИО, телефон, email)" & Environment.NewLine & _
                            " 2) поставьте галочку 'Да, мои данные указаны верно'")
            Return
        End If

        If Not (Me.CertificateSelected) Then
            MessageBox.Show("Пожалуйста, выберите сертификат")
            Return
        End If

        ' When the metadata check fails, the agreement file is downloaded and saved again, and the
        ' user is asked to start over; nothing is signed or sent.
        If Not APIClubAU.ValidateInfo(_agreementInfo) Then
            APIClubAU.SaveAgreementToUserStorage(GetAgreementStorage(), APIClubAU.DowloadFromURL(_agreementInfo.Url), _agreementInfo.Name)

            MessageBox.Show("Зафиксирована попытка изменить соглашение! Соглашение исправлено. Закройте окно и нажмите «Подписать и отправить» еще раз.")
            Return
        End If

        ' блокируем форму до конца обработки запроса
        Cursor = Cursors.WaitCursor
        ' Each failure path below re-enables this button and restores the cursor before returning.
        Me.btnSend.Enabled = False

        _AUInfo.email = Me.txtManagerEmail.Text
        _AUInfo.name = Me.txtManagerFirstName.Text
        _AUInfo.surname = Me.txtManagerLastName.Text
        _AUInfo.middle_name = Me.txtManagerMiddleName.Text
        _AUInfo.phone = Me.txtPhone.Text
        _AUInfo.reg_num = Me.txtManagerEfirNum.Text
        ' The certificate thumbprint identifies the signing certificate inside the payload.
        _AUInfo.thumb = _selectedCert.Thumbprint
        _AUInfo.birthday = String.Empty
        _AUInfo.region_id = String.Empty

        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim json As String = serializer.Serialize(_AUInfo)

        ' получаем подписи
        Try
            ' The exact UTF-8 bytes that are signed here are also stored as app.json, so the
            ' signature matches the archived file.
            _signedAUCommunityAgreementXML = SignOperations.Sign(_selectedCert, System.Text.Encoding.UTF8.GetBytes(json))
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при подписании данных АУ: {0}", ex.Message)
            MessageBox.Show("Ошибка при подписании данных АУ: " & ex.Message)
            Cursor = Cursors.Arrow
            Me.btnSend.Enabled = True
            Return
        End Try

        Try
            ' The text shown in the box is what gets signed, and the same UTF-8 bytes are archived
            ' as terms_of_use.txt.
            _signedAgreementText = SignOperations.Sign(_selectedCert, System.Text.Encoding.UTF8.GetBytes(txtAgreement.Text))
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при подписании соглашения: {0}", ex.Message)
            MessageBox.Show("Ошибка при подписании соглашения: " & ex.Message)
            Cursor = Cursors.Arrow
            Me.btnSend.Enabled = True
            Return
        End Try

        ' отправляем на приемный сервер архив с данными
        ' формируем архив
        Dim archiveStream As MemoryStream = New MemoryStream()

        Try
            Dim entriesContent As System.Collections.Generic.List(Of Byte()) = New List(Of Byte())
            entriesContent.Add(System.Text.Encoding.UTF8.GetBytes(json))
            entriesContent.Add(System.Text.Encoding.UTF8.GetBytes(txtAgreement.Text))
            entriesContent.Add(_signedAUCommunityAgreementXML)
            entriesContent.Add(_signedAgreementText)

            Dim entriesname As List(Of String) = New List(Of String)
            entriesname.Add("app.json")
            entriesname.Add("app.json.sig")
            entriesname.Add("terms_of_use.txt")
            entriesname.Add("terms_of_use.txt.sig")

            ' The archive holds four entries: each document plus its detached signature under the
            ' same name with ".sig" added. It is written to the in-memory stream rather than to
            ' disk.
            Using zipArchive As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile()
                zipArchive.AddEntry("app.json", System.Text.Encoding.UTF8.GetBytes(json))
                zipArchive.AddEntry("app.json.sig", _signedAUCommunityAgreementXML)
                zipArchive.AddEntry("terms_of_use.txt", System.Text.Encoding.UTF8.GetBytes(txtAgreement.Text))
                zipArchive.AddEntry("terms_of_use.txt.sig", _signedAgreementText)
                zipArchive.Save(archiveStream)
            End Using
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при создании архива {0}", ex.Message)
            MessageBox.Show("Ошибка при создании архива " & ex.Message)
            Cursor = Cursors.Arrow
            Me.btnSend.Enabled = True
            Return
        End Try

        ' The upload address and the fallback page are both built on the configured community base
        ' link.
        Dim pageUrl As String = $"{Settings.Instance.AUCommunityLink}{APIClubAU.POST_AGREEMENT_PATH}"
        Dim defaultPageURL As String = $"{Settings.Instance.AUCommunityLink}{APIClubAU.SITE_REG_DEFAULT_PATH}"

        Try
            ' The archive is named after the registration number, for example "12345.zip". The
            ' reply is expected to be JSON matching ArchivePostInfo.
            Dim res As String = APIClubAU.UploadFilesToRemoteUrl(pageUrl, _AUInfo.reg_num & ".zip", archiveStream.ToArray, Nothing)
            Dim postInfo = serializer.Deserialize(Of GALRIRIX.GARTARO.Analytics.AUCommunity.Model.ArchivePostInfo)(res)

            Log.InfoFormat("Cтатус отправки данных: {0}", postInfo.success)
            ' In VB, comparing a string with Nothing treats Nothing as empty, so a missing or
            ' empty URL also falls through. Only http or https URLs are opened.
            If postInfo.url <> Nothing AndAlso (postInfo.url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse postInfo.url.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) Then
                Process.Start(postInfo.url)
            Else
                Log.ErrorFormat("Статус отправки данных: {0}", postInfo.error)
                ' Any other reply, and any exception below, sends the user to the default
                ' registration page instead.
                Process.Start(defaultPageURL)
            End If
        Catch ex As Exception
            Log.ErrorFormat("Статус отправки данных: {0}", ex.Message)
            Process.Start(defaultPageURL)
        Finally
            ' Runs after both success and failure, so the form is usable again after every send
            ' attempt.
            Cursor = Cursors.Arrow
            Me.btnSend.Enabled = True
        End Try
    End Sub

    Private Sub Registration(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Opens the community's registration page in the default browser.
        Process.Start($"{Settings.Instance.AUCommunityLink}/site/registration")
    End Sub

    Private Sub Add_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' Opens the public arbitration managers list on the configured Fedresurs site.
        Process.Start($"{Settings.Instance.FedresursLink}/ArbitrManagersList.aspx")
    End Sub
End Class
End Namespace
