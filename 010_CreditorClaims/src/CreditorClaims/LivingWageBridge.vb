' Connects the hosted living-wage and accounting pages to desktop dialogs, the debtor data and the
' living-wage service. Results go back as plain strings or JSON strings. LivingWageBridge reads
' the current procedure, debtor and manager from the shared GartaroState. Each living-wage lookup
' builds a new LivingWageInfo, enabled when support or trial has not expired, and queries it by
' region. DebtorAccountBridge turns a chosen bank contact into a bank model and forwards analytics
' calls. SaleObjectKMBridge runs a chain of dialogs that first splits a sale income between a
' deposit and an income transaction and then records and edits both.
Imports System.Globalization
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.DebitorDebt.Model
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.LivingWage.Model
Imports gartaro.datamart
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.CaseBook.LivingWage
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.CS
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Public Class LivingWageBridge
        Implements ILivingWageBridge

        ''' <summary>
        ''' Only errors and debug messages are logged. Living-wage lookup failures are written here
        ''' instead of being shown to the user.
        ''' </summary>
        Private _logger As log4net.ILog

        ''' <summary>
        ''' Rebuilt on every lookup so that the license, edition and date gate always match the
        ''' current state. No call reuses an earlier instance.
        ''' </summary>
        Private _livingWageInfo As LivingWageInfo

        Public Sub New()
            _logger = log4net.LogManager.GetLogger(GetType(LivingWageBridge))
            _livingWageInfo = Nothing
        End Sub

        ''' <summary>
        ''' Assumes the running controller is a MainMenuController. Any other controller makes the
        ''' cast throw.
        ''' </summary>
        Protected ReadOnly Property GARTAROState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string when the dialog is cancelled, and also when the debtor is
        ''' neither employable nor a pensioner. Employable is checked first, so a debtor flagged as
        ''' both gets the employable label.
        ''' </summary>
        Public Function OpenDeptorProps() As String Implements ILivingWageBridge.OpenDeptorProps
            Dim debtorPropsForm = New DebtorPropertiesForm(GARTAROState.ManProcId)
            Dim propsResult = debtorPropsForm.ShowDialog()
            debtorPropsForm.Dispose()
            If propsResult = DialogResult.OK Then
                ' Re-read after the dialog closes so the label reflects what was just saved.
                Dim deptorRow = BO.DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
                If deptorRow.is_employable Then
                    Return "Трудоспособный"
                ElseIf deptorRow.is_pensioner Then
                    Return "Пенсионер"
                End If
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Always returns a JSON object with numdependents, fullLivWage, halfLivWage and
        ''' dependents. On cancel, or when there is no dependents array, the counts are zero and
        ''' dependents is an empty string.
        ''' </summary>
        Public Function OpenDependetsDeptorProps() As String Implements ILivingWageBridge.OpenDependetsDeptorProps
            Dim dependents As String = String.Empty
            Dim fullLivWage As Integer = 0
            Dim halfLivWage As Integer = 0
            Dim numdependents As Integer = 0
            Dim debtorPropsForm = New DebtorPropertiesForm(GARTAROState.ManProcId, "DebtorPhysicalProps")
            Dim propsResult = debtorPropsForm.ShowDialog()
            debtorPropsForm.Dispose()
            If propsResult = DialogResult.OK Then
                Dim deptorRow = BO.DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)

                Dim json = String.Empty
                ' A null json column becomes an empty string.
                If Not deptorRow.IsjsonNull() Then
                    json = deptorRow.json
                End If

                Dim obj As Object = New Object()
                Dim serializer = New JavaScriptSerializer()
                ' Late-bound: the result is treated as a dictionary below, and each dependent
                ' entry is treated as a dictionary too.
                obj = serializer.DeserializeObject(json)

                If (obj IsNot Nothing) AndAlso obj.ContainsKey("dependents") Then
                    Dim iDependents As Object() = CType(obj("dependents"), Object())
                    numdependents = iDependents.Length
                    dependents = numdependents.ToString()
                    ' A dependent with no livingWageType counts as full. A dependent whose type is
                    ' present but is neither value is counted in neither total, though it still
                    ' counts in numdependents.
                    For Each actors As Object In iDependents
                        If actors.ContainsKey("livingWageType") Then
                            If actors("livingWageType") = "полный" Then
                                fullLivWage += 1
                            End If
                            If actors("livingWageType") = "половина" Then
                                halfLivWage += 1
                            End If
                        Else
                            fullLivWage += 1
                        End If
                    Next

                    ' AndAlso binds tighter than OrElse, so this means "only full" or "nobody
                    ' typed at all but dependents exist". For example, two dependents with
                    ' unrecognised types give full=0, half=0 and num=2, which still yields the
                    ' 100% text.
                    If fullLivWage > 0 AndAlso halfLivWage = 0 OrElse (fullLivWage = 0 AndAlso halfLivWage = 0 AndAlso numdependents > 0) Then
                        dependents &= " (выплата 100% прожиточного минимума)"
                    ElseIf fullLivWage = 0 AndAlso halfLivWage > 0 Then
                        dependents &= " (выплата 50% прожиточного минимума)"
                    ElseIf fullLivWage > 0 AndAlso halfLivWage > 0 Then
                        ' For example, three dependents, two full and one half, give "3 (2 -
                        ' …100%…, 1 - …50%…)".
                        dependents &= String.Format(" ({0} - выплата 100% прожиточного минимума, {1} - выплата 50% прожиточного минимума)", fullLivWage, halfLivWage)
                    End If
                End If
            End If

            Dim livingWage As Object = New With {numdependents, fullLivWage, halfLivWage, dependents}

            Dim ser As JavaScriptSerializer = New JavaScriptSerializer()
            Return ser.Serialize(livingWage)

        End Function

        ''' <summary>
        ''' Returns the whole service response as JSON. Returns an empty string if the response is
        ''' null or any step throws; the exception is logged, not rethrown.
        ''' </summary>
        Public Function GetLivingWageDeptor(
            region As String
            ) As String Implements ILivingWageBridge.GetLivingWageDeptor
            Dim infant_sum As String = String.Empty
            Try
                ' True while either the support end date or the trial end date is today or later.
                ' Or evaluates both comparisons.
                Dim allowedByDates As Boolean = DateTime.Compare(Me.GARTAROState.MaxSupportDate, DateTime.Now) >= 0 _
                    Or DateTime.Compare(Me.GARTAROState.MaxTrialDate, DateTime.Now) >= 0
                _livingWageInfo = New LivingWageInfo(Me.GARTAROState.Manager_ID, LicenseService.License.license_id,
                    LicenseService.ContractNumber, Me.GARTAROState.ProductEdition, allowedByDates)
                Dim subLevelResponce = _livingWageInfo.GetLivingWageInfo(region, Me.GARTAROState.Manager_ID)
                If subLevelResponce IsNot Nothing Then
                    infant_sum = New JavaScriptSerializer().Serialize(subLevelResponce)
                End If
            Catch ex As Exception
                Me._logger.Error(ex.Message, ex)
            End Try

            Return infant_sum
        End Function

        ''' <summary>
        ''' Same lookup as GetLivingWageDeptor, but returns only the infant_sum field. That field
        ''' may itself be null.
        ''' </summary>
        Public Function GetInfantSum(
            region As String
            ) As String
            Dim infant_sum As String = String.Empty
            Try
                Dim allowedByDates As Boolean = DateTime.Compare(Me.GARTAROState.MaxSupportDate, DateTime.Now) >= 0 _
                    Or DateTime.Compare(Me.GARTAROState.MaxTrialDate, DateTime.Now) >= 0
                _livingWageInfo = New LivingWageInfo(Me.GARTAROState.Manager_ID, LicenseService.License.license_id,
                    LicenseService.ContractNumber, Me.GARTAROState.ProductEdition, allowedByDates)
                Dim subLevelResponce = _livingWageInfo.GetLivingWageInfo(region, Me.GARTAROState.Manager_ID)
                If subLevelResponce IsNot Nothing Then
                    infant_sum = subLevelResponce.infant_sum
                End If
            Catch ex As Exception
                Me._logger.Error(ex.Message, ex)
            End Try

            Return infant_sum
        End Function

        ''' <summary>
        ''' If building the auth argument throws, the page URL is still opened, just without any
        ''' query string.
        ''' </summary>
        Public Sub OpenEditRegionInDataMart(region As String) Implements ILivingWageBridge.OpenEditRegionInDataMart
            Dim url As String = String.Format("{0}/ui.php", GALRIRIX.GARTARO.Common.Settings.Instance.DataMartLink)
            Try
                Dim authstring As String = PrepareAuth()
                ' The region is escaped so spaces and non-ASCII names survive in the query string.
                url = url & String.Format("?auth={0}&section=sl&region={1}", authstring, Uri.EscapeUriString(region))
            Catch exc As Exception
                Me._logger.Error("can not prepare datamart url", exc)
            End Try
            OpenUrlWithIE(url)
        End Sub

        ''' <summary>
        ''' Enterprise editions send no manager identity, so the auth argument carries only the
        ''' license id and contract number. Other editions add the current manager's name parts,
        ''' registry number and INN.
        ''' </summary>
        Private Function PrepareAuth() As String
            Dim license_id As String = LicenseService.License.license_id
            Dim hash As String = LicenseService.ContractNumber
            Dim manager_row As ManagerDS.ManagerRow = Nothing
            Dim manager As gartaro.datamart.Client.Manager_for_auth = Nothing
            If GARTAROState.ProductEdition <> "Enterprise" Then
                manager_row = BO.ManagerBO.GetById(GARTAROState.Manager_ID).Manager(0)
                manager = New gartaro.datamart.Client.Manager_for_auth()
                manager.name = manager_row.firstname
                manager.surname = manager_row.lastname
                manager.patronymic = manager_row.middlename
                manager.efrsb_number = manager_row.efir_regnum
                manager.inn = manager_row.inn
            End If
            Dim authstring As String = gartaro.datamart.Client.PrepareUrlArgument_auth(license_id, hash, manager, Nothing)
            Return authstring
        End Function

        Public Sub OpenReglamentURL(region As String) Implements ILivingWageBridge.OpenReglamentURL
            OpenUrlWithIE(region)
        End Sub

        ''' <summary>
        ''' Tries the system shell first. If that throws, it logs at debug level and launches
        ''' Internet Explorer with the same link.
        ''' </summary>
        Private Sub OpenUrlWithIE(link As String)
            Try
                WinAPIWrapper.ShellExecute(link)
            Catch ex As Exception
                Me._logger.Debug(String.Format("can not ShellExecute url ""{0}""", link), ex)
                System.Diagnostics.Process.Start("iexplore.exe", link)
            End Try
        End Sub

        ''' <summary>
        ''' The total is the debtor's own living wage (employable or pensioner sum) plus the infant
        ''' sum for each dependent. Half-type dependents count at half the infant sum. The result is
        ''' formatted with "n", i.e. grouped with two decimals in the current culture.
        ''' </summary>
        Public Function CalculateLivingWageTotal(deptor As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow) As String
            Dim sum As Double = 0
            Dim region As String = String.Empty
            ' The fact region is used only when the debtor is flagged for it; otherwise the
            ' registered region is used. A null column leaves the region empty.
            If deptor.use_fact_region_for_living_wage Then
                If Not deptor.Isregion2Null() Then region = deptor.region2
            Else
                If Not deptor.Isregion1Null() Then region = deptor.region1
            End If

            ' When the helper returns False for the stored region, the region is replaced by the
            ' debtor address lookup, using the same fact-or-registered choice.
            If Not RegionAddressHelper.ShowInfoAboutRegionNotInRegionList(region) Then
                If deptor.use_fact_region_for_living_wage Then
                    region = BO.DeptorBO.GetDeptorAddress(deptor.deptor_id, Nothing, True)
                Else
                    region = BO.DeptorBO.GetDeptorAddress(deptor.deptor_id, Nothing, False)
                End If
            End If

            Dim allowedByDates As Boolean = DateTime.Compare(Me.GARTAROState.MaxSupportDate, DateTime.Now) >= 0 _
                Or DateTime.Compare(Me.GARTAROState.MaxTrialDate, DateTime.Now) >= 0
            _livingWageInfo = New LivingWageInfo(Me.GARTAROState.Manager_ID, LicenseService.License.license_id,
                LicenseService.ContractNumber, Me.GARTAROState.ProductEdition, allowedByDates)
            Dim subLevelResponce = _livingWageInfo.GetLivingWageInfo(region, Me.GARTAROState.Manager_ID)
            ' A null response or null sums leave the total at 0, so the method returns
            ' "0.00"-style text rather than failing. Parse errors and service errors are not
            ' caught here.
            If subLevelResponce IsNot Nothing Then
                ' Non-employable debtors get the pensioner sum, even if they are not flagged as
                ' pensioners.
                If deptor.is_employable Then
                    If subLevelResponce.employable_sum IsNot Nothing Then
                        ' The service sends a dot as the decimal separator; parsing with the
                        ' invariant culture reads it under any culture, e.g. "15123.50" becomes
                        ' 15123.5.
                        sum += Double.Parse(subLevelResponce.employable_sum, CultureInfo.InvariantCulture)
                    End If
                Else
                    If subLevelResponce.pensioner_sum IsNot Nothing Then
                        sum += Double.Parse(subLevelResponce.pensioner_sum, CultureInfo.InvariantCulture)
                    End If
                End If

                If Not deptor.IsjsonNull() Then
                    Dim fullLivWage As Integer = 0
                    Dim halfLivWage As Integer = 0

                    Dim obj As Object = New Object()
                    Dim serializer = New JavaScriptSerializer()
                    obj = serializer.DeserializeObject(deptor.json)

                    If (obj IsNot Nothing) AndAlso obj.ContainsKey("dependents") Then
                        Dim iDependents As Object() = CType(obj("dependents"), Object())
                        ' Counting follows the same rules as OpenDependetsDeptorProps: an untyped
                        ' dependent counts as full, and an unknown type counts as neither.
                        For Each actors As Object In iDependents
                            If actors.ContainsKey("livingWageType") Then
                                If actors("livingWageType") = "полный" Then
                                    fullLivWage += 1
                                End If
                                If actors("livingWageType") = "половина" Then
                                    halfLivWage += 1
                                End If
                            Else
                                fullLivWage += 1
                            End If
                        Next
                        If subLevelResponce.infant_sum IsNot Nothing Then
                            ' For example, with infant_sum "10000", two full and one half
                            ' dependent add 2×10000 + 1×10000/2 = 25000.
                            sum += fullLivWage * Double.Parse(subLevelResponce.infant_sum, CultureInfo.InvariantCulture) + halfLivWage * Double.Parse(subLevelResponce.infant_sum, CultureInfo.InvariantCulture) / 2
                        End If
                    End If
                End If
            End If

            Return sum.ToString("n")
        End Function
    End Class

    Public Class DebtorAccountBridge
        Implements IDebtorAccountBridge

        ''' <summary>
        ''' Returns Nothing when the dialog is not confirmed or the contact cache holds no contact.
        ''' Otherwise only the first contact is converted.
        ''' </summary>
        Public Function OpenBankContactProps(
            contactId As Guid
            ) As GALRIRIX.GARTARO.Domain.Bank.BankInfo Implements IDebtorAccountBridge.OpenBankContactProps
            Dim contactProps = New CreditorContactDialog(contactId)
            If contactProps.ShowDialog() = DialogResult.OK Then
                Dim contact = contactProps.ContactCache.Contact.FirstOrDefault()
                If contact IsNot Nothing Then
                    Return DebtorAccountHelper.ConstructBankModel(contact)
                End If
            End If
            Return Nothing
        End Function

        Public Sub SendDatamartStatistics(section As Interop.Datamart.DMStatisticSections) Implements IDebtorAccountBridge.SendDatamartStatistics
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(section)
        End Sub

        Public Sub SendGoogleAnalitics(item As String) Implements IDebtorAccountBridge.SendGoogleAnalitics
            ' Empty items are ignored. The procedure type of the current procedure is sent as the
            ' event label under the fixed "accounts" category.
            If Not String.IsNullOrEmpty(item) Then
                Dim procType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ProcedureID))
                GoogleAnalytics.Instance().SendAction("Счета", item, procType)
            End If
        End Sub
    End Class

    Public Class SaleObjectKMBridge
        Implements ISaleObjectKMBridge

        ''' <summary>
        ''' Returns True whenever the deposit dialog ends with OK or Ignore, even if the later
        ''' transaction editor is cancelled. Returns False only when the deposit dialog is dismissed
        ''' otherwise.
        ''' </summary>
        Public Function AddTransactionForObjectKM(
            manProcId As Guid,
            accountId As Guid,
            correctedAccountingIdForPayofInstructment As Guid,
            isNotRepayment As Boolean,
            transactionKMdescription As String,
            orderNum As String,
            orderDate As String,
            incomeTransactionSum As Double,
            Optional createdAutomatically As Boolean = False
            ) As Boolean Implements ISaleObjectKMBridge.AddTransactionForObjectKM
            Dim result As Boolean
            Dim bankForm = New FormWithInputForDepositField(incomeTransactionSum)
            bankForm.ShowDialog()

            If bankForm.DialogResult = DialogResult.OK OrElse bankForm.DialogResult = DialogResult.Ignore Then
                ' The deposit entered is split off the income. For example, an income of 10000
                ' with a deposit of 3000 records a 7000 income transaction and, later, a 3000
                ' transfer.
                Dim diffForDeposit = Convert.ToDouble(incomeTransactionSum) - bankForm.SummDeposit

                Dim description = transactionKMdescription
                Dim descriptionForDeposit = String.Empty

                ' With an order number "N5", the description becomes "text (N5)". With both number
                ' and date, it becomes "text (N5, date)". The deposit description gets only the
                ' number, as " (N5)".
                If Not String.IsNullOrEmpty(orderNum) OrElse Not String.IsNullOrEmpty(orderDate) Then
                    description = String.Format("{0} (", description)

                    If Not String.IsNullOrEmpty(orderNum) Then
                        description = String.Format("{0}{1}", description, orderNum)
                        descriptionForDeposit = String.Format("{0} ({1})", descriptionForDeposit, orderNum)
                    End If

                    If Not String.IsNullOrEmpty(orderDate) Then
                        description = String.Format("{0}, {1}", description, orderDate)
                    End If

                    description = String.Format("{0})", description)
                End If

                Dim saleObjectIncome = BO.AccountTransactionBO.CreateNewIncomeForSaleObject(manProcId, accountId, diffForDeposit, description, correctedAccountingIdForPayofInstructment, isNotRepayment, createdAutomatically)
                Dim childForm = New TransactionEditForm(manProcId, saleObjectIncome.AccountTransaction(0),
                        saleObjectIncome.AccountTransaction(0).transaction_type, False, False, False, True)
                Dim childResult = childForm.ShowDialog()
                childForm.Dispose()

                ' The transfer for the deposit is created only after the income transaction is
                ' confirmed, and only for a positive deposit.
                If childResult = DialogResult.OK Then
                    If bankForm.SummDeposit > 0 Then
                        Dim transferForDiff = BO.AccountTransactionBO.CreateNewTransferForSaleObject(manProcId, accountId,
                            bankForm.SummDeposit, correctedAccountingIdForPayofInstructment, isNotRepayment, descriptionForDeposit, createdAutomatically)
                        ' A single transfer row is edited on its own. Several rows are edited
                        ' together by passing the whole dataset to the form.
                        If transferForDiff.AccountTransaction.Count = 1 Then
                            Dim accountingWithoutBankForm As TransactionEditForm = New TransactionEditForm(manProcId, transferForDiff.AccountTransaction(0),
                            transferForDiff.AccountTransaction(0).transaction_type, False, False, False, True)
                            accountingWithoutBankForm.ShowDialog()
                            accountingWithoutBankForm.Dispose()
                        ElseIf transferForDiff.AccountTransaction.Count > 1 Then
                            Dim repaymentAccountingForm As TransactionEditForm = New TransactionEditForm(manProcId, transferForDiff, transferForDiff.AccountTransaction(0).transaction_type,
                                False, False, False, True)
                            repaymentAccountingForm.ShowDialog()
                            repaymentAccountingForm.Dispose()
                        End If
                    End If
                End If
                result = True

            Else
                result = False
            End If

            bankForm.Dispose()
            Return result
        End Function

        ''' <summary>
        ''' Opens the editor for an existing transaction with all special flags off and the
        ''' repayment control shown. MainAccountId is Guid.Empty.
        ''' </summary>
        Public Sub OpenAccountTransactionForm(
            manProcId As Guid,
            transactionRow As AccountDS.AccountTransactionRow
            ) Implements ISaleObjectKMBridge.OpenAccountTransactionForm
            Dim id As Guid = manProcId
            Dim editGroupID As Guid? = Nothing
            Dim transactionId As Guid = transactionRow.transaction_id
            Dim accountId As Guid = transactionRow.account_id
            Dim transactionType As Integer = transactionRow.transaction_type
            Dim isPeni As Boolean = False
            Dim isRepayment As Boolean = False
            Dim isStateDuty As Boolean = False
            Dim isPercentNKProtectedFromBankruptcy As Boolean = False
            Dim ShowRepaymentControl As Boolean = True
            Dim MainAccountId As Guid = Nothing
            Dim newChild = New TransactionEditForm(id,
                   transactionId,
                   accountId,
                   transactionType,
                   isPeni,
                   isRepayment,
                   isStateDuty,
                   isPercentNKProtectedFromBankruptcy,
                   Nothing,
                   MainAccountId,
                   ShowRepaymentControl,
                   editGroupID)
            newChild.ShowDialog()
        End Sub

        ''' <summary>
        ''' Ignore sends the user to the accounting summary section and returns False. Any other way
        ''' of closing the message returns True.
        ''' </summary>
        Public Function OpenMessageboxWithLink() As Boolean Implements ISaleObjectKMBridge.OpenMessageboxWithLink
            Dim f As System.Windows.Forms.Form = New FormMessageboxWithLink()
            f.ShowDialog()
            If f.DialogResult = DialogResult.Ignore Then
                CType(GARTAROBaseController.Instance, MainMenuController).OpenAccountingSummarySection()
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
