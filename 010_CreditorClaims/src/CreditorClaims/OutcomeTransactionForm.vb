' Implements the script-facing side of a form that records an outgoing payment (an "outcome"
' transaction) and can turn it into a current claim in the creditor registry. The form navigates
' its WebBrowser to an outcome page, and the page fills its lists from the Get* methods, each of
' which returns JSON. The page then posts the whole form as one JSON string to CreateOutcome,
' which saves the payment row and an optional commission row. When a claim queue is chosen and a
' new claim id was assigned, CreateOutcome passes the same model on to manageClaimFromCurrent and
' AddCreditorRegistry, which add the claim, its registry row and a paid-history row. The
' _transactionId, m_defaultContractorId and m_registryDs fields carry state between these calls,
' and _transactionId decides whether the form creates or edits a transaction.
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Globalization
Imports System.Web.Script.Serialization

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Account
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission


Namespace CreditorClaims
    <System.Runtime.InteropServices.ComVisibleAttribute(True)>
    Partial Public Class OutcomeTransactionForm
        Implements IAccountTransactionOutcome
        ''' <summary>
        ''' The procedure id given to the constructor; it scopes registry numbering, the permission
        ''' lookup and contact logging.
        ''' </summary>
        Private ReadOnly m_manProcId As System.Guid
        ''' <summary>
        ''' Registry dataset that claim, registry and history rows are added to; the constructor
        ''' replaces this instance with the caller's, and manageClaimFromCurrent rebuilds it if that
        ''' is Nothing.
        ''' </summary>
        Private m_registryDs As CreditorRegistryDS = New CreditorRegistryDS
        ''' <summary>
        ''' Contact that claims are registered against; set from the matched recipient in
        ''' CreateOutcome or from the manager contact in manageClaimFromCurrent, and kept between
        ''' saves.
        ''' </summary>
        Private m_defaultContractorId As System.Guid
        Private m_deptorId As System.Guid
        ''' <summary>
        ''' Transaction dataset built fresh on each CreateOutcome and holding the payment row plus
        ''' any commission row until AccountTransactionBO.Update.
        ''' </summary>
        Private m_acts As AccountDS
        ''' <summary>
        ''' Guid.Empty means a new outcome; any other value is the transaction being edited, and
        ''' CreateOutcome sets it to the saved row's id so later saves edit that row.
        ''' </summary>
        Public _transactionId As System.Guid = System.Guid.Empty
        Private m_contractorId As System.Guid = System.Guid.Empty
        ''' <summary>
        ''' Reads the shared app state through the controller singleton; CType throws if the
        ''' instance is not a MainMenuController.
        ''' </summary>
        Private ReadOnly Property CurrentState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        ''' <summary>
        ''' ShortLabel and Note texts describe five queues, while Label and PhysicalNote texts
        ''' describe four queues for a physical debtor; BuildOutcomeModel picks the Note or
        ''' PhysicalNote set by CurrentState.IsPhysicalDeptor.
        ''' </summary>
        Public Queue1ShortLabel, Queue2ShortLabel, Queue3ShortLabel, Queue4ShortLabel, Queue5ShortLabel As String
        Public Queue1Label, Queue2Label, Queue3Label, Queue4Label As String
        Public Queue1Note, Queue2Note, Queue3Note, Queue4Note, Queue5Note As String
        Public Queue1PhysicalNote, Queue2PhysicalNote, Queue3PhysicalNote, Queue4PhysicalNote As String
        ''' <summary>
        ''' claimCurChanged is the transaction id to edit, or Guid.Empty to create one.
        ''' </summary>
        Public Sub New(ByVal manProcId As System.Guid, ByVal claimCurChanged As System.Guid,
                       ByVal registryDs As CreditorRegistryDS)
            Queue1ShortLabel = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
            Queue2ShortLabel = "в 2-ю очередь (заработная плата)"
            Queue3ShortLabel = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
            Queue4ShortLabel = "в 4-ю очередь (эксплуатационные платежи)"
            Queue5ShortLabel = "в 5-ю очередь (иные платежи)"
            Queue1Label = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
            Queue2Label = "в 2-ю очередь (заработная плата)"
            Queue3Label = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
            Queue4Label = "в 4-ю очередь (иные платежи)"
            Queue1Note = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
            Queue2Note = "(2 очередь, это: заработная плата)"
            Queue3Note = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
            Queue4Note = "(4 очередь, это: эксплуатационные платежи)"
            Queue5Note = "(5 очередь, это: иные платежи)"
            Queue1PhysicalNote = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
            Queue2PhysicalNote = "(2 очередь, это: заработная плата)"
            Queue3PhysicalNote = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
            Queue4PhysicalNote = "(4 очередь, это: иные платежи)"
            m_manProcId = manProcId
            _transactionId = claimCurChanged
            InitializeComponent()
            ' The caller's registry dataset replaces the field initializer's instance, so claim
            ' rows added later land in the dataset the caller passed in.
            m_registryDs = registryDs

        End Sub

        ''' <summary>
        ''' Name string returned through the base form's GetFormName override.
        ''' </summary>
        Public Overrides Function GetFormName() As String
            Return "accountTransactionOutcome"
        End Function

        Public Overrides Sub CloseForm()
            Me.Close()
        End Sub

        ''' <summary>
        ''' On load, the form navigates to the outcome page, sets up the input context menu and
        ''' reports the screen name through the base form.
        ''' </summary>
        Public Sub HandleLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Me.WebBrowser.Navigate(PathHelper.AccountTransactionOutcomePath)
            MyBase.SetContextMenuItemForInputElement()
            MyBase.SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

        ''' <summary>
        ''' Returns the names of account categories of type "E" as a JSON array of strings, for
        ''' example ["name1","name2"].
        ''' </summary>
        Public Function GetOutcomeType() As String Implements IAccountTransactionOutcome.GetOutcomeType
            Dim accounts As AccountDS = AccountCategoryBO.GetByType("E")
            Dim res As New List(Of Object)
            For Each row In accounts.AccountCategory
                res.Add(row.category_name)
            Next
            Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(res)
        End Function

        ''' <summary>
        ''' Lists the debtor's bank accounts; JavaScriptSerializer writes each Tuple as an object
        ''' with Item1 (bank name), Item2 (account number) and Item3 (account id).
        ''' </summary>
        Public Function GetBankAccounts() As String Implements IAccountTransactionOutcome.GetBankAccounts
            Dim accounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(CurrentState.DebtorID)
            Dim res As New List(Of Object)
            For Each row In accounts.DeptorAccount
                res.Add(New Tuple(Of String, String, Guid)(row.bank_fullname, row.account, row.deptor_account_id))
            Next
            Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(res)
        End Function

        ''' <summary>
        ''' Lists the procedure's accounts as JSON objects with name and id properties; the page
        ''' sends the chosen one back as outcome.accountGroup.
        ''' </summary>
        Public Function GetAccounts() As String Implements IAccountTransactionOutcome.GetAccounts
            Dim accounts As AccountDS = AccountBO.GetAll(CurrentState.ManProcId)
            Dim res As New List(Of Object)
            For Each row In accounts.Account
                res.Add(New With {.name = row.account_name, .id = row.account_id})
            Next
            Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(res)
        End Function

        ''' <summary>
        ''' Returns the names of account categories of type "D" as a JSON array; the chosen one is
        ''' saved as the row's subcategory.
        ''' </summary>
        Public Function GetOutcomePurpose() As String Implements IAccountTransactionOutcome.GetOutcomePurpose
            Dim purposes As AccountDS = AccountCategoryBO.GetByType("D")
            Dim res As New List(Of String)
            For Each p In purposes.AccountCategory
                res.Add(p.category_name)
            Next
            Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(res)
        End Function

        ''' <summary>
        ''' Saves the posted form. The JSON holds outcome (accountGroup, type, purpose, reason,
        ''' recipient, bankAccount), payment (sum, claimQueue, isProcExpense, doc) and commission
        ''' (thereIs, sum, isProcExpense, doc). It returns False only when the permission check
        ''' fails.
        ''' </summary>
        Public Function CreateOutcome(ok As String) As Boolean Implements IAccountTransactionOutcome.CreateOutcome
            Try
                ' In enterprise mode a new transaction needs the Create permission and an edit
                ' needs Update. Any exception raised during the check is reported the same way as
                ' a denial, and the method returns False before anything is saved.
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    Dim isAvailOperation As Boolean = False
                    Dim IsNew As Boolean = Me._transactionId = Guid.Empty
                    Dim oProjectGroup As ProjectGroup = ProjectGroupController.Instance.GetByManProcId(m_manProcId)
                    If IsNew Then
                        isAvailOperation = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, oProjectGroup, AppCommands.CommonEmployer.Create)
                    Else
                        isAvailOperation = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, oProjectGroup, AppCommands.CommonEmployer.Update)
                    End If
                    If Not isAvailOperation Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        Return False
                    End If
                End If
            Catch ex As Exception
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return False
            End Try
            ' DeserializeObject yields nested IDictionary objects for JSON objects; a missing
            ' required key such as outcome, payment, commission or accountGroup raises
            ' KeyNotFoundException.
            Dim model As IDictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(ok)
            Dim outcome As IDictionary(Of String, Object) = model("outcome")
            m_acts = New AccountDS
            Dim oAccountTran As AccountDS.AccountTransactionRow
            ' When editing, the existing row is loaded into m_acts and changed in place; a new row
            ' is built here but added to the table only after all its fields are set.
            If Not Me._transactionId.Equals(Guid.Empty) Then
                m_acts = AccountTransactionBO.GetById(Me._transactionId, Nothing)
                oAccountTran = m_acts.AccountTransaction.Item(0)
            Else
                oAccountTran = AccountTransactionBO.NewAccountTransactionRow(m_acts)
            End If
            oAccountTran.account_id = m_deptorId
            ' A fresh id that matches the row's cur_claim_id only if it is reassigned and stored
            ' below; the check before manageClaimFromCurrent relies on this, so an existing claim
            ' link is never duplicated.
            Dim id_cur_claimcurrent = Guid.NewGuid
            Dim accountGroup As IDictionary(Of String, Object) = outcome("accountGroup")
            Dim payment As IDictionary(Of String, Object) = model("payment")
            Dim claimCur As IDictionary(Of String, Object) = payment("claimQueue")
            DBCommon.SetDbValue(oAccountTran, "account_id", accountGroup("id"), DBCommon.DBTypeEnum.[Guid])
            ' Outcomes are stored as negative amounts. Example: sum "1500" parses to 1500 and is
            ' saved as "-1500"; BuildOutcomeModel reverses the sign with Math.Abs. Parsing and
            ' ToString both use the current culture.
            DBCommon.SetDbValue(oAccountTran, "amount", "-" + Double.Parse(payment("sum"), NumberStyles.Currency).ToString(), DBCommon.DBTypeEnum.Decimal)
            If outcome.ContainsKey("type") Then
                DBCommon.SetDbValue(oAccountTran, "category", outcome("type"), DBCommon.DBTypeEnum.[String])
            End If
            If outcome.ContainsKey("purpose") Then
                DBCommon.SetDbValue(oAccountTran, "subcategory", outcome("purpose"), DBCommon.DBTypeEnum.[String])
            End If
            oAccountTran.transaction_type = TransactionType.Outcome
            ' "не добавлять" means no claim is wanted. Otherwise a new claim id is linked only
            ' when m_contractorId is empty and the row has no claim yet, so an edited transaction
            ' keeps its existing claim.
            If Not claimCur("name").Equals("не добавлять") Then
                If Me.m_contractorId.Equals(Guid.Empty) AndAlso oAccountTran.Iscur_claim_idNull() Then
                    id_cur_claimcurrent = Guid.NewGuid
                    DBCommon.SetDbValue(oAccountTran, "cur_claim_id", id_cur_claimcurrent.ToString, DBCommon.DBTypeEnum.[Guid])
                End If
            End If
            ' The procedure-expense flag defaults to False when the page omits it.
            If payment.ContainsKey("isProcExpense") Then
                DBCommon.SetDbValue(oAccountTran, "is_outcome_on_procedure", payment("isProcExpense"), DBCommon.DBTypeEnum.[Boolean])
            Else
                DBCommon.SetDbValue(oAccountTran, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.[Boolean])
            End If
            ' With a doc date, the document, payment and transaction dates all take it; a doc
            ' without a date stamps now. With no doc at all, none of the dates is set.
            If payment.ContainsKey("doc") Then
                Dim doc As IDictionary(Of String, Object) = payment("doc")
                If doc.ContainsKey("num") Then
                    DBCommon.SetDbValue(oAccountTran, "docnum", doc("num"), DBCommon.DBTypeEnum.[String])
                End If
                If doc.ContainsKey("name") Then
                    DBCommon.SetDbValue(oAccountTran, "doctype", doc("name"), DBCommon.DBTypeEnum.[String])
                End If
                If doc.ContainsKey("date") Then
                    DBCommon.SetDbValue(oAccountTran, "docdate", doc("date"), DBCommon.DBTypeEnum.[Date])
                    DBCommon.SetDbValue(oAccountTran, "payment_date", doc("date"), DBCommon.DBTypeEnum.[Date])
                    DBCommon.SetDbValue(oAccountTran, "transaction_date", doc("date"), DBCommon.DBTypeEnum.[Date])
                Else
                    DBCommon.SetDbValue(oAccountTran, "payment_date", Date.Now(), DBCommon.DBTypeEnum.[Date])
                    DBCommon.SetDbValue(oAccountTran, "transaction_date", Date.Now(), DBCommon.DBTypeEnum.[Date])
                End If
            End If
            DBCommon.SetDbValue(oAccountTran, "notes", outcome("reason"), DBCommon.DBTypeEnum.[String])
            Dim contractorDS As New ContactDS
            ' The recipient's "Наименование" becomes the payer text, and a contact with that exact
            ' name is looked up so a claim can be registered against it.
            If outcome.ContainsKey("recipient") Then
                Dim recipient As IDictionary(Of String, Object) = outcome("recipient")
                Dim recipientName As String = recipient("Наименование")
                DBCommon.SetDbValue(oAccountTran, "payer", recipient("Наименование"), DBCommon.DBTypeEnum.[String])
                contractorDS = ContactBO.ExistsByName(recipientName, Guid.Empty)
            End If
            ' A bankAccount key with a null value clears the link; with no key at all, an edited
            ' row keeps its current bank account.
            If outcome.ContainsKey("bankAccount") Then
                Dim bankAccount As IDictionary(Of String, Object) = outcome("bankAccount")
                If bankAccount Is Nothing Then
                    oAccountTran.Setdeptor_account_idNull()
                Else
                    DBCommon.SetDbValue(oAccountTran, "deptor_account_id", bankAccount("id"), DBCommon.DBTypeEnum.[Guid])
                End If
            End If
            ' Only a new row is added to the table; an edited row is already in m_acts from
            ' GetById.
            If Me._transactionId.Equals(Guid.Empty) Then m_acts.AccountTransaction.AddAccountTransactionRow(oAccountTran)
            Dim commission As IDictionary(Of String, Object) = model("commission")
            ' A commission is saved as a second, always new, outcome row. It copies the account
            ' group, category, purpose, notes, payer and bank account, but takes its own sum, flag
            ' and document, and never gets a claim link.
            If commission.ContainsKey("thereIs") AndAlso commission("thereIs") Then
                Dim tran = AccountTransactionBO.NewAccountTransactionRow(m_acts)
                DBCommon.SetDbValue(tran, "account_id", accountGroup("id"), DBCommon.DBTypeEnum.[Guid])
                DBCommon.SetDbValue(tran, "amount", "-" + Double.Parse(commission("sum"), NumberStyles.Currency).ToString(), DBCommon.DBTypeEnum.Decimal)
                If outcome.ContainsKey("type") Then
                    DBCommon.SetDbValue(tran, "category", outcome("type"), DBCommon.DBTypeEnum.[String])
                End If
                If outcome.ContainsKey("purpose") Then
                    DBCommon.SetDbValue(tran, "subcategory", outcome("purpose"), DBCommon.DBTypeEnum.[String])
                End If
                tran.transaction_type = TransactionType.Outcome
                If commission.ContainsKey("isProcExpense") Then
                    DBCommon.SetDbValue(tran, "is_outcome_on_procedure", commission("isProcExpense"), DBCommon.DBTypeEnum.[Boolean])
                Else
                    DBCommon.SetDbValue(tran, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.[Boolean])
                End If
                If commission.ContainsKey("doc") Then
                    Dim doc As IDictionary(Of String, Object) = commission("doc")
                    If doc.ContainsKey("num") Then
                        DBCommon.SetDbValue(tran, "docnum", doc("num"), DBCommon.DBTypeEnum.[String])
                    End If
                    If doc.ContainsKey("name") Then
                        DBCommon.SetDbValue(tran, "doctype", doc("name"), DBCommon.DBTypeEnum.[String])
                    End If
                    If doc.ContainsKey("date") Then
                        DBCommon.SetDbValue(tran, "docdate", doc("date"), DBCommon.DBTypeEnum.[Date])
                        DBCommon.SetDbValue(tran, "transaction_date", doc("date"), DBCommon.DBTypeEnum.[Date])
                        DBCommon.SetDbValue(tran, "payment_date", doc("date"), DBCommon.DBTypeEnum.[Date])
                    Else
                        DBCommon.SetDbValue(tran, "transaction_date", Date.Now(), DBCommon.DBTypeEnum.[Date])
                        DBCommon.SetDbValue(tran, "payment_date", Date.Now(), DBCommon.DBTypeEnum.[Date])
                    End If
                End If
                DBCommon.SetDbValue(tran, "notes", outcome("reason"), DBCommon.DBTypeEnum.[String])
                If outcome.ContainsKey("recipient") Then
                    Dim recipient As IDictionary(Of String, Object) = outcome("recipient")
                    DBCommon.SetDbValue(tran, "payer", recipient("Наименование"), DBCommon.DBTypeEnum.[String])
                End If
                If outcome.ContainsKey("bankAccount") Then
                    Dim bankAccount As IDictionary(Of String, Object) = outcome("bankAccount")
                    If bankAccount Is Nothing Then
                        tran.Setdeptor_account_idNull()
                    Else
                        DBCommon.SetDbValue(tran, "deptor_account_id", bankAccount("id"), DBCommon.DBTypeEnum.[Guid])
                    End If
                End If
                m_acts.AccountTransaction.AddAccountTransactionRow(tran)
            End If
            ' A single Update saves the payment row and any commission row together; the
            ' transaction id is read only after this, from the saved row.
            AccountTransactionBO.Update(m_acts)
            Me._transactionId = oAccountTran.transaction_id
            UserBO.SetOpenCreateFormClaimCur(GartaroState.CurrentUser.Id, True)

            ' A matched recipient contact becomes the default contractor. Without one, the user is
            ' told to pick a recipient from the contractor lists, unless the account group is
            ' "Собственные средства АУ" or no claim was requested; the transaction stays saved
            ' either way.
            If contractorDS.Contact.Count > 0 Then
                Me.m_defaultContractorId = contractorDS.Contact.Item(0).contact_id
            Else
                If Not accountGroup("name").Equals("Собственные средства АУ") Then
                    If Not claimCur("name").Equals("не добавлять") Then
                        Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
                    End If
                End If
            End If

            ' A claim is created only when a queue was chosen and this save assigned a new
            ' cur_claim_id. A queue name other than the five cases leaves queueNum at 0.
            If Not claimCur("name").Equals("не добавлять") AndAlso oAccountTran.cur_claim_id.Equals(id_cur_claimcurrent) Then
                Dim queueNum As Integer
                Select Case claimCur("name").ToString
                    Case "в 1-ю очередь"
                        queueNum = Queue._1priority
                    Case "в 2-ю очередь"
                        queueNum = Queue._2priority
                    Case "в 3-ю очередь"
                        queueNum = Queue._3priority
                    Case "в 4-ю очередь"
                        queueNum = Queue._4priority
                    Case "в 5-ю очередь"
                        queueNum = Queue._5priority
                End Select
                Me.manageClaimFromCurrent(queueNum, id_cur_claimcurrent, oAccountTran.transaction_id, model)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the non-physical contacts, serialized by CreditorContactMapper, for the
        ''' recipient list.
        ''' </summary>
        Public Function LoadContacts() As String Implements IAccountTransactionOutcome.LoadContacts
            Dim model = ContactBO.GetNotPhysical(Guid.Empty)
            Return CreditorContactMapper.SerializeContacts(model)
        End Function

        ''' <summary>
        ''' True when the form was opened without a transaction id and nothing has been saved
        ''' through it yet.
        ''' </summary>
        Public Function NewOutcome() As Boolean Implements IAccountTransactionOutcome.NewOutcome
            Return If(_transactionId = Guid.Empty, True, False)
        End Function

        ''' <summary>
        ''' Returns an empty string for a new outcome, otherwise the JSON built from the stored row.
        ''' </summary>
        Public Function GetOutcomeModel() As String Implements IAccountTransactionOutcome.GetOutcomeModel
            Dim res As String = String.Empty
            If Not Me._transactionId.Equals(Guid.Empty) Then
                Dim at = AccountTransactionBO.GetById(Me._transactionId, Nothing).AccountTransaction(0)
                res = BuildOutcomeModel(at)
            End If
            Return res
        End Function

        ''' <summary>
        ''' Rebuilds the page model from a stored row. The claim queue defaults to "не добавлять"
        ''' with value 1; if a linked claim is found, its stored queue code 11 to 15 maps to value 1
        ''' to 5. Queue 5 always uses Queue5Note, since only the Note set has a fifth entry.
        ''' </summary>
        Public Function BuildOutcomeModel(row As AccountDS.AccountTransactionRow) As String
            Dim claimCur As String = "не добавлять"
            Dim selectedValue As Integer = 1

            Dim claimRow As CreditorRegistryDS.CreditorClaimRow
            If Not row.Iscur_claim_idNull() Then

                ' The claim is looked up by cur_claim_id; if it is no longer found, the defaults
                ' stay in place.
                claimRow = CreditorClaimBO.GetById(row.cur_claim_id, Nothing).CreditorClaim.FindByclaim_id(row.cur_claim_id)
                If claimRow IsNot Nothing Then
                    Select Case claimRow._queue
                        Case 11
                            If Me.CurrentState.IsPhysicalDeptor Then
                                claimCur = Queue1PhysicalNote
                            Else
                                claimCur = Queue1Note
                            End If
                            selectedValue = 1
                        Case 12
                            If Me.CurrentState.IsPhysicalDeptor Then
                                claimCur = Queue2PhysicalNote
                            Else
                                claimCur = Queue2Note
                            End If
                            selectedValue = 2
                        Case 13
                            If Me.CurrentState.IsPhysicalDeptor Then
                                claimCur = Queue3PhysicalNote
                            Else
                                claimCur = Queue3Note
                            End If
                            selectedValue = 3
                        Case 14
                            If Me.CurrentState.IsPhysicalDeptor Then
                                claimCur = Queue4PhysicalNote
                            Else
                                claimCur = Queue4Note
                            End If
                            selectedValue = 4
                        Case 15
                            claimCur = Queue5Note
                            selectedValue = 5
                    End Select
                End If
            End If

            Dim bankAccounts As New DeptorAccountDS
            Dim bankAccProv As String = String.Empty
            Dim bankAcc As String = String.Empty
            ' Bank name and number come from the first row for the linked account and stay empty
            ' when none is linked.
            If Not row.Isdeptor_account_idNull() Then
                bankAccounts = DeptorAccountBO.GetById(row.deptor_account_id)
                bankAccProv = bankAccounts.DeptorAccount(0).bank_fullname
                bankAcc = bankAccounts.DeptorAccount(0).account
            End If
            ' Tuples serialize as Item1, Item2 and so on, so the page reads positional fields.
            ' Example: outcome.Item2 is the positive amount, and outcome.Item4 defaults to True
            ' when the flag is DBNull. The commission part is always a fixed no-commission
            ' placeholder, and the payment part carries the account name and id, bank details,
            ' category, subcategory and notes.
            Dim json = New With {
                        .outcome = Tuple.Create(
                            True,
                            Math.Abs(row.amount),
                         Tuple.Create(
                            IIf(IsDBNull(row("doctype")), "", row("doctype")),
                            IIf(IsDBNull(row("docnum")), "", row("docnum")),
                            IIf(IsDBNull(row("docdate")), "", row("docdate"))),
                            IIf(IsDBNull(row("is_outcome_on_procedure")), True, row("is_outcome_on_procedure")),
                           Tuple.Create(
                            claimCur, selectedValue, claimCur)
                                                    ),
        .commission = Tuple.Create(False, 0, Tuple.Create("", "", ""), False, False
                                                        ),
        .payment = Tuple.Create("",
                                Tuple.Create(
                                    AccountBO.GetById(row.account_id).Account(0).account_name,
                                    row.account_id),
                                Tuple.Create(
                                    bankAccProv,
                                    bankAcc,
                                    IIf(IsDBNull(row("deptor_account_id")), Nothing, row("deptor_account_id"))),
                                    IIf(IsDBNull(row("category")), "", row("category")), IIf(IsDBNull(row("subcategory")), "", row("subcategory")),
                                    IIf(IsDBNull(row("notes")), "", row("notes"))
                                                                                       )       }
            Dim s As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return s.Serialize(json)
        End Function

        ''' <summary>
        ''' Adds a current claim whose claim_id equals the transaction's cur_claim_id and whose
        ''' transaction_id points back to it. It registers the claim in the chosen queue under
        ''' m_defaultContractorId and, except for "Собственные средства АУ", records it as paid with
        ''' a history row.
        ''' </summary>
        Private Sub manageClaimFromCurrent(ByVal queueNumber As String, claimId As Guid, transaction_id As System.Guid,
                                           model As IDictionary(Of String, Object))
            If m_registryDs Is Nothing Then m_registryDs = New CreditorRegistryDS

            Dim claimRow = CreditorClaimBO.NewCreditorClaimRow(m_registryDs)
            claimRow.claim_id = claimId
            claimRow.transaction_id = transaction_id
            Dim reason As String = String.Empty
            Dim outcome As IDictionary(Of String, Object) = model("outcome")
            Dim accountGroup As IDictionary(Of String, Object) = outcome("accountGroup")
            Dim bankAccount As IDictionary(Of String, Object) = If(outcome.ContainsKey("bankAccount"), outcome("bankAccount"), Nothing)
            Dim payment As IDictionary(Of String, Object) = model("payment")
            If outcome.ContainsKey("reason") Then
                reason = outcome("reason")
            End If
            ' For both manager-funds groups, the claim goes to the manager's contact, which is
            ' created and logged if no contact has the manager's name. The claim text gets ",
            ' оплата за счет средств АУ" appended.
            If accountGroup("name").Equals("Собственные средства АУ") OrElse accountGroup("name").Equals("Средства АУ") Then
                Dim managerName = ManagerBO.GetManagerName(GartaroState.Manager_ID, False, Nothing, False)
                Dim mgr = ContactBO.ExistsByName(managerName, Guid.Empty)
                If mgr.Contact.Count > 0 Then
                    Me.m_defaultContractorId = mgr.Contact.Item(0).contact_id
                Else
                    mgr = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(ManagerBO.GetById(GartaroState.Manager_ID).Manager.Item(0), Nothing), Nothing)
                    Me.m_defaultContractorId = mgr.Contact.Item(0).contact_id
                    ContactLogger.LogContact(mgr, "", Me.m_manProcId)
                End If
                DBCommon.SetDbValue(claimRow, "claim", reason & ", оплата за счет средств АУ", DBCommon.DBTypeEnum.[String])
            Else
                DBCommon.SetDbValue(claimRow, "claim", reason, DBCommon.DBTypeEnum.[String])
            End If
            ' If no contractor is known yet, the claim falls back to a contact named by
            ' payment("name"); if none matches, the id stays Guid.Empty.
            If m_defaultContractorId.Equals(Guid.Empty) Then
                Dim cont = ContactBO.ExistsByName(payment("name"), Guid.Empty)
                If cont.Contact.Count > 0 Then
                    m_defaultContractorId = cont.Contact.Item(0).contact_id
                End If

            End If
            ' The claim date is the document date string when present, otherwise today's short
            ' date in the current culture.
            Dim _claimdate = Date.Now.ToShortDateString
            If payment.ContainsKey("doc") Then
                Dim doc As IDictionary(Of String, Object) = payment("doc")
                If doc.ContainsKey("date") Then _claimdate = doc("date")
            End If
            ' Must run before the numbering below; it sets registry_id and _queue on the claim row
            ' and may add a registry row to m_registryDs.
            AddCreditorRegistry(claimRow, m_defaultContractorId, CInt(queueNumber), _claimdate)
            UserProcedureBO.CheckUserProcedure(GartaroState.CurrentUser.Id, Me.m_manProcId)
            claimRow.include = True
            ' The claim's line number is the next one in this queue with part 0.
            claimRow.number_line = CreditorClaimBO.GetNextNumberLine(Me.m_manProcId, CByte(queueNumber), 0, Guid.Empty, Nothing)
            DBCommon.SetDbValue(claimRow, "claim_date", _claimdate, DBCommon.DBTypeEnum.[Date])
            DBCommon.SetDbValue(claimRow, "claim_sum", payment("sum"), DBCommon.DBTypeEnum.Decimal)
            If outcome.ContainsKey("type") Then
                DBCommon.SetDbValue(claimRow, "commitment", outcome("type"), DBCommon.DBTypeEnum.[String])
            End If
            claimRow.Setperc_rateNull()
            claimRow.Setperc_periodNull()
            claimRow.datetime_added = System.DateTime.Now.ToString()
            claimRow.Setexclude_dateNull()
            claimRow.Setexclude_reasonNull()
            claimRow.canvote = False
            m_registryDs.CreditorClaim.AddCreditorClaimRow(claimRow)
            ' The claim is saved before the history row is built, because the history row refers
            ' to claimRow.claim_id.
            CreditorClaimBO.Create(m_registryDs, "", Nothing)
            ' Claims paid from "Собственные средства АУ" stop here without a payment history row;
            ' "Средства АУ" and all other groups go on to record the payment.
            If accountGroup("name").Equals("Собственные средства АУ") Then Exit Sub

            ' The history row marks the full payment sum as paid on the claim date; its line
            ' number is taken for today's date, not for the claim date.
            Dim histRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(m_registryDs)
            histRow.hist_id = System.Guid.NewGuid
            histRow.claim_id = claimRow.claim_id
            DBCommon.SetDbValue(histRow, "sum_paid", payment("sum"), DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(histRow, "date_paid", _claimdate, DBCommon.DBTypeEnum.[Date])
            DBCommon.SetDbValue(histRow, "date_in", _claimdate, DBCommon.DBTypeEnum.[Date])
            histRow.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(Date.Now.Date, claimRow.claim_id, Nothing)
            m_registryDs.CreditorClaimHistory.AddCreditorClaimHistoryRow(histRow)
            CreditorClaimHistoryBO.Create(m_registryDs)
        End Sub

        ''' <summary>
        ''' Finds or creates the registry entry for this contractor in the given queue with part 0,
        ''' then attaches the claim to it. The code reads the result from
        ''' m_registryDs.CreditorRegistry, not from the returned value.
        ''' </summary>
        Private Sub AddCreditorRegistry(claimRow As CreditorRegistryDS.CreditorClaimRow, contractorId As System.Guid,
                                        bcurriprcur As Integer, _claimdate As String)
            Dim dr = CreditorRegistryBO.GetByCreditor(m_manProcId, CByte(bcurriprcur), 0, contractorId, m_registryDs, False, Nothing)

            ' With no registry row, a new one gets the next line number and creditor number for
            ' the procedure, the claim date as date_in, and this contractor and queue.
            If m_registryDs.CreditorRegistry.Count = 0 Then

                'Вставка записи в таблицу CREDITOR_REGISTER
                Dim newrow = CreditorRegistryBO.NewCreditorRegistryRow(m_registryDs)
                newrow.number_line = CreditorRegistryBO.GetNextNumberLine(m_manProcId, CByte(bcurriprcur), CByte(0), Guid.Empty, Nothing)
                DBCommon.SetDbValue(newrow, "date_in", _claimdate, DBCommon.DBTypeEnum.[Date])
                newrow.contact_id = contractorId
                newrow.queue = CByte(bcurriprcur)
                newrow.part = CByte(0)
                newrow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(m_manProcId, Nothing)
                newrow.manproc_id = m_manProcId
                m_registryDs.CreditorRegistry.AddCreditorRegistryRow(newrow)

                claimRow.registry_id = newrow.registry_id
            Else
                ' With an existing row, the claim uses its registry_id, and date_in is kept at the
                ' earliest claim date. Example: stored 10.03 and claim dated 01.03 gives date_in
                ' 01.03, while a claim dated 20.03 leaves 10.03. Missing creditor or line numbers
                ' are filled in.
                claimRow.registry_id = m_registryDs.CreditorRegistry(0).registry_id
                Dim reg = m_registryDs.CreditorRegistry(0)
                If reg.Isdate_inNull Then
                    DBCommon.SetDbValue(reg, "date_in", _claimdate, DBCommon.DBTypeEnum.[Date])
                Else
                    Dim _datein = Util.ParseDate(_claimdate, Util.DateFormat.DefaultFormat)
                    If _datein < reg.date_in Then
                        DBCommon.SetDbValue(reg, "date_in", _claimdate, DBCommon.DBTypeEnum.[Date])
                    End If
                End If
                If reg.Iscreditor_noNull OrElse String.IsNullOrEmpty(reg.creditor_no) Then
                    reg.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(m_manProcId, contractorId, Nothing)
                End If
                If reg.Isnumber_lineNull OrElse String.IsNullOrEmpty(reg.number_line) Then
                    reg.number_line = CreditorRegistryBO.GetNextNumberLine(m_manProcId, CByte(bcurriprcur), CByte(0), Guid.Empty, Nothing)
                End If
            End If

            ' The claim's queue is copied from the registry row it was attached to, so both always
            ' agree.
            claimRow._queue = m_registryDs.CreditorRegistry(0).queue
            claimRow.Setclaim_ref_idNull()

        End Sub

        ''' <summary>
        ''' Opens the debtor bank-account dialog modally for the current debtor; the result 1 is
        ''' DialogResult.OK, so True tells the page to reload its bank account list.
        ''' </summary>
        Public Function NewBankAccount() As Boolean Implements IAccountTransactionOutcome.NewBankAccount
            Dim dlg = New Global.GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, New DebtorAccountBridge,
                                          DeptorAccountBO.GetByDeptorId(CurrentState.DebtorID), Me.m_manProcId, CurrentState.DebtorID, True)
            Return dlg.ShowDialog(Me) = 1
        End Function
    End Class
End Namespace
