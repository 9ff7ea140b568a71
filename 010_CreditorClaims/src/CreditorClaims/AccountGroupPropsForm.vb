' A modal dialog that hosts an HTML page in WebBrowser1 and acts as that page's script bridge for
' editing an account group. The page calls OkForm with JSON, which becomes AccountGroupInfo and
' closes the dialog with OK, or it calls CloseForm to cancel. GetAccountInfoData hands the current
' AccountGroupInfo back to the page as JSON. CreateDebtorBankAccount opens the native debtor bank
' account dialog, seeded with the name, date, dataset and entity id given to the constructor, and
' returns the created account as JSON. When the form is first shown it sends analytics events
' labelled by procedure type.
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Account
Imports GARTARO.Data.CS.Debtor
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS
Imports GARTARO.Domain
Imports GARTARO.Domain.Debtor.BankAccount
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics
Imports System.Runtime.InteropServices

Namespace CreditorClaims

    ''' <summary>
    ''' Script code can call the public members only because the instance is assigned to
    ''' WebBrowser1.ObjectForScripting, and the WebBrowser control requires that object to be
    ''' COM-visible.
    ''' </summary>
    <ComVisible(True)>
    Public Class AccountGroupPropsForm

        Implements IAccountGroupProps

        ''' <summary>
        ''' These four values are set only in the constructor and are passed unchanged to
        ''' FormDebtorAccount in CreateDebtorBankAccount.
        ''' </summary>
        Private ReadOnly _name As String
        Private ReadOnly _date As Date
        Private ReadOnly _deptorAccounts As DeptorAccountDS
        Private ReadOnly _entityId As Guid

        Sub New(ByVal name As String, _
                ByVal dateValue As Date, _
                ByVal deptorAccounts As DeptorAccountDS, _
                ByVal entityId As Guid)

            ' Этот вызов является обязательным для конструктора форм Windows.
            InitializeComponent()

            ' Добавьте все инициализирующие действия после вызова InitializeComponent().
            _name = name
            _date = dateValue
            _deptorAccounts = deptorAccounts
            _entityId = entityId

            ' The bridge is assigned before Navigate, so the page's script can reach this object
            ' as soon as it loads.
            WebBrowser1.ObjectForScripting = Me
            WebBrowser1.Navigate(PathHelper.AccountPropsIndex)

        End Sub

        ' ReSharper disable once InconsistentNaming
        Public Sub OkForm(ByVal json As String) Implements IAccountGroupProps.OkForm

            ' Replaces AccountGroupInfo as a whole. Malformed JSON makes the deserializer throw
            ' before DialogResult is set, so the dialog stays open. A literal "null" sets the
            ' property to Nothing.
            AccountGroupInfo = JsonConvert.DeserializeObject(Of GARTARO.Domain.Accounts.AccountGroupInfo)(json)

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

        ' ReSharper disable once InconsistentNaming
        Public Sub CloseForm() Implements IAccountGroupProps.CloseForm
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

        ' ReSharper disable once InconsistentNaming
        Public Function GetAccountInfoData() As String Implements IAccountGroupProps.GetAccountInfoData

            ' An empty string tells the page that nothing has been submitted and the caller has
            ' not preset a value.
            If AccountGroupInfo Is Nothing Then
                Return ""
            End If

            Return JsonConvert.SerializeObject(AccountGroupInfo)

        End Function

#Region "forms"
        ' form caller
        ' ReSharper disable once InconsistentNaming
        Public Function CreateDebtorBankAccount() As String Implements IAccountGroupProps.CreateDebtorBankAccount
            Dim bankAccountBridge As New DebtorAccountBridge
            ' The controller instance must be a MainMenuController, otherwise this cast throws.
            Dim currentManproc As Guid = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId

            Using formDebtorAccount As New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(_name, _date, _
                                                                                    bankAccountBridge, _deptorAccounts, currentManproc, _entityId, False)

            ' NewRow only builds a detached template row. It is not added to the table, and only
            ' its account_type of 3 seeds the initial DebtorBankAccount.
            Dim debtoraccount As DeptorAccountDS.DeptorAccountRow = CType(_deptorAccounts.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
            debtoraccount.account_type = 3
            formDebtorAccount.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(debtoraccount)

            If formDebtorAccount.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim debtorbankaccount As DebtorBankAccount = formDebtorAccount.DebtorBankAccount
                ' Only an account confirmed with OK whose purpose converts to 3 is returned. Any
                ' other purpose, or a cancel, falls through to the empty result.
                If CDbl(debtorbankaccount.BankAccountPurpose) = 3 Then

                    ' Before serialization the remainder is cleared, the starting balance is set
                    ' to the text "0,00", and the balance date becomes today in dd.MM.yyyy form.
                    debtorbankaccount.Remainder = String.Empty
                    debtorbankaccount.StartingBalance = "0,00"
                    debtorbankaccount.BalanceOnDate = DateTime.Now.ToString("dd.MM.yyyy")


                    Return JsonConvert.SerializeObject(debtorbankaccount)
                End If
            End If
            End Using

            ' An empty string tells the page that no account was created.
            Return String.Empty
        End Function
#End Region


        ''' <summary>
        ''' Получает информацию по учетной группы
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AccountGroupInfo() As GARTARO.Domain.Accounts.AccountGroupInfo

#Region "analytics"

        'Аналитика учетной группы
        Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles Me.Shown
            ' Runs on Shown, so it fires once, when the form is first displayed, not on every
            ' activation.
            SendAnalyticsAction()
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(CType(100, Interop.Datamart.DMStatisticSections))
        End Sub

        Public Sub SendAnalyticsAction()
            ' Maps the procedure type to a short label. For example, type 6 gives "КП". Types
            ' outside 1–10 leave the label empty, and the action is still sent with it.
            Dim mode = DBCommon.GetProcedureType(CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ProcedureID)
            Dim ns As String = String.Empty

            Select Case mode
                Case 1, 5
                    ns = "Н"

                Case 2, 6
                    ns = "КП"

                Case 3, 7
                    ns = "ВУ"

                Case 4, 8
                    ns = "ОД"

                Case 9
                    ns = "РД"

                Case 10
                    ns = "РИ"

            End Select

            GoogleAnalytics.Instance().SendAction("Учетная группа", "Учетная группа Залоговый", ns)

        End Sub
#End Region

    End Class
End Namespace
