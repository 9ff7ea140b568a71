' Prepares data for browser-automation scenarios on the arbitration court portal and starts them
' for an insolvency manager. Most filing methods follow the same order: look up the manager,
' manager-procedure, debtor and court contact rows; clear the shared ParamsVault singleton; fill
' it with name, contact, address and login keys plus a document-specific appealName and AuType;
' then call ActForArbitr with an action name from the controller's XML config. ActForArbitr checks
' the Internet Explorer version first. It then opens, or shows again, the one browser form held by
' the lazily created controller. CaseCardAddress and OpenPageOfActOnArbitr build a case-card link
' and open it in the shell's default handler without touching the controller.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.Model
Imports log4net
Imports GALRIRIX.WBI.Arbitr
Imports GALRIRIX.WBI.Base
Namespace GALRIRIX.GARTARO.Interop
Public Module Arbitr
    ''' <summary>
    ''' Backing field for ArbitrController. It stays Nothing until the property is first read, so
    ''' creating the controller and loading its XML happen only then. After that, the same instance
    ''' is kept for the life of the process.
    ''' </summary>
    Private _arbitrController As ArbitrActionController

    ''' <summary>
    ''' This controller loads its actions from ActionConfigArbitr.xml and owns the single browser
    ''' form used by every method in this module. It is made at its first use, so the case-card
    ''' link (OpenPageOfActOnArbitr) needs no robot.
    ''' </summary>
    Private ReadOnly Property ArbitrController As ArbitrActionController
        Get
            If _arbitrController Is Nothing Then _arbitrController = New ArbitrActionController("ActionConfigArbitr.xml")
            Return _arbitrController
        End Get
    End Property
    ''' <summary>
    ''' Used only by OpenPageOfActOnArbitr, to record a failed launch of the case-card link.
    ''' </summary>
    Private Logger As ILog = LogManager.GetLogger(GetType(Arbitr))
    ''' <summary>
    ''' Входим на вэб-портал арбитр в качестве УПРАВЛЯЮЩЕГО, ЕСЛИ ЛОГИН И ПАРОЛЬ ЗАПОЛНЕНЫ
    ''' </summary>
    Public Sub ArbitrAuth(ByVal ManagerId As Guid)
        ' Manager(0) takes the first returned row, so a manager id with no match fails here before
        ' anything is stored.
        Dim manRow As ManagerDS.ManagerRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        AddAuthData(manRow)
        ' The vault is not cleared first, so keys left from earlier calls stay next to the login
        ' data when the authorization action runs.
        ActForArbitr("Авторзация на arbitr.ru")
    End Sub

    ''' <summary>
    ''' Each credential is stored only when its column is non-null. A null login or password leaves
    ''' that key as the vault already had it, which means absent right after a Clear.
    ''' </summary>
    Public Sub AddAuthData(ByVal Manager As ManagerDS.ManagerRow)
        If Not Manager.Isarbitr_loginNull Then ParamsVault.Instance.AddData("ArbitrLogin", Manager.arbitr_login)
        If Not Manager.Isarbitr_passNull Then ParamsVault.Instance.AddData("ArbitrPassword", Manager.arbitr_pass)
    End Sub

    Private Sub ActForArbitr(actionName As String)
        Dim ieMajor As Integer
        ' A throwaway WebBrowser control reports the installed Internet Explorer version, and
        ' Using disposes it as soon as the number is read.
        Using b As New System.Windows.Forms.WebBrowser
            ieMajor = b.Version.Major
        End Using
        ' For example, a major version of 9 shows the message and returns with no form opened,
        ' though the caller's vault data stays in place. Versions 10 and 11 go on.
        If (ieMajor <= 9) Then
            System.Windows.Forms.MessageBox.Show("Вы используете устаревшую версию браузера. Для того, чтобы использовать сервис, необходима версия не ранее IE10", "Помощник арбитражного управляющего", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If
        ' One browser form is kept in ArbitrController and reused. A new form, which runs actionName, is opened
        ' only when none exists or the old one was disposed. Otherwise the open form is just shown
        ' again.
        If IsNothing(ArbitrController.brwsrForm) Then
            ArbitrController.OpenFormWithAction(actionName)
        Else
            If ArbitrController.brwsrForm.IsDisposed Then
                ArbitrController.OpenFormWithAction(actionName)
            Else
                ArbitrController.brwsrForm.Show()
            End If
        End If
    End Sub


    'Отчет временного управляющего о своей деятельности.
    Public Sub ArbitrVUReport(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)
        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow

        ' All four lookups run before the vault is touched, so a missing row throws and leaves the
        ' vault's previous contents as they were. The contact row is the court, because its
        ' lastname becomes CourtName in AddAuInfoData.
        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)
        ' Clearing before AddAuInfoData keeps keys from an earlier filing out of this one, such as
        ' another procedure's AuType_ApplicantName. Clearing any later would wipe the data just
        ' added.
        ParamsVault.Instance.Clear()

        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)
        AddAuthData(manRow)
        ParamsVault.Instance.AddData("appealName", "Отчет о деятельности временного управляющего")
        'Поставим тип ВУ
        ParamsVault.Instance.AddData("AuType", 3)

        ' Runs the same action as the competitive-manager reports. This filing differs from them
        ' only through appealName and AuType 3.
        ActForArbitr("Отчет конкурсного управляющего о своей деятельности.")

    End Sub

    '5	Подать иной документ 
    Public Sub PostCreditorsMeetingMsg(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)
        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow
        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)

        ParamsVault.Instance.Clear()
        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)
        AddAuthData(manRow)
        ParamsVault.Instance.AddData("appealName", "Протокол собрания кредиторов")
        'Поставим тип сообщения о собрании кредиторов
        ParamsVault.Instance.AddData("AuType", 5)
        'Тип заявителя по процедуре
        Select Case manPRow.p_shortname.ToLower
            Case "КП".ToLower
                ParamsVault.Instance.AddData("AuType_ApplicantName", 0)

            Case "Н".ToLower
                ParamsVault.Instance.AddData("AuType_ApplicantName", 1)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType_ApplicantName", 2)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType_ApplicantName", 0)

        End Select

        ' Uses the same action as PostOtherDocument. Here the fixed AuType 5 and the
        ' meeting-protocol appealName set the two apart.
        ActForArbitr("Подать иной документ")


    End Sub

    Public Sub PostOtherDocument(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)


        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow
        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)

        ParamsVault.Instance.Clear()
        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)
        AddAuthData(manRow)
        ParamsVault.Instance.AddData("appealName", "Произвольный документ")

        'Тип управляющего и заявителя по процедуре
        Select Case manPRow.p_shortname.ToLower
            Case "КП".ToLower
                ParamsVault.Instance.AddData("AuType", 0)
                ParamsVault.Instance.AddData("AuType_ApplicantName", 0)

            Case "Н".ToLower
                ParamsVault.Instance.AddData("AuType", 1)
                ParamsVault.Instance.AddData("AuType_ApplicantName", 1)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType", 2)
                ParamsVault.Instance.AddData("AuType_ApplicantName", 2)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType", 0)
                ParamsVault.Instance.AddData("AuType_ApplicantName", 0)

        End Select

        ActForArbitr("Подать иной документ")


    End Sub

    ''' <remarks>Отчет об использовании денежных средствах должника</remarks>
    Public Sub ServiceArbitrKPFinReport(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)
        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow

        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)
        ParamsVault.Instance.Clear()

        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)
        AddAuthData(manRow)
        ParamsVault.Instance.AddData("appealName", "Отчет об использовании денежных средств должника")
        'Поставим тип КП
        ParamsVault.Instance.AddData("AuType", 0)

        ' Same action and AuType 0 as PostKPReport. The two filings differ only in the appealName
        ' text.
        ActForArbitr("Отчет конкурсного управляющего о своей деятельности.")

    End Sub

    Public Sub ArbitreAppInvalidationTransaction(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)

        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow

        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)
        ParamsVault.Instance.Clear()

        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)

        AddAuthData(manRow)
        ' The trailing spaces in this appealName are stored as written. The action name below has
        ' no trailing spaces.
        ParamsVault.Instance.AddData("appealName", "Заявление о признании сделки недействительной  ")

        'Тип управляющего по процедуре
        Select Case manPRow.p_shortname.ToLower
            Case "КП".ToLower
                ParamsVault.Instance.AddData("AuType", 0)

            Case "Н".ToLower
                ParamsVault.Instance.AddData("AuType", 1)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType", 2)

            Case "Ву".ToLower
                ParamsVault.Instance.AddData("AuType", 0)

        End Select

        ActForArbitr("Заявление о признании сделки недействительной")

    End Sub

    ''' <summary>
    ''' Writes only non-null fields, so a missing value leaves its key absent rather than empty.
    ''' That is why callers Clear the vault first. The court's lastname feeds CourtName and the
    ''' procedure's verdict_id feeds CourtNumber.
    ''' </summary>
    Public Sub AddAuInfoData(ByVal Manager As ManagerDS.ManagerRow, ByVal Contact As ContactDS.ContactRow, ByVal Deptor As DeptorDS.DeptorRow, procRow As ManagerProcedureDS.ManagerProcedureRow)
        If Not Contact.IslastnameNull Then
            ParamsVault.Instance.AddData("CourtName", Contact.lastname)
        End If

        If Not Manager.IslastnameNull Then
            ParamsVault.Instance.AddData("LastName", Manager.lastname)
        End If
        If Not Manager.IsfirstnameNull Then
            ParamsVault.Instance.AddData("FirstName", Manager.firstname)
        End If
        If Not Manager.IsmiddlenameNull Then
            ParamsVault.Instance.AddData("MiddleName", Manager.middlename)
        End If

        If Not Manager.IsfaxNull Then
            ParamsVault.Instance.AddData("fax", Manager.fax)
        End If

        If Not Manager.IsphoneNull Then
            ParamsVault.Instance.AddData("Phone", Manager.phone)
        End If

        If Not Manager.IscelphoneNull Then
            ParamsVault.Instance.AddData("Cellphone", Manager.celphone)
        End If

        If Not Manager.IsemailNull Then
            ParamsVault.Instance.AddData("email", Manager.email)
        End If

        If Not Deptor.IsnameNull Then
            ParamsVault.Instance.AddData("DeptorName", Deptor.name)
        End If

        If Not procRow.Isverdict_idNull Then
            ParamsVault.Instance.AddData("CourtNumber", procRow.verdict_id)
        End If

        'если поле заполнено, то должно быть коректно
        If (Manager.Issro_address_jsonNull Or Manager.Iscorresp_address_jsonNull) Then
            Alert.Info(Nothing, "Для подстановки адресов на сайте my.arbitr.ru заполните их в свойствах АУ в новом формате.")
        Else
            ' Reached only when both JSON columns are non-null. An address that parses but whose
            ' readable form is blank after Trim still triggers the same warning.
            If (New ExtendedAddress(Manager.corresp_address_json).ToReadblestring.Trim = String.Empty) Or (New ExtendedAddress(Manager.sro_address_json).ToReadblestring.Trim = String.Empty) Then Alert.Info(Nothing, "Для подстановки адресов на сайте my.arbitr.ru заполните их в свойствах АУ в новом формате.")
        End If

        'Формируем Адрес СРО   
        If Not Manager.Issro_address_jsonNull Then
            Dim sro_address_Exd As New ExtendedAddress(Manager.sro_address_json.ToString)
            ' Region, street, city and district are objects, so they are checked for Nothing
            ' before their text is read. House, corps, office and zipcode are strings compared
            ' with <>. VB treats Nothing as equal to String.Empty there, so a Nothing part is
            ' skipped as well.
            If Not sro_address_Exd.субъект Is Nothing AndAlso sro_address_Exd.субъект.text <> String.Empty Then ParamsVault.Instance.AddData("sro_region", sro_address_Exd.субъект.text)
            If Not sro_address_Exd.улица Is Nothing AndAlso sro_address_Exd.улица.text <> String.Empty Then ParamsVault.Instance.AddData("sro_street", sro_address_Exd.улица.text)
            If Not sro_address_Exd.город Is Nothing AndAlso sro_address_Exd.город.text <> String.Empty Then ParamsVault.Instance.AddData("sro_city", sro_address_Exd.город.text)
            If Not sro_address_Exd.район Is Nothing AndAlso sro_address_Exd.район.text <> String.Empty Then ParamsVault.Instance.AddData("sro_district", sro_address_Exd.район.text)
            If sro_address_Exd.дом <> String.Empty Then ParamsVault.Instance.AddData("sro_house", sro_address_Exd.дом)
            If sro_address_Exd.корпус <> String.Empty Then ParamsVault.Instance.AddData("sro_corps", sro_address_Exd.корпус)
            If sro_address_Exd.квартира <> String.Empty Then ParamsVault.Instance.AddData("sro_office", sro_address_Exd.квартира)
            If sro_address_Exd.индекс <> String.Empty Then ParamsVault.Instance.AddData("sro_zipcode", sro_address_Exd.индекс)
        End If
        'Формируем корр. адрес   
        If Not Manager.Iscorresp_address_jsonNull Then
            ' Same parsing as the SRO block, but every key gets the correspndnc_ prefix. The local
            ' name is reused for the correspondence address.
            Dim sro_address_Exd As New ExtendedAddress(Manager.corresp_address_json.ToString)
            If Not sro_address_Exd.субъект Is Nothing AndAlso sro_address_Exd.субъект.text <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_region", sro_address_Exd.субъект.text)
            If Not sro_address_Exd.улица Is Nothing AndAlso sro_address_Exd.улица.text <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_street", sro_address_Exd.улица.text)
            If Not sro_address_Exd.город Is Nothing AndAlso sro_address_Exd.город.text <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_city", sro_address_Exd.город.text)
            If Not sro_address_Exd.район Is Nothing AndAlso sro_address_Exd.район.text <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_district", sro_address_Exd.район.text)
            If sro_address_Exd.дом <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_house", sro_address_Exd.дом)
            If sro_address_Exd.корпус <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_corps", sro_address_Exd.корпус)
            If sro_address_Exd.квартира <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_office", sro_address_Exd.квартира)
            If sro_address_Exd.индекс <> String.Empty Then ParamsVault.Instance.AddData("correspndnc_zipcode", sro_address_Exd.индекс)
        End If


        ' SignerName is added only when all three name parts are non-null. If any one is missing,
        ' the key is absent.
        If Not Manager.IslastnameNull And Not Manager.IsmiddlenameNull And Not Manager.IsfirstnameNull Then
            ParamsVault.Instance.AddData("SignerName", StringUtils.FullName(Manager.firstname, Manager.middlename, Manager.lastname))
        End If
    End Sub
    ''' <remarks>Отчет конкурсного управляющего</remarks>
    Public Sub PostKPReport(ByVal ManagerId As Guid, ProcedureID As Guid, ByVal DebtorId As Guid)
        Dim manRow As ManagerDS.ManagerRow
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim DebtorRow As DeptorDS.DeptorRow
        Dim contactRow As ContactDS.ContactRow
        manRow = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)

        manPRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
        DebtorRow = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)
        ParamsVault.Instance.Clear()

        AddAuInfoData(manRow, contactRow, DebtorRow, manPRow)
        AddAuthData(manRow)
        ParamsVault.Instance.AddData("appealName", "Отчет конкурсного управляющего о своей деятельности")

        'Поставим тип КП
        ParamsVault.Instance.AddData("AuType", 0)

        ActForArbitr("Отчет конкурсного управляющего о своей деятельности.")


    End Sub

    ''' <summary>
    ''' Заявление физического лица о его банкротстве
    ''' </summary>
    Public Sub StatementPhysicalBankruptcy(ByVal manProcId As Guid, ByVal actionsBankruptcy As IArbitrActions)
        Dim manPRow As ManagerProcedureDS.ManagerProcedureRow
        Dim manRow As ManagerDS.ManagerRow
        Dim contactRow As ContactDS.ContactRow
        ' Finds the procedure by its own id, then the manager through its manager_id, unlike the
        ' other methods, which receive manager and debtor ids. No debtor row is loaded; debtor
        ' data comes from actionsBankruptcy.
        manPRow = BO.ManagerProcedureBO.GetByManProcId(manProcId, Nothing).ManagerProcedure(0)
        contactRow = BO.ContactBO.GetById(manPRow.contact_id, Nothing).Contact(0)
        ' Clearing before actionsBankruptcy.AddData means whatever that implementation stores
        ' survives. CourtName and SignerName are written after it.
        ParamsVault.Instance.Clear()

        manRow = BO.ManagerBO.GetById(manPRow.manager_id, Nothing).Manager(0)
        AddAuthData(manRow)

        actionsBankruptcy.AddData()
        ' These values are read without the null checks AddAuInfoData uses. Reading a null column
        ' through a typed row property throws, so this path needs the court's lastname and all
        ' three manager name parts filled in.
        ParamsVault.Instance.AddData("CourtName", contactRow.lastname)
        ParamsVault.Instance.AddData("SignerName", StringUtils.FullName(manRow.firstname, manRow.middlename, manRow.lastname))

        ActForArbitr("Заявление физического лица о его банкротстве.")


    End Sub

    ''' <summary>The address of the case's card on the court site.</summary>
    Public Function CaseCardAddress(verict_def_id As String) As String
        ' The path is appended straight after ALinkArbitr with no separator, so the setting must
        ' end where "Card" can follow it.
        Dim startstringBuidler As New System.Text.StringBuilder()
        startstringBuidler.Append(Settings.Instance.ALinkArbitr)
        startstringBuidler.Append("Card?number=")
        ' Nothing becomes an empty number, giving a link ending in "Card?number=".
        ' EscapeDataString percent-encodes reserved and non-ASCII characters. For example,
        ' "А40-1/20" with a Cyrillic А becomes "%D0%9040-1%2F20".
        startstringBuidler.Append(Uri.EscapeDataString(If(verict_def_id, String.Empty)))
        Return startstringBuidler.ToString
    End Function

    Public Sub OpenPageOfActOnArbitr(verict_def_id As String)

        Dim DocFullName As String = System.Windows.Forms.Application.ExecutablePath
        Dim startstring As String

        startstring = CaseCardAddress(verict_def_id)

        Try
            ' Opens the link in the shell's default handler. On any exception it logs the URL and
            ' falls back to starting iexplore.exe with the same link. A failure of that fallback
            ' is not caught here and reaches the caller.
            WinAPIWrapper.ShellExecute(startstring)
        Catch even As Exception
            Logger.Error(Convert.ToString("Error 2 goto url from LetterEdit for url ") + startstring, even)
            System.Diagnostics.Process.Start("iexplore.exe", startstring)
        End Try

    End Sub
End Module
End Namespace
