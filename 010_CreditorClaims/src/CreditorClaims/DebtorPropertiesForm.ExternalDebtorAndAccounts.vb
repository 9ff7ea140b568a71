' Implements the debtor properties dialog's secondary actions and the callbacks a hosted browser
' makes through IExternalDebtor. These include switching the debtor between builder and ordinary
' category along with the procedure's assemblies, bank-account requests and the accounts tab,
' previous-name history, address and passport copying, and the EGRUL extract. Many handlers follow
' the same path: check permission or input, save or read DeptorRow and DebtorAccountData, show a
' modal dialog, then reload fields and send a datamart statistic through the MainMenuController
' singleton. The browser sets IsBusy, which locks closing and the main buttons and keeps the
' physical tab selected until it is cleared.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports GALRIRIX.GARTARO.UIBase
Imports Interop.Datamart
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports System.Web.Script.Serialization

Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
    Inherits Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor

    ''' <summary>
    ''' Toggles the debtor category in both directions. Each direction first changes the debtor's
    ''' category, then reloads the form fields, then retypes the matching assemblies of
    ''' ProjectGroupId so the assemblies agree with the new category.
    ''' </summary>
    Private Sub RefreshDebtorData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeCategory.Click
        If DeptorBO.IsBuilder(DeptorRow) Then

            ' A builder may drop back to an ordinary category only when IsBuilderEmpty reports it
            ' empty; otherwise the switch is refused with a warning and nothing is changed.
            If DeptorBO.IsBuilderEmpty(DeptorRow.deptor_id) Then

                If Alert.YesNo(Nothing, "Изменение категории должника с 'застройщик' на простой тип." & vbNewLine & _
                    "Во всех существующих процедурах банкротства данного должника требования четвертой очереди будут перенесены в третью очередь." & vbNewLine & vbNewLine & _
                    "Вы уверены, что хотите изменить категорию должника?") Then

                    DeptorBO.SetCategoryEmpty(DeptorRow.deptor_id)
                    LoadDebtorFields()
                    ' Every Builder assembly of the procedure group becomes EmployeeWorking. The
                    ' whole set is written back in one Update call after the loop.
                    Dim builderAssemblies = AssemblyBO.GetByManProcIDByType(ProjectGroupId, AssemblyType.Builder)

                    For Each assemblyRow In builderAssemblies.Assembly
                        assemblyRow.type = AssemblyType.EmployeeWorking
                    Next
                    AssemblyBO.Update(builderAssemblies)
                End If
            Else
                Alert.Warning(Nothing, "Нельзя сменить категорию для предприятия-застройщика, так как в процедурах банкротства данного должника имеются объекты строительства или требования кредиторов в очереди участников строительства.")
            End If
        Else
            ' The opposite direction has no emptiness check. The user only has to confirm.
            If Alert.YesNo(Nothing, "Изменение категории должника на 'застройщик'." & vbNewLine & _
                    "Во всех существующих процедурах банкротства данного должника требования третьей очереди будут перенесены в четвертую очередь." & vbNewLine & _
                    "Появится возможность ведения очереди участников строительства и реестра требований о передаче жилых помещений." & vbNewLine & vbNewLine & _
                    "Вы уверены, что хотите изменить категорию должника?") Then

                DeptorBO.SetCategoryBuilder(DeptorRow.deptor_id)
                LoadDebtorFields()

                ' Mirror of the branch above: EmployeeWorking assemblies become Builder and are
                ' saved in one Update.
                Dim workingAssemblies = AssemblyBO.GetByManProcIDByType(ProjectGroupId, AssemblyType.EmployeeWorking)

                For Each assemblyRow In workingAssemblies.Assembly
                    assemblyRow.type = AssemblyType.Builder
                Next

                AssemblyBO.Update(workingAssemblies)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Проверяет есть ли у пользователя права на изменение счетов, если нет выводит сообщение
    ''' </summary>
    Private Sub ShowAccountsReport(ByVal operation As AccountsOperation)
        ' ValidateEnterpriseAccess also saves the debtor, so the request form always opens on
        ' saved data. CanGenerateDocument runs only if access and saving succeeded, because
        ' AndAlso short-circuits.
        If ValidateEnterpriseAccess() AndAlso CanGenerateDocument(operation) Then
            TrackReportStatistics(operation)
            ' The operation is passed to the request form as its integer value. This dialog closes
            ' itself only when the request form returns OK.
            Dim addaccountsForm As New CourtRecords.PacketRequestBankForm(ProjectGroupId, DebtorId, DebtorAccountId, PhysicalId, CInt(operation))
            If addaccountsForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Разбирается с типом обновляемого запроса к банку и обновляет статистику
    ''' </summary>
    ''' <param name="operation">тип обновляемого запроса (запрос, уточнение, сведения о счетах, ..)</param>
    Private Sub TrackReportStatistics(ByVal operation As AccountsOperation)
        ' Statistics go through the application-wide controller, which this code assumes is a
        ' MainMenuController. The cast throws if the instance is of any other type.
        With CType(GARTAROBaseController.Instance, MainMenuController)
            Select Case operation
                Case AccountsOperation.GetState
                    .SendDatamartStatistic(DMStatisticSections.dmssObjectBO)
                    ' GetState counts one section for every procedure and a second one only for
                    ' the simplified and debt-analysis procedure types. Other operations count at
                    ' most one section.
                    If (PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_SIMPLIFIED_MP) OrElse PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_DEBT_ANALYSIS_INV_MP)) Then
                        .SendDatamartStatistic(DMStatisticSections.dmssREPO)
                    End If
                Case AccountsOperation.CloseAddAccounts
                    .SendDatamartStatistic(DMStatisticSections.dmssAddAccounts)
                Case AccountsOperation.CloseUnknownAccounts
                    ' CloseUnknownAccounts is counted only for the E_ARBITR_MP procedure type.
                    ' Operations not listed in the Select send nothing.
                    If PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_ARBITR_MP) Then
                        .SendDatamartStatistic(DMStatisticSections.dmssSecondStepAddAccounts)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Returns False on any exception, including one thrown by SaveDebtor, and shows the exception
    ''' message in that case.
    ''' </summary>
    Private Function ValidateEnterpriseAccess() As Boolean
        Try
            ' Outside enterprise mode there is no permission check, and the debtor is saved
            ' straight away.
            If (Common.g_IsEnterprise) Then
                If (Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
                    Return False
                Else
                    SaveDebtor()
                    Return True
                End If
            Else
                SaveDebtor()
                Return True
            End If
        Catch ex As Exception
            Alert.Warning(Me, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Возвращает строку с данными должника в Json
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadDebtor() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.LoadDebtor
        Try
            ' Returns the raw json column of the debtor row. Any exception while reading it is
            ' turned into Nothing for the browser.
            Return DeptorRow.json
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Действия с браузером должника
    ''' </summary>
    ''' <param name="actions">Действие</param>
    Public Sub RunAjaxActions(ByVal callback As Object) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.ajax
        ' Only the constructor runs and the helper instance is not kept, so all handling of the
        ' callback happens during construction.
        Dim ajax As New GALRIRIX.GARTARO.SharpUtils.DebtorAjaxHelper(Me.UcPhysicalProps1.Browser, callback)
    End Sub

    Public Function GetDebtorSex() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.GetDebtorSex
        Try
            ' A False value maps to "female" and any other value to "male". If reading the column
            ' throws, for example when the value is null, the browser gets Nothing.
            Return (IIf(DeptorRow.sex = False, "female", "male")).ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Открыт ли сейчас форма с физическими лицами
    ''' </summary>
    ''' <param name="open">Открыто или нет</param>
    ''' <remarks></remarks>
    Public Sub IsOpenPropsForm(ByVal open As Boolean) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.IsOpenPropsForm
        ' The browser calls this with True while its person form is open. Close, OK, Cancel and
        ' Print stay disabled until it calls again with False.
        Me.IsBusy = open
        Me.CloseEnabled = Not Me.IsBusy
        Me.btnOk.Enabled = Not Me.IsBusy
        Me.btnCancel.Enabled = Not Me.IsBusy
        Me.btnPrint.Enabled = Not Me.IsBusy

        ' The package button is adjusted only while it is visible. While busy it stays disabled
        ' even if spouses exist.
        If Me.PackageSpousesWardsButton.Visible Then
            Me.PackageSpousesWardsButton.Enabled = Not Me.IsBusy AndAlso Me.HasSpouses()
        End If

    End Sub

    ''' <summary>
    ''' Saves first when the input is valid, so the package form works on stored data. If the input
    ''' was invalid, nothing is saved and this dialog closes once the package form is done.
    ''' </summary>
    Private Sub OpenSpouseForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackageSpousesWardsButton.Click
        Dim isbtnOkEnabled = Me.ValidateInput()

        If (isbtnOkEnabled) Then Me.OnSaveClicked(Me, Nothing)

        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssDebtor)
        ' Opens the request package with the Spouse party role. LoadDebtorFields afterwards picks
        ' up whatever that form changed.
        Dim packageForm As New PacketRequestForm(ProjectGroupId, DebtorId, DebtorAccountId, PhysicalId, PartyRole.Spouse, Nothing)
        packageForm.ShowDialog(Me)
        LoadDebtorFields()

        If Not isbtnOkEnabled Then
            Me.Close()
        End If
    End Sub

    Private Sub OnTabPropsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabProps.SelectedIndexChanged
        ' The button appears only on the physical-person tab and only for procedure types that
        ' DBCommon.ProcedureWithPacketRequest accepts for PhysicalId.
        Me.PackageSpousesWardsButton.Visible = Me.tabProps.SelectedTab Is Me.tabPropsPhysical And DBCommon.ProcedureWithPacketRequest(PhysicalId)

        If Me.PackageSpousesWardsButton.Visible Then
            Me.PackageSpousesWardsButton.Enabled = Me.HasSpouses
        End If

        ' While the browser is busy, any tab switch is undone so the user stays on the physical
        ' tab.
        If Me.IsBusy Then
            Me.tabProps.SelectedTab = Me.tabPropsPhysical
        End If
    End Sub

    ''' <summary>
    ''' Prefers the browser's current JSON, which holds unsaved edits, and falls back to the loaded
    ''' PhysicalModel when the browser content is null or empty. The result is True when at least
    ''' one spouse is listed.
    ''' </summary>
    Private Function HasSpouses() As Boolean
        Dim json = UcPhysicalProps1.Content

        Dim model As DebtorPhysicalModel
        If String.IsNullOrEmpty(json) Then
            model = PhysicalModel
        Else
            model = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(json)
        End If
        Return model.spouses.Count > 0
    End Function

    ''' <summary>
    ''' Builds the registration address in full form from postcode, region, city and street. It
    ''' copies only non-empty text, because Clipboard.SetText rejects an empty string.
    ''' </summary>
    Private Sub CopyAddress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles CopyRegAddressLink.LinkClicked
        Dim address As String = StringUtils.Address(txtIndex.Text, cmbRegion.Text, txtCity.Text, txtAddress.Text, StringUtils.AddressForm.Full)
        If Not String.IsNullOrEmpty(address) Then
            Clipboard.SetText(address)
        End If
    End Sub

    ''' <summary>
    ''' Same as CopyAddress but for the second, actual address fields.
    ''' </summary>
    Private Sub CopyAddressSecond(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles CopyRealAddressLink.LinkClicked
        Dim address As String = StringUtils.Address(txtIndex2.Text, cmbRegion2.Text, txtCity2.Text, txtAddress2.Text, StringUtils.AddressForm.Full)
        If Not String.IsNullOrEmpty(address) Then
            Clipboard.SetText(address)
        End If
    End Sub
    Private Sub OnEgrulExtractClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExtractFromEGRUL.Click
        ' License data is refreshed first so an expired support date is caught at once. In that
        ' case a support form is shown and no extract is requested.
        Global.CreditorClaims.GartaroState.RefreshLicenseData()
        If (Global.CreditorClaims.GartaroState.MaxSupportDate < DateTime.Now) Then
            Dim schedule As New SupportRequiredForm
            schedule.StartPosition = FormStartPosition.CenterParent
            schedule.ShowDialog(Me)
            Exit Sub
        End If
        ' At least one of OGRN or INN is required. With only INN the request still goes ahead,
        ' after a notice that the result may be imprecise.
        If (String.IsNullOrEmpty(txtOgrn.Text) AndAlso String.IsNullOrEmpty(txtINN.Text)) Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
            Exit Sub
        End If
        If (String.IsNullOrEmpty(txtOgrn.Text)) Then
            Alert.Info(Me, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
        End If

        ' The extract is saved into the current procedure's storage folder. The short name is
        ' passed when filled, otherwise the full name.
        Dim folderPath As String = FileStorageBO.GetProcedureFolderPath(Global.CreditorClaims.GartaroState.Manager_ID, Me.GARTAROState.DebtorID, Me.GARTAROState.ProcedureID, Nothing)
        ' GenerateExtract returning False means the registry had no matching entry, so the user is
        ' asked to check OGRN and INN.
        If Not ExtractFromEGRUL.GenerateExtract(txtINN.Text, txtOgrn.Text, folderPath, CStr(IIf(String.IsNullOrEmpty(txtName.Text), txtFullName.Text, txtName.Text))) Then
            Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & Chr(13) & Chr(10) & _
              "Проверьте правильность заполнения полей ОГРН и ИНН.")
        End If

    End Sub

    Private Sub PreviousFio1Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO1.PasteButtonClicked
        CopyPreviousFio(ctlPreviousFIO1)
    End Sub

    Private Sub PreviousFio2Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO2.PasteButtonClicked
        CopyPreviousFio(ctlPreviousFIO2)
    End Sub

    Private Sub PreviousFio3Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO3.PasteButtonClicked
        CopyPreviousFio(ctlPreviousFIO3)
    End Sub

    Private Sub PreviousFio4Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO4.PasteButtonClicked
        CopyPreviousFio(ctlPreviousFIO4)
    End Sub

    Private Sub PreviousFio5Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO5.PasteButtonClicked
        CopyPreviousFio(ctlPreviousFIO5)
    End Sub

    ''' <summary>
    ''' Fills the clicked previous-name control from the nearest earlier filled entry, or from the
    ''' debtor's current name.
    ''' </summary>
    Private Sub CopyPreviousFio(ByVal poorHistory As PersonNameInput)
        Dim newFIO = FindPreviousFio(poorHistory)
        SetPreviousFio(poorHistory, newFIO.Lastname, newFIO.Firstname, newFIO.Middlename)
    End Sub

    ''' <summary>
    ''' Finds the position of the clicked control among the five, then walks backwards to the
    ''' nearest earlier control whose formatted text is not blank. For example, pasting into control
    ''' 4 when control 2 is filled and control 3 is blank returns control 2's name.
    ''' </summary>
    Private Function FindPreviousFio(ByVal curPoorHistory As PersonNameInput) As DebtorFIO
        Dim poorHistories = New PersonNameInput() {ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5}
        Dim poorHistoryNumber As Integer = -1

        For i = 0 To poorHistories.Length - 1
            If curPoorHistory.Equals(poorHistories(i)) Then
                poorHistoryNumber = i
                Exit For
            End If
        Next

        ' Control 1 (index 0), or a control not in the array (index -1), skips the search. Both
        ' fall through to the debtor's current physical name.
        If (poorHistoryNumber > 0) Then
            For i As Integer = poorHistoryNumber - 1 To 0 Step -1
                If Not String.IsNullOrEmpty(FormatFioText(poorHistories(i)).Trim(" "c)) Then Return ReadPreviousFio(poorHistories(i))
            Next
        End If

        Return ReadPhysicalFio()
    End Function

    ''' <summary>
    ''' формирует текстовое представление предыдущих фио
    ''' </summary>
    Private Sub UpdateFormulationExample(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO5.FIOChanged, ctlPreviousFIO4.FIOChanged, ctlPreviousFIO3.FIOChanged, ctlPreviousFIO2.FIOChanged, ctlPreviousFIO1.FIOChanged
        Dim prevFIOs = Me.CollectPreviousFios()
        ' The current name comes from the saved DeptorRow, not from unsaved edits on the form. It
        ' is combined with every previous name collected from the five controls.
        Dim formulation = Deptor.PreviousFIOFormulation.GetFullFormulation(New DebtorFIO With {.Lastname = Me.DeptorRow.last_name, .Firstname = Me.DeptorRow.first_name, .Middlename = Me.DeptorRow.middle_name}, prevFIOs, False)
        Me.FormulationExampleBox.Text = formulation
    End Sub

    ''' <summary>
    ''' Opens the accounts editor. Data is reloaded only when the editor returns OK and reports
    ''' itself ready.
    ''' </summary>
    Private Sub OnDeptorAccountsEdit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCards.Click
        Dim formCards As New DebtorCardsForm(DebtorAccountId, PhysicalId, ProjectGroupId)
        formCards.StartPosition = FormStartPosition.CenterParent
        If (formCards.ShowDialog(Me) = DialogResult.OK AndAlso formCards._isReady) Then
            ' DebtorAccountData is replaced with a fresh copy from the database. Field loading and
            ' both account lists are then rebuilt from it, in that order.
            DebtorAccountData = DeptorAccountBO.GetByDeptorId(DebtorAccountId)
            LoadDebtorFields()
            ReloadAccounts()
            RefreshAccountList()
        End If
    End Sub

    ''' <summary>
    ''' The getter returns IsInitialized, which the setter also writes. So it reflects the last
    ''' value set here, as long as nothing else changes that field.
    ''' </summary>
    Public Property CloseEnabled As Boolean
        Get
            Return IsInitialized
        End Get
        Set(ByVal value As Boolean)
            ' Enables or disables an entry of the window's system menu, passing 0 when enabling
            ' and 1 when disabling.
            EnableMenuItem(GetSystemMenu(Me.Handle, False), 61536, If(value, 0, 1))
            IsInitialized = value
        End Set
    End Property

    Public Function OpenPhysicIncomeForm(ByVal incomesJson As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.OpenPhysicIncomeForm
        ' Income JSON from the browser is deserialised here. A null or empty string starts the
        ' window with an empty list.
        Dim serializer As New JavaScriptSerializer()
        Dim incomes As List(Of PhysicIncomes) = Nothing
        If Not String.IsNullOrEmpty(incomesJson) Then
            incomes = serializer.Deserialize(Of List(Of PhysicIncomes))(incomesJson)
        Else
            incomes = New List(Of PhysicIncomes)()
        End If
        Dim licenseId As String = LicenseService.License.license_id
        Dim isReadOnly As Boolean = False
        Dim incomeWindow As New Global.GARTARO.Data.CS.Debtor.Forms.PhysicIncomeWindow(DebtorAccountId, incomes, licenseId, isReadOnly, Global.CreditorClaims.GartaroState.MaxSupportDate)
        incomeWindow.StartPosition = FormStartPosition.CenterParent
        ' The Finally block detaches both statistic handlers and disposes the window even if
        ' ShowDialog throws, so the form holds no reference to a disposed window.
        Try
            AddHandler incomeWindow.AddedIncome, AddressOf OnAddedIncome
            AddHandler incomeWindow.ImportIncome, AddressOf OnImportIncome
            If incomeWindow.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                incomes = incomeWindow.GetFormData()
            End If
        Finally
            RemoveHandler incomeWindow.AddedIncome, AddressOf OnAddedIncome
            RemoveHandler incomeWindow.ImportIncome, AddressOf OnImportIncome
            incomeWindow.Dispose()
        End Try
        ' On cancel, the input list is serialised back unchanged. For example, an empty input
        ' string comes back as "[]".
        Return serializer.Serialize(incomes)
    End Function

    Private Sub OnAddedIncome()
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssPhysicIncomeAdded)
    End Sub

    Private Sub OnImportIncome()
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssPhysicIncomeImport)
    End Sub

    Public Sub OnSaveSpouse() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.OnSaveSpouse
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssSpouseSaved)
    End Sub

    Public Sub OnSaveDependent() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.OnSaveDependent
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssDependentSaved)
    End Sub

    Public Sub OnAddPreviousSpouseFIO() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.OnAddPreviousSpouseFIO
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.dmssPreviousSpouseFIO)
    End Sub

    Public Function OpenAddressForm(ByVal addressJson As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.OpenAddressForm
        ' Uses Newtonsoft here, unlike the income dialog. Returns Nothing on cancel so the browser
        ' can tell that no address was chosen.
        Dim addressData As GALRIRIX.GARTARO.Domain.Address.Address = JsonConvert.DeserializeObject(Of GALRIRIX.GARTARO.Domain.Address.Address)(addressJson)
        Dim addressDialog As New GALRIRIX.GARTARO.WebForms.AddressForm.FormAddress(addressData, Nothing)
        If addressDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Return JsonConvert.SerializeObject(addressDialog.Address)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads incomes from the json of the first row of _deptorDataSet, not from the browser.
    ''' </summary>
    Public Function GetPhysicIncome(ByVal index As Integer) As PhysicIncomes
        Try
            Dim model As DebtorPhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(_deptorDataSet.Deptor(0).json)
            ' An index past the end, such as 3 for three incomes, yields Nothing. A negative index
            ' throws inside the Try and, like any other failure, is rethrown wrapped in a
            ' BOException.
            If index > model.incomes.Count - 1 Then
                Return Nothing
            End If
            Return model.incomes(index)
        Catch ex As Exception
            Throw New BOException("Ошибка при получении доходов должника", ex)
        End Try
    End Function

    Public Sub UpdateBtnOk(ByVal enabled As Boolean) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.UpdateBtnOk
        btnOk.Enabled = enabled
    End Sub

    Private Sub SyncPensionerCheckbox(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbIsEmployable.CheckedChanged
        ' Keeps the two radio buttons opposite whenever the employable state changes.
        rbIsPensioner.Checked = Not rbIsEmployable.Checked
    End Sub

    Private Sub OnCopyChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRegion.TextChanged
        ' With the copy box checked, a region change is copied to the second address at once. The
        ' OK button is then revalidated against the new text.
        If chbCopy.Checked Then CopyRegistrationAddress()
        btnOk.Enabled = ValidateInput()
    End Sub

    Private Sub UpdatePackageButtonColor(sender As Object, e As EventArgs) Handles PackageSpousesWardsButton.EnabledChanged
        ' The button has one fixed color while enabled and a different fixed color while disabled,
        ' set each time its Enabled state changes.
        If Me.PackageSpousesWardsButton.Enabled Then
            Me.PackageSpousesWardsButton.BackColor = Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Else
            Me.PackageSpousesWardsButton.BackColor = Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        End If
    End Sub

    Private Sub UpdateRegionDropDownStyle(sender As Object, e As EventArgs) Handles cmbRegion.SelectedIndexChanged
        ' A chosen list entry locks the box to list-only mode. With no selection (-1) the box
        ' returns to editable mode so a region can be typed.
        If Me.cmbRegion.SelectedIndex <> -1 Then
            Me.cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            Me.cmbRegion.DropDownStyle = ComboBoxStyle.DropDown
        End If


    End Sub
    
    Private Sub UpdateSecondRegionDropDownStyle(sender As Object, e As EventArgs) Handles cmbRegion2.SelectedIndexChanged
        If Me.cmbRegion2.SelectedIndex <> -1 Then
            Me.cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            Me.cmbRegion2.DropDownStyle = ComboBoxStyle.DropDown
        End If
    End Sub

    Private Sub CopyPassportData(sender As Object, e As EventArgs) Handles CopyPassportLink.LinkClicked
        Dim passportText As String = String.Empty
        If (Me.lnkPassport.Passport IsNot Nothing) Then
            passportText = Me.lnkPassport.Passport.ToString
        End If

        ' The tooltip shows for 2000 ms, 5 pixels beyond the link's bottom-right corner. Hiding it
        ' first restarts the tooltip on repeated clicks.
        Dim showTime = 2000

        If (Not String.IsNullOrEmpty(passportText)) Then
            Clipboard.SetText(passportText)
            Me.CopyPassportToolTip.Hide(Me)
            Me.CopyPassportToolTip.Show("Паспортные данные скопированы в буфер обмена.", CopyPassportLink, (CopyPassportLink.Width + 5), (CopyPassportLink.Height + 5), showTime)
        Else
            Me.CopyPassportToolTip.Hide(Me)
            Me.CopyPassportToolTip.Show("Укажите паспортные данные для копирования в буфер обмена.", CopyPassportLink, (CopyPassportLink.Width + 5), (CopyPassportLink.Height + 5), showTime)
        End If
    End Sub

#Region "Счета (вкладка)"

    ''' <summary>
    ''' Precondition: at least one item is selected, since SelectedItems(0) throws otherwise. Both
    ''' optional ByRef arguments receive the selected index and whether it is the last row.
    ''' </summary>
    Private Function GetSelectedAccount(Optional ByRef index As Integer = 0, Optional ByRef isEndOfList As Boolean = False) As DeptorAccountDS.DeptorAccountRow
        index = lstAccounts.SelectedItems(0).Index
        isEndOfList = index = lstAccounts.Items.Count - 1 'Если true значит выделена строка «Показать конец списка».
        Return CType(lstAccounts.SelectedItems(0).Tag, DeptorAccountDS.DeptorAccountRow)
    End Function

    Private Function GetDeptorAccounts() As List(Of DeptorAccountDS.DeptorAccountRow)
        Return DebtorAccountData.DeptorAccount.ToList()
    End Function

    ''' <summary>
    ''' Adds the three purpose entries in a fixed order and attaches OnAccountTypeMenuItemClick to
    ''' each of them.
    ''' </summary>
    Private Sub InitAccountTypeMenu()
        mnuBtnAccountType.Menu.Items.Add("Основным")
        mnuBtnAccountType.Menu.Items.Add("Для задатков")
        mnuBtnAccountType.Menu.Items.Add("Залоговым")

        For i As Integer = 0 To mnuBtnAccountType.Menu.Items.Count - 1
            AddHandler CType(mnuBtnAccountType.Menu.Items(i), ToolStripMenuItem).Click, AddressOf OnAccountTypeMenuItemClick
        Next

    End Sub

    ''' <summary>
    ''' Only deposit (ES) and pledge (OLS) accounts are checked; every other account type passes. An
    ''' ES account is looked up in the AccountER accounting group, an OLS account in AccountOLS.
    ''' </summary>
    Public Function ValidateAccountType(ByVal messageFormat As String) As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.ValidateAccount
        Dim account As DeptorAccountDS.DeptorAccountRow
        Dim count As Integer = 0
        Dim isEndOfList As Boolean = False
        account = GetSelectedAccount(count, isEndOfList)

        If account.account_type = DBCommon.DeptorAccountType.ES OrElse account.account_type = DBCommon.DeptorAccountType.OLS Then
            Dim acc_grp = GARTARO.Domain.AccountingGroupsEnum.AccountER
            If account.account_type = DBCommon.DeptorAccountType.OLS Then
                acc_grp = GARTARO.Domain.AccountingGroupsEnum.AccountOLS
            End If

            ' Nothing here means the procedure has no account in that accounting group, and the
            ' account is allowed.
            Dim accountRow As AccountDS.AccountRow = AccountBO.GetByGroupAndManprocId(Me.GARTAROState.ManProcId, acc_grp).Account.FirstOrDefault()
            Dim canDelete As Boolean = True
            'Nothing если удаляется какой-нибудь счет не назначения
            If accountRow IsNot Nothing AndAlso AccountTransactionBO.CheckAccountTransactionsByAccountId(accountRow.account_id) Then

                ' Refuses only when that group account has transactions and the selected account
                ' is the only non-deleted debtor account. For example, a single ES account against
                ' a group account with transactions returns False after the message.
                If GetDeptorAccounts().Where(Function(a) a IsNot account AndAlso a.RowState <> DataRowState.Deleted).ToList().Count = 0 Then

                    ' messageFormat receives the purpose name as {0}, chosen from the selected
                    ' account's type.
                    Alert.Info(Me, String.Format(messageFormat, (If(account.account_type = DBCommon.DeptorAccountType.ES, "для Задатков", "Залоговый"))))
                    canDelete = False
                End If
            End If

            Return canDelete
        End If
        Return True
    End Function

    Public Sub SetAccountType(ByVal accountType As Integer) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor.SetSelectedAccount
        'Дополнительная проверка прав на изменение счетов (изменение назначения)
        Try
            ' Without update permission in enterprise mode, the method stops with a warning. If
            ' the check itself throws, the method stops silently.
            If (Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
                Exit Sub
            End If

        Catch ex As Exception
            Exit Sub
        End Try

        Dim accIndex As Integer = 0
        Dim isEndOfList As Boolean = False
        Dim debtorAccount = GetSelectedAccount(accIndex, isEndOfList)

        ' Parsed as (type set AndAlso type differs) OrElse type null. So confirmation is asked
        ' whenever the purpose actually changes or was unset, and skipped when the same purpose is
        ' applied again.
        If (Not debtorAccount.Isaccount_typeNull) AndAlso debtorAccount.account_type <> accountType OrElse debtorAccount.Isaccount_typeNull Then
            Dim preText As String = String.Empty
            Dim naznacenie As String = String.Empty

            If debtorAccount.Isaccount_typeNull Then
                preText = String.Empty
            Else

                ' The current purpose is described only for main and deposit accounts. Any other
                ' existing type leaves the phrase empty.
                Select Case debtorAccount.account_type
                    Case DBCommon.DeptorAccountType.Default
                        preText = " назначен счётом основным"
                    Case DBCommon.DeptorAccountType.ES
                        preText = " назначен счётом для задатков"
                    Case Else
                        preText = String.Empty
                End Select
            End If

            Select Case accountType
                Case DBCommon.DeptorAccountType.Default
                    naznacenie = "основным"
                Case DBCommon.DeptorAccountType.ES
                    naznacenie = "счётом для задатков"
                Case DBCommon.DeptorAccountType.OLS
                    naznacenie = "счётом для залогов"
            End Select

            ' Placeholder {4} inserts a blank line twice in the message. Answering No leaves every
            ' row untouched.
            Dim message As String = String.Format("Счёт {0} в {1} {2}. {4} Вы уверены, что хотите назначить этот счёт {3}? {4} После изменения назначения будет произведён пересчет остатков", debtorAccount.account, debtorAccount.bank_fullname, preText, naznacenie, vbNewLine & vbNewLine)
            If Not Alert.YesNo(Me, message) Then
                Exit Sub
            End If
        End If

        'Снимаем со всех счетов признак основного и устанавливаем статус "основной" переданному счёту
        For Each currentAccount As DeptorAccountDS.DeptorAccountRow In DebtorAccountData.DeptorAccount
            ' Deleted rows and the selected row are skipped. Only main and deposit purposes are
            ' exclusive: another Default account loses its purpose and active flag, another ES
            ' account loses only its purpose, and OLS accounts are never demoted.
            If (currentAccount.RowState <> DataRowState.Deleted AndAlso currentAccount IsNot debtorAccount) Then
                If Not (currentAccount.Isaccount_typeNull) AndAlso currentAccount.account_type = DBCommon.DeptorAccountType.Default AndAlso accountType = DBCommon.DeptorAccountType.Default Then
                    'делаем счёт «не основным» и «не активным» 
                    currentAccount.account_type = 0
                    currentAccount.is_active = False
                ElseIf Not currentAccount.Isaccount_typeNull AndAlso currentAccount.account_type = DBCommon.DeptorAccountType.ES AndAlso accountType = DBCommon.DeptorAccountType.ES Then
                    currentAccount.account_type = 0
                End If
            End If
        Next

        ' Only the main account is active, so assigning any other purpose also clears the active
        ' flag of the selected account.
        If accountType = DBCommon.DeptorAccountType.Default Then
            debtorAccount.is_active = True
        Else
            debtorAccount.is_active = False
        End If

        debtorAccount.account_type = accountType
        ' All rows, including the demoted ones, are saved in one UpdateAll. The list and button
        ' states are then rebuilt from the saved data.
        DeptorAccountBO.UpdateAll(DebtorAccountData)
        RefreshAccountList()
        SetActionButtonsEnabled()
    End Sub

    Private Function CanGenerateDocument(ByVal operation As AccountsOperation) As Boolean
        ' Any operation other than 0 and CloseAddAccounts passes at once. Only those two values
        ' reach the list checks below.
        If operation <> 0 AndAlso operation <> AccountsOperation.CloseAddAccounts Then
            Return True
        End If

        ' Operation 0 for the personal-status, competitive and arbitration procedure types
        ' additionally needs an active account.
        Dim isAccountProcedure As Boolean = operation = 0 AndAlso _
            (PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_PERSONAL_STATUS_PROPERTY) OrElse _
             PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_COMPETITIVE_MP) OrElse _
             PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.E_ARBITR_MP))
        Dim isPurposeRequest As Boolean = operation = AccountsOperation.CloseAddAccounts OrElse operation = AccountsOperation.BlockAccounts
        Dim activeExists As Boolean = HasActiveAccounts()
        Dim hasAccounts As Boolean
        ' When a purpose request has an active account, that account is not counted, so more than
        ' one list item is needed. For example, one item that is active yields no accounts and a
        ' warning.
        If isPurposeRequest AndAlso HasActiveAccounts() Then
            hasAccounts = lstAccounts.Items.Count > 1
        Else
            hasAccounts = lstAccounts.Items.Count > 0
        End If

        If Not hasAccounts Then
            If isPurposeRequest Then
                Alert.Warning(Me, "В списке нет счетов для формирования данного документа (запрос  формируется для счетов назначенных залоговыми, для задатков, а также для счетов без назначения)")
            Else
                Alert.Warning(Me, "В списке нет счетов для формирования данного документа")
            End If
            Return False

        ElseIf isAccountProcedure AndAlso Not activeExists Then

            Alert.Warning(Me, "В списке нет счетов для формирования данного документа")
            Return False
        End If

        Return True
    End Function

    Private Function HasActiveAccounts() As Boolean
        'пробегаю все строки
        For Each am_aa As DeptorAccountDS.DeptorAccountRow In DebtorAccountData.DeptorAccount.Rows
            ' Deleted rows and rows with a null is_active are skipped. The first active row ends
            ' the search.
            If am_aa.RowState <> DataRowState.Deleted AndAlso Not am_aa.Isis_activeNull AndAlso am_aa.is_active Then 'если есть хоть один счёт, чтоб можно было сделать запрос в банк, то выходим из функции
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub UpdateNoteText()
        ' With nothing selected, the note is cleared. Otherwise it shows the state of the first
        ' selected account.
        If lstAccounts.SelectedItems.Count = 0 Then

            'если не выделено ни одного счета, то обнуляем состояние счета
            NoteBox.Text = String.Empty
        Else
            'выделяем выделенный счет
            Dim account As DeptorAccountDS.DeptorAccountRow = CType(lstAccounts.SelectedItems(0).Tag, DeptorAccountDS.DeptorAccountRow)
            NoteBox.Text = GetAccountNote(account)
        End If
    End Sub

    Private Function GetAccountNote(ByVal account As DeptorAccountDS.DeptorAccountRow) As String
        Dim txtState = "Счет открыт"
        If DBCommon.BoolDBValue(account, "is_close") Then
            txtState = "Счет закрыт. Дата закрытия: " & DBCommon.StringDBValue(account, "close_date", DBCommon.DBTypeEnum.Date)
        End If

        ' A blocked account replaces the open or closed text entirely. So a closed and blocked
        ' account shows only the blocked text, with its date when one is set.
        If DBCommon.BoolDBValue(account, "is_blocked") Then
            txtState = "Счет заблокирован"
            If Not account.Isblocked_dateNull Then txtState = txtState & ". Дата блокировки: " & DBCommon.StringDBValue(account, "blocked_date", DBCommon.DBTypeEnum.Date)
        End If

        Return txtState
    End Function

#End Region

End Class
End Namespace
