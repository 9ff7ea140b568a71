' Prepares form data for bankruptcy-register messages (the strings name ЕФРСБ) and opens a browser
' form that runs a named action with that data. Each entry point loads the manager and debtor rows
' by id, and for most messages the procedure row. It then builds a new ActionController through
' InitializeActionController and writes key/value pairs into its ParamsVault through SetAuthData,
' SetCaseAndInnData, AddDeptorDataToEfirLib and its own AddData calls. Every entry point ends with
' OpenFormOrSendActToBrowserForm. The controller and the form are module-level state shared by all
' calls, so the controller must exist before any vault write. GetLotInfo turns bidding JSON into
' the auction notice text that PostTradeMessage sends.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports GALRIRIX.EfirLib
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop
    Public Module Efir
        ''' <summary>
        ''' Survives between calls, so every message type reuses one form while it stays open and
        ''' titled.
        ''' </summary>
        Private CurrentBrowserForm As BrowserForm
        ''' <summary>
        ''' Replaced at the start of each entry point. SetAuthData, SetCaseAndInnData and
        ''' AddDeptorDataToEfirLib write into whatever controller this holds. Called before
        ''' InitializeActionController, they would write into the previous call's controller, or hit
        ''' Nothing on the very first call.
        ''' </summary>
        Private actionCntrl As ActionController

        ''' <summary>
        ''' Prepares only a login to the site. The vault is cleared right after the controller is
        ''' built, so it ends up holding nothing but login and password.
        ''' </summary>
        Public Sub EfirAuth(ByVal ManagerId As System.Guid, ByVal DebtorId As Guid)
            ' Only the first returned row is used. If the lookup returns no rows, indexing row 0
            ' of the typed table throws before any controller is built.
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            ' The debtor is loaded here only so that its INN can choose the action configuration.
            ' No debtor fields are written to the vault on this path.
            InitializeActionController(curDeptor.inn)
            actionCntrl.ParamsVault.ClearVault()
            SetAuthData(curManager)
            OpenFormOrSendActToBrowserForm("Вход на сайт ЕФРСБ от имени пользователя")
        End Sub

        Private Sub InitializeActionController(ByVal inn As String)
            ' A 12-digit INN takes the person's configuration. Any other INN, an empty one among
            ' them, takes the legal-person configuration, as EfirAuth does without a debtor.
            Select Case inn.Length
                Case 12
                    actionCntrl = New ActionController("ActionConfigPhysical.xml")
                Case Else
                    actionCntrl = New ActionController("ActionConfig.xml")
            End Select
        End Sub

        Private Sub OpenFormOrSendActToBrowserForm(ByVal actionName As String)
            ' A single browser form is shared by every message type. A new form is opened only
            ' when none exists, it was closed, or its Text is empty. Otherwise the existing form is just shown and
            ' focused, and actionName is not passed to it.
            If CurrentBrowserForm Is Nothing Then
                CurrentBrowserForm = actionCntrl.OpenFormWithAction(actionName)
            ElseIf CurrentBrowserForm.IsDisposed OrElse CurrentBrowserForm.Text = String.Empty Then
                CurrentBrowserForm = actionCntrl.OpenFormWithAction(actionName)
            Else
                CurrentBrowserForm.Show()
                CurrentBrowserForm.Focus()
            End If
        End Sub

        ''' <summary>
        ''' Fills the creditors' meeting notice. It combines debtor data, case number, credentials,
        ''' the meeting, registration and examination times and places, the court decree, and an
        ''' agenda text built from the assembly.
        ''' </summary>
        Public Sub AssemblyMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            InitializeActionController(curDeptor.inn)
            ' The vault is cleared before any AddData, so keys left over from an earlier message
            ' cannot reach this form.
            actionCntrl.ParamsVault.ClearVault()
            ' Debtor data is written before SetCaseAndInnData. Both write "inn", and both take it
            ' from the same debtor id, so the value is the same in either order.
            AddDeptorDataToEfirLib(DebtorId)
            SetCaseAndInnData(curDeptor, procRow)

            ' Writes the same two keys that SetAuthData writes, inline instead of through that
            ' method.
            actionCntrl.ParamsVault.AddData("login", curManager.efir_login)
            actionCntrl.ParamsVault.AddData("password", curManager.efir_pswd)
            ' The date and the time travel as separate keys. Date keeps the day with a midnight
            ' time, and ToShortTimeString formats the time in the current culture.
            actionCntrl.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date)
            actionCntrl.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString)
            ' Regex.Replace removes every run of six digits followed by a comma and an optional
            ' space. So "NNNNNN, rest of address" becomes "rest of address".
            actionCntrl.ParamsVault.AddData("MeetingPlace", Regex.Replace(curAssembly.АдресСобрания.полныйАдрес, "\d{6}\,\s?", ""))
            actionCntrl.ParamsVault.AddData("RegistrationDate", curAssembly.AssemblyRegBegin.Date)
            actionCntrl.ParamsVault.AddData("RegistrationTimeBegin", curAssembly.AssemblyRegBegin.ToShortTimeString)
            actionCntrl.ParamsVault.AddData("RegistrationTimeEnd", curAssembly.AssemblyRegEnd.ToShortTimeString)
            ' Registration uses the same meeting address, with the same six-digit cleanup.
            actionCntrl.ParamsVault.AddData("RegistrationPlace", Regex.Replace(curAssembly.АдресСобрания.полныйАдрес, "\d{6}\,\s?", ""))
            actionCntrl.ParamsVault.AddData("ExaminationDate", curAssembly.AssemblyDocBegin.Date)
            actionCntrl.ParamsVault.AddData("ExaminationTimeBegin", curAssembly.AssemblyDocBegin.ToShortTimeString)
            actionCntrl.ParamsVault.AddData("ExaminationTimeEnd", curAssembly.AssemblyDocEnd.ToShortTimeString)
            ' Examination of materials uses a separate address property, cleaned the same way.
            actionCntrl.ParamsVault.AddData("ExaminationPlace", Regex.Replace(curAssembly.АдресОзнакомленияСМатериалами.полныйАдрес, "\d{6}\,\s?", ""))
            actionCntrl.ParamsVault.AddData("DecreeType", procRow.p_readablename)
            actionCntrl.ParamsVault.AddData("DecreeDate", procRow.procedure_start.Date)
            actionCntrl.ParamsVault.AddData("Annotation", curAssembly.GetMessageAgenda(procRow, curManager, curDeptor))
            ' MessageType names the message kind for the form. The action name passed below is a
            ' different string.
            actionCntrl.ParamsVault.AddData("MessageType", "Сообщение о собрании кредиторов")
            actionCntrl.ParamsVault.AddData("ManagerPostAddress", curManager.c_address)
            OpenFormOrSendActToBrowserForm("Заполнение сообщения на ЕФРСБ о собрании кредиторов")
        End Sub

        ''' <summary>
        ''' Writes the case number from verdict_id and the debtor INN. Every message path except
        ''' EfirAuth and CreateNewDeptor calls it after the controller has been built.
        ''' </summary>
        Sub SetCaseAndInnData(ByVal Deptor As Data.DeptorDS.DeptorRow, ByVal procRow As Data.ManagerProcedureDS.ManagerProcedureRow)
            actionCntrl.ParamsVault.AddData("CaseNumber", procRow.verdict_id)
            actionCntrl.ParamsVault.AddData("inn", Deptor.inn)
        End Sub

        ''' <summary>
        ''' Fills the notice that a creditor's claim was received. This path does not call
        ''' ClearVault, so it writes onto the vault of the freshly built controller as it stands.
        ''' </summary>
        Sub PostDemandMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal ClaimID As Guid, ByVal ContactID As Guid)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            Dim claimRow = BO.CreditorClaimBO.GetById(ClaimID, Nothing).CreditorClaim(0)
            Dim contactRow = BO.ContactBO.GetById(ContactID, Nothing).Contact(0)
            InitializeActionController(curDeptor.inn)
            SetAuthData(curManager)
            SetCaseAndInnData(curDeptor, procRow)
            AddDeptorDataToEfirLib(DebtorId)

            ' Nullable contact and claim columns are written only when set. A null leaves the key
            ' out of the vault rather than writing an empty value.
            If contactRow.IsinnNull = False Then
                actionCntrl.ParamsVault.AddData("CreditorINN", contactRow.inn)
            End If

            If claimRow.Isclaim_sumNull = False Then
                actionCntrl.ParamsVault.AddData("SumDemand", claimRow.claim_sum)
            End If

            If claimRow.IsreasonNull = False Then
                actionCntrl.ParamsVault.AddData("DemandReson", claimRow.reason)
            End If

            If contactRow.IsogrnNull = False Then
                actionCntrl.ParamsVault.AddData("CreditorOGRN", contactRow.ogrn)
            End If
            ' The demand text is built from the procedure, claim and contact rows whether or not
            ' the optional columns above were null.
            actionCntrl.ParamsVault.AddData("MessageTextDemand", BO.CreditorClaimBO.GetMessageDemand(procRow, claimRow, contactRow))
            actionCntrl.ParamsVault.AddData("MessageType", "Уведомление о получении требования кредитора")
            OpenFormOrSendActToBrowserForm("Уведомление о получении требования кредитора")
        End Sub

        ''' <summary>
        ''' Сообщение о результатах проведения собрания кредиторов
        ''' </summary>
        ''' <param name="curAssembly">Собрание кредиторов</param>
        ''' <param name="managerId">Арбитражный управляющий</param>
        ''' <param name="procedureID">Процедура банкротства</param>
        ''' <param name="debtorId">Должник</param>
        Public Sub AssemlbyResultMessage(ByVal curAssembly As AssemblyAdapter, ByVal managerId As System.Guid, ByVal procedureID As Guid, ByVal debtorId As Guid)
            Dim curManager As Data.ManagerDS.ManagerRow = BO.ManagerBO.GetById(managerId, Nothing).Manager(0)
            Dim proc As Data.ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetById(managerId, procedureID, debtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor As Data.DeptorDS.DeptorRow = BO.DeptorBO.GetById(debtorId, Nothing).Deptor(0)
            ' The result text is built from the rows before the controller exists, so it does not
            ' depend on anything in the vault.
            Dim message As String = curAssembly.GetMessageCredClaimResult(proc, curManager, curDeptor)

            InitializeActionController(curDeptor.inn)
            SetAuthData(curManager)
            SetCaseAndInnData(curDeptor, proc)
            AddDeptorDataToEfirLib(debtorId)
            actionCntrl.ParamsVault.AddData("MessageType", "Сообщение о результате проведения СК")
            actionCntrl.ParamsVault.AddData("MessageTextMResult", message)
            OpenFormOrSendActToBrowserForm("Результат проведения собрания кредиторов")
        End Sub

        ''' <summary>
        ''' Fills the trade notice. jsonBidding, when given, replaces the procedure's stored
        ''' biddings with one bidding object.
        ''' </summary>
        Sub PostTradeMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, Optional jsonBidding As String = "")
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim curProcedure = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            InitializeActionController(curDeptor.inn)
            SetAuthData(curManager)
            SetCaseAndInnData(curDeptor, curProcedure)
            AddDeptorDataToEfirLib(DebtorId)

            Dim lotInfo As String = String.Empty
            Dim biddingObject As Object = New Object
            If jsonBidding.Equals(String.Empty) Then
                Dim oSerial As New System.Web.Script.Serialization.JavaScriptSerializer()
                Dim objElement As Object = oSerial.DeserializeObject(curProcedure.json_biddings)
                ' With no JSON argument, the procedure's stored json_biddings is read and only its
                ' first element is used. A null result or an empty array gives Nothing, which
                ' selects the placeholder branches below and in GetLotInfo.
                biddingObject = If(objElement Is Nothing OrElse objElement.Length = 0, Nothing, objElement(0))
            Else
                Dim oSerial As New System.Web.Script.Serialization.JavaScriptSerializer()
                ' Later code calls ContainsKey and reads keys on this value, so the argument has
                ' to deserialize to a JSON object (a dictionary), not an array.
                biddingObject = oSerial.DeserializeObject(jsonBidding)
            End If

            ' lotInfo is still empty here, so GetLotInfo's result is the whole notice text. The
            ' manager's constructed address becomes the fallback viewing place for lots that name
            ' no address of their own.
            lotInfo = GARTARO.Interop.Efir.GetLotInfo(biddingObject, lotInfo, Common.StringUtils.Address(curManager.a_index, curManager.a_region, curManager.a_city, curManager.a_address, Common.StringUtils.AddressForm.Construct))
            ' The assembled lot text is handed to GetTradeMessageForEfir together with the
            ' procedure row to form the TradeMessage value.
            actionCntrl.ParamsVault.AddData("TradeMessage", BO.ManagerProcedureBO.GetTradeMessageForEfir(curProcedure, lotInfo, False))
            actionCntrl.ParamsVault.AddData("TradeRuleMessage", BO.ManagerProcedureBO.GetTradeRuleMessage)
            If biddingObject IsNot Nothing Then
                ' If evaluates only the branch it chooses, so biddingObject(key) is read only
                ' when ContainsKey is True.
                Dim dateBeginFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_приёма_заявок"), biddingObject("Начало_приёма_заявок"), Nothing)
                Dim dateEndFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Окончание_приёма_заявок"), biddingObject("Окончание_приёма_заявок"), Nothing)
                Dim tradeStart As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_торгов"), biddingObject("Начало_торгов"), Nothing)
                Dim eTp As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("ЭТП"), biddingObject("ЭТП"), Nothing)
                ' These dates and times are copied from the JSON as they are. GetLotInfo, by
                ' contrast, reformats dates through Common.Util.GetDate for the notice text.
                actionCntrl.ParamsVault.AddData("DateBeginFilling", If(dateBeginFilling IsNot Nothing AndAlso dateBeginFilling.ContainsKey("дата"), dateBeginFilling("дата"), String.Empty))
                actionCntrl.ParamsVault.AddData("TimeBeginFilling", If(dateBeginFilling IsNot Nothing AndAlso dateBeginFilling.ContainsKey("время"), dateBeginFilling("время"), String.Empty))
                actionCntrl.ParamsVault.AddData("DateEndFilling", If(dateEndFilling IsNot Nothing AndAlso dateEndFilling.ContainsKey("дата"), dateEndFilling("дата"), String.Empty))
                actionCntrl.ParamsVault.AddData("TimeEndFilling", If(dateEndFilling IsNot Nothing AndAlso dateEndFilling.ContainsKey("время"), dateEndFilling("время"), String.Empty))
                actionCntrl.ParamsVault.AddData("AuctionDate", If(tradeStart IsNot Nothing AndAlso tradeStart.ContainsKey("дата"), tradeStart("дата"), String.Empty))
                actionCntrl.ParamsVault.AddData("AuctionTime", If(tradeStart IsNot Nothing AndAlso tradeStart.ContainsKey("время"), tradeStart("время"), String.Empty))
                If eTp IsNot Nothing Then
                    ' The ETP id is shifted up by one, so an id of 0 is sent as 1 and 2 as 3. The
                    ' value 0 is kept for "no ETP" in both branches.
                    actionCntrl.ParamsVault.AddData("AuctionLocation", eTp("id") + 1)
                Else
                    actionCntrl.ParamsVault.AddData("AuctionLocation", 0)
                End If
                ' Лоты is read without a ContainsKey check, so a bidding object without that key
                ' stops here. The lot list goes to the form re-serialized as a JSON string.
                actionCntrl.ParamsVault.AddData("AuctionLot", New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(biddingObject("Лоты")))
            Else
                ' With no bidding data, the same set of keys is still written, with empty strings,
                ' AuctionLocation 0 and an empty AuctionLot.
                actionCntrl.ParamsVault.AddData("DateBeginFilling", String.Empty)
                actionCntrl.ParamsVault.AddData("TimeBeginFilling", String.Empty)
                actionCntrl.ParamsVault.AddData("DateEndFilling", String.Empty)
                actionCntrl.ParamsVault.AddData("TimeEndFilling", String.Empty)
                actionCntrl.ParamsVault.AddData("AuctionDate", String.Empty)
                actionCntrl.ParamsVault.AddData("AuctionTime", String.Empty)
                actionCntrl.ParamsVault.AddData("AuctionLocation", 0)
                actionCntrl.ParamsVault.AddData("AuctionLot", String.Empty)
            End If

            actionCntrl.ParamsVault.AddData("MessageType", "Сообщение о проведении торгов")
            OpenFormOrSendActToBrowserForm("Проведение торгов")
        End Sub

        ''' <summary>
        ''' Writes the manager's site login and password under "login" and "password" into the
        ''' current controller.
        ''' </summary>
        Public Sub SetAuthData(ByVal Manager As Data.ManagerDS.ManagerRow)
            actionCntrl.ParamsVault.AddData("login", Manager.efir_login)
            actionCntrl.ParamsVault.AddData("password", Manager.efir_pswd)
        End Sub

        ''' <summary>
        ''' Fills the notice about the court act that opened the procedure. It sends the decree type
        ''' and date, a generated text, and the court name.
        ''' </summary>
        Sub PostEfirMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            ' The whole contact table for the procedure's contact_id is kept here. Row 0 is taken
            ' only when the court name is read below.
            Dim ContactRow = BO.ContactBO.GetById(procRow.contact_id, Nothing)

            InitializeActionController(curDeptor.inn)
            AddDeptorDataToEfirLib(DebtorId)
            SetAuthData(curManager)
            SetCaseAndInnData(curDeptor, procRow)

            actionCntrl.ParamsVault.AddData("DecreeType", procRow.p_readablename)
            actionCntrl.ParamsVault.AddData("DecreeDate", procRow.procedure_start.Date)
            actionCntrl.ParamsVault.AddData("MessageText", BO.ManagerProcedureBO.GetProcedureMessageForEfir(procRow))
            ' The court name is taken from the contact's lastname column.
            actionCntrl.ParamsVault.AddData("Court", ContactRow.Contact(0).lastname)
            actionCntrl.ParamsVault.AddData("MessageType", "Сообщение о введении процедуры")
            OpenFormOrSendActToBrowserForm("Заполнение сообщения на ЕФРСБ о судебном акте")
        End Sub

        ''' <summary>
        ''' Prepares the action that adds a debtor on the site. The vault is cleared and then holds
        ''' only credentials and debtor data.
        ''' </summary>
        Public Sub CreateNewDeptor(ByVal ManagerId As System.Guid, ByVal DeptorId As Guid, ByVal ProcedureID As Guid)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim curdeptor = BO.DeptorBO.GetById(DeptorId, Nothing).Deptor(0)

            InitializeActionController(curdeptor.inn)

            actionCntrl.ParamsVault.ClearVault()
            SetAuthData(curManager)
            AddDeptorDataToEfirLib(DeptorId)
            OpenFormOrSendActToBrowserForm("Добавить должника")
        End Sub

        ''' <summary>
        ''' Loads the debtor row again by id rather than taking one from the caller, then writes its
        ''' names, identifiers, addresses, phone and category into the vault.
        ''' </summary>
        Sub AddDeptorDataToEfirLib(ByVal DebtorID As Guid)
            Dim df As Data.DeptorDS.DeptorDataTable = BO.DeptorBO.GetById(DebtorID, Nothing).Deptor
            Dim deptorRow As Data.DeptorDS.DeptorRow = df(0)
            Dim urAdress As String
            ' ", " is placed between city and street only when both are non-empty. So "A" and "B"
            ' give "A, B", while "A" and "" give "A".
            If String.IsNullOrEmpty(deptorRow.city) Or String.IsNullOrEmpty(deptorRow.a_address) Then
                urAdress = deptorRow.city & deptorRow.a_address
            Else
                urAdress = deptorRow.city & ", " & deptorRow.a_address
            End If
            Dim pstAdress As String
            ' The postal address is joined the same way from city2 and a_address2.
            If String.IsNullOrEmpty(deptorRow.city2) Or String.IsNullOrEmpty(deptorRow.a_address2) Then
                pstAdress = deptorRow.city2 & deptorRow.a_address2
            Else
                pstAdress = deptorRow.city2 & ", " & deptorRow.a_address2
            End If
            Dim phone As String = String.Empty
            ' With a code, the phone becomes "(C) P". Without a code, it is the bare number.
            If String.IsNullOrEmpty(deptorRow.phone_code) = False Then
                phone = "(" & deptorRow.phone_code & ") " & deptorRow.phone
            Else
                phone = deptorRow.phone
            End If

            Dim post_index As String
            ' Null parts become "" before GetFullAddress joins index, region, city and street.
            ' This full string is what is sent as "Address".
            post_index = StringUtils.GetFullAddress(IIf(deptorRow.Ispost_indexNull, "", deptorRow.post_index), _
                                                IIf(deptorRow.Isregion1Null, "", deptorRow.region1), _
                                                IIf(deptorRow.IscityNull, "", deptorRow.city), _
                                                IIf(deptorRow.Isa_addressNull, "", deptorRow.a_address))
            ' Any INN longer than nine characters takes the parsed-name branch, and that includes
            ' the 10-digit and the 12-digit INN. The separate last_name,
            ' first_name and middle_name columns are read only for shorter INNs.
            If deptorRow.inn.Length > 9 Then
                Dim arrFio As String() = StringUtils.GetFioAndType(deptorRow.name)
                ' Names are written only when the parse gives exactly four parts: type, last,
                ' first and middle name. Any other count writes none of these keys.
                If arrFio.Length = 4 Then
                    actionCntrl.ParamsVault.AddData("PhyzDeptorType", arrFio(0))
                    actionCntrl.ParamsVault.AddData("LastName", arrFio(1))
                    actionCntrl.ParamsVault.AddData("FirstName", arrFio(2))
                    actionCntrl.ParamsVault.AddData("MiddleName", arrFio(3))
                End If
            Else
                If deptorRow.Islast_nameNull = False Then
                    actionCntrl.ParamsVault.AddData("LastName", deptorRow.last_name)
                End If
                If deptorRow.Isfirst_nameNull = False Then
                    actionCntrl.ParamsVault.AddData("FirstName", deptorRow.first_name)
                End If
                If deptorRow.Ismiddle_nameNull = False Then
                    actionCntrl.ParamsVault.AddData("MiddleName", deptorRow.middle_name)
                End If
            End If

            ' Optional personal fields are written only when their column is not null, so absent
            ' data leaves the key out.
            If deptorRow.IssnilsNull = False Then
                actionCntrl.ParamsVault.AddData("Snils", deptorRow.snils)
            End If
            If deptorRow.Isa_addressNull = False Then
                ' The Address key is gated on a_address alone, though its value also holds the
                ' index, region and city.
                actionCntrl.ParamsVault.AddData("Address", post_index)
            End If
            If deptorRow.Isplace_birthNull = False Then
                actionCntrl.ParamsVault.AddData("PlaceBirth", deptorRow.place_birth)
            End If
            If deptorRow.Isdate_birthNull = False Then
                actionCntrl.ParamsVault.AddData("DateBirth", deptorRow.date_birth)
            End If

            ' The keys from here on are written on every call, whatever the INN or nulls.
            actionCntrl.ParamsVault.AddData("inn", deptorRow.inn)
            actionCntrl.ParamsVault.AddData("fullName", deptorRow.fullname)
            actionCntrl.ParamsVault.AddData("ShortName", deptorRow.name)
            actionCntrl.ParamsVault.AddData("Phone", phone)
            actionCntrl.ParamsVault.AddData("urAddress", urAdress)
            actionCntrl.ParamsVault.AddData("ogrn", deptorRow.ogrn)
            ' The OGRN is written under two key spellings, "ogrn" and "Ogrn", with the same value.
            actionCntrl.ParamsVault.AddData("Ogrn", deptorRow.ogrn)
            actionCntrl.ParamsVault.AddData("PostAddress", pstAdress)
            actionCntrl.ParamsVault.AddData("okpo", deptorRow.okpo)
            actionCntrl.ParamsVault.AddData("OrganizationCategory", deptorRow.category)
        End Sub

        ''' <summary>
        ''' Appends the auction notice text to lotInfo and returns it. With a bidding object, it
        ''' writes lots and starting prices, the platform, price-offer start, application window,
        ''' deposits, auction step, closing terms and a viewing place per lot. With Nothing, it
        ''' writes a fixed text of blanks.
        ''' </summary>
        Public Function GetLotInfo(ByVal biddingObject As Object, ByVal lotInfo As String, ByVal managerAddress As String) As String
            lotInfo += "Предметом торгов является следующее имущество: "
            If biddingObject IsNot Nothing Then
                Dim datePreferment As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_приёма_заявок"), biddingObject("Начало_приёма_заявок"), Nothing)
                Dim dateApplicationFilling As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Окончание_приёма_заявок"), biddingObject("Окончание_приёма_заявок"), Nothing)
                Dim tradeStart As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("Начало_торгов"), biddingObject("Начало_торгов"), Nothing)
                Dim eTp As Dictionary(Of String, Object) = If(biddingObject.ContainsKey("ЭТП"), biddingObject("ЭТП"), Nothing)
                ' Лоты is required. Each lot is read as a dictionary and must carry the keys used
                ' in the loops below.
                Dim Lots As Object = biddingObject("Лоты")

                ' Lots are numbered from 1, with "; " between them and ". " after the last. Two
                ' lots give "лот № 1: A, начальная цена продажи: 100 руб.; лот № 2: B, начальная
                ' цена продажи: ________ руб. " when the second price is "".
                For index As Integer = 0 To Lots.Length - 1
                    Dim lot As Dictionary(Of String, Object) = Lots(index)
                    lotInfo += String.Format("лот № {0}: {1}", index + 1, lot("Наименование"))
                    lotInfo += ", начальная цена продажи: "
                    ' Only an empty string takes the blank. A numeric JSON value never equals
                    ' String.Empty, so it is printed through {0}.
                    If lot("Начальная_цена").Equals(String.Empty) Then
                        lotInfo += "________ руб."
                    Else
                        lotInfo += String.Format("{0} руб.", lot("Начальная_цена"))
                    End If
                    If index < Lots.Length - 1 Then
                        lotInfo += "; "
                    Else
                        lotInfo += ". "
                    End If

                Next
                ' An empty lot list gets a fixed two-lot blank. The deposit, step and viewing
                ' loops below then add nothing between their fixed phrases.
                If Lots.Length = 0 Then
                    lotInfo += "лот № 1: _________, начальная цена продажи _____________ руб.; лот № 2: ___________, начальная цена продажи _____________ руб."
                End If

                ' Both operator and url must exist for the four-way choice below. An ETP missing
                ' either key, or no ETP at all, gets the generic blank wording.
                If eTp IsNot Nothing AndAlso eTp.ContainsKey("operator") AndAlso eTp.ContainsKey("url") Then
                    If eTp("operator").Equals(String.Empty) AndAlso eTp("url").Equals(String.Empty) Then
                        lotInfo += " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу: ___________."
                    ElseIf eTp("operator").Equals(String.Empty) Then
                        lotInfo += String.Format(" Аукцион проводится на электронной площадке ___________, размещенной в сети Интернет по адресу: {0}. ", eTp("url"))
                    ElseIf eTp("url").Equals(String.Empty) Then
                        lotInfo += String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: _________. ", eTp("operator"))
                    Else
                        lotInfo += String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: {1}. ", eTp("operator"), eTp("url"))
                    End If
                Else
                    lotInfo += " Аукцион проводится на электронной площадке _________, размещенной на сайте ___________ в сети Интернет, "
                End If

                ' Missing or empty dates and times (and a missing Начало_торгов,
                ' Начало_приёма_заявок or Окончание_приёма_заявок) are printed as "__.__._____"
                ' and "__:__".
                Dim dateTradeStart As String = "__.__._____"
                ' A date is formatted through Common.Util.GetDate with the Dotted format. A time
                ' is inserted exactly as the JSON holds it.
                If tradeStart IsNot Nothing AndAlso tradeStart.ContainsKey("дата") AndAlso tradeStart("дата").Equals(String.Empty) = False Then
                    dateTradeStart = Common.Util.GetDate(tradeStart("дата"), Common.Util.DateFormat.Dotted)
                End If
                Dim timeTradeStart As String = "__:__"
                If tradeStart IsNot Nothing AndAlso tradeStart.ContainsKey("время") AndAlso tradeStart("время").Equals(String.Empty) = False Then
                    timeTradeStart = tradeStart("время")
                End If
                lotInfo += String.Format("Дата и время начала представления предложений о цене: {0} в {1} (здесь и далее по тексту – время московское). ", dateTradeStart, timeTradeStart)

                lotInfo += "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "

                Dim dateFillingStart As String = "__.__._____"
                If datePreferment IsNot Nothing AndAlso datePreferment.ContainsKey("дата") AndAlso datePreferment("дата").Equals(String.Empty) = False Then
                    dateFillingStart = Common.Util.GetDate(datePreferment("дата"), Common.Util.DateFormat.Dotted)
                End If
                ' Despite its name, this variable holds the time from Начало_приёма_заявок, which
                ' fills the application-start slot.
                Dim timeEndFilling As String = "__:__"
                If datePreferment IsNot Nothing AndAlso datePreferment.ContainsKey("время") AndAlso datePreferment("время").Equals(String.Empty) = False Then
                    timeEndFilling = datePreferment("время")
                End If
                Dim dateFillingEnd As String = "__.__._____"
                If dateApplicationFilling IsNot Nothing AndAlso dateApplicationFilling.ContainsKey("дата") AndAlso dateApplicationFilling("дата").Equals(String.Empty) = False Then
                    dateFillingEnd = Common.Util.GetDate(dateApplicationFilling("дата"), Common.Util.DateFormat.Dotted)
                End If
                Dim timeFillingEnd As String = "__:__"
                If dateApplicationFilling IsNot Nothing AndAlso dateApplicationFilling.ContainsKey("время") AndAlso dateApplicationFilling("время").Equals(String.Empty) = False Then
                    timeFillingEnd = dateApplicationFilling("время")
                End If
                lotInfo += String.Format("Дата и время приема заявок на участие в торгах: начало {0} в {1}, окончание {2} в {3}. ", _
                                         dateFillingStart, timeEndFilling, dateFillingEnd, timeFillingEnd)

                lotInfo += " Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "
                lotInfo += "В целях участия в торгах заявитель должен перечислить задаток: "
                ' Each lot's deposit comes in one of three forms. An empty size gives a blank
                ' percent. A unit of "%" gives a percent, so "10" with "%" reads "в размере 10 %
                ' ...". Any other unit prints the size in rubles. Entries are joined with ", " and
                ' the fixed bank-details phrase follows.
                For index As Integer = 0 To Lots.Length - 1
                    Dim Lot As Dictionary(Of String, Object) = Lots(index)
                    If Lot("Размер_задатка").Equals(String.Empty) Then
                        lotInfo += String.Format("лот № {0}: в размере _____ % начальной цены продажи лота", index + 1)
                    ElseIf Lot("Размер_задатка_ед").Equals("%") Then
                        lotInfo += String.Format("лот № {0}: в размере {1} % начальной цены продажи лота", index + 1, Lot("Размер_задатка"))
                    Else
                        lotInfo += String.Format("лот № {0}: в размере {1} руб.", index + 1, Lot("Размер_задатка"))
                    End If

                    If index < Lots.Length - 1 Then
                        lotInfo += ", "
                    End If
                Next
                lotInfo += " по следующим реквизитам: ________. "
                lotInfo += "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет: "
                ' The auction step follows the same three-way rule and separator as the deposit
                ' loop. It reads Шаг_аукциона and Шаг_аукциона_ед.
                For index As Integer = 0 To Lots.Length - 1
                    Dim Lot As Dictionary(Of String, Object) = Lots(index)
                    If Lot("Шаг_аукциона").Equals(String.Empty) Then
                        lotInfo += String.Format("лот № {0}: _____ % от начальной цены продажи лота", index + 1)
                    ElseIf Lot("Шаг_аукциона_ед").Equals("%") Then
                        lotInfo += String.Format("лот № {0}: {1} % от начальной цены продажи лота", index + 1, Lot("Шаг_аукциона"))
                    Else
                        lotInfo += String.Format("лот № {0}: {1} руб.", index + 1, Lot("Шаг_аукциона"))
                    End If

                    If index < Lots.Length - 1 Then
                        lotInfo += ", "
                    End If
                Next
                lotInfo += " Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение пяти дней с даты утверждения протокола конкурсный управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение тридцати дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______."

                lotInfo += " С имуществом "
                For index As Integer = 0 To Lots.Length - 1
                    Dim Lot As Dictionary(Of String, Object) = Lots(index)
                    ' The viewing place is chosen in order. A non-empty Порядок_ознакомления wins,
                    ' then a non-empty Точный_адрес. Otherwise the first estate object decides,
                    ' and with no objects the manager address is used.
                    If Lot("Порядок_ознакомления").Equals(String.Empty) = False Then
                        lotInfo += String.Format("по лоту № {0} можно познакомиться {1}", index + 1, Lot("Порядок_ознакомления"))
                    ElseIf Lot("Точный_адрес").Equals(String.Empty) Then
                        Dim objects As Object = Lot("Объект_конкурсной_массы")
                        If objects IsNot Nothing AndAlso objects.Length > 0 Then
                            Dim [object] As Dictionary(Of String, Object) = objects(0)
                            ' Only objects(0) is checked. Its Группа must equal one of these four
                            ' strings exactly as written to get a blank address. Any other group
                            ' falls back to the manager address.
                            If [object]("Группа").Equals("Земельный участок") OrElse [object]("Группа").Equals("Здания") OrElse [object]("Группа").Equals("Сооружния") OrElse [object]("Группа").Equals("Изолированное помещение") Then
                                lotInfo += String.Format("по лоту № {0} можно познакомиться по адресу: _____________________", index + 1)
                            Else
                                lotInfo += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", index + 1, managerAddress)
                            End If
                        Else
                            lotInfo += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", index + 1, managerAddress)
                        End If

                    Else
                        lotInfo += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", index + 1, Lot("Точный_адрес"))
                    End If
                    If index < Lots.Length - 1 Then
                        lotInfo += ", "
                    End If
                Next
                lotInfo += " по предварительной записи у организатора торгов."

            Else
                ' Without bidding data the whole notice is fixed text with blanks, using
                ' single-rate deposit and step wording instead of per-lot lists.
                lotInfo += "лот № 1: ___________, начальная цена продажи _____________ руб.; лот № 2: ___________, начальная цена продажи _____________ руб."
                lotInfo += " Аукцион проводится на электронной площадке _____________, размещенной в сети Интернет по адресу: _____________. "
                lotInfo += "Дата и время начала представления предложений о цене: __.__._____ г. в __:__ (здесь и далее по тексту – время московское).  "
                lotInfo += "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
                lotInfo += "Дата и время приема заявок на участие в торгах: начало __.__._____ г. в __:__, окончание __.__._____ г. в __:__. "
                lotInfo += "Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "
                lotInfo += "В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: ________. "
                lotInfo += "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет ______ % от начальной цены продажи лота. "
                lotInfo += "Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение пяти дней с даты утверждения протокола конкурсный управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение тридцати дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______. С имуществом, являющимся предметом торгов, можно ознакомиться по адресу __________ по предварительной записи у организатора торгов."
            End If
            ' The incoming lotInfo is kept as a prefix. PostTradeMessage passes an empty string,
            ' so there the result is only the generated text.
            Return lotInfo
        End Function
    End Module
End Namespace
