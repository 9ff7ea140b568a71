' Validates the creditor-claim item dialog, rearranges it for the selected item group, saves it
' into the item row and manages the item's attached files. ValidateForm marks every input against
' one ValidationContext, and its result sets btnOk.Enabled after each group change, account-type
' change or dependent edit; OK runs it again before saving. GroupType, read from the selected
' group, splits the form into object fields (types below 5) and money fields (types 5 and 6). The
' bidding tab is updated by a round trip: DataSave copies the page into a model, one or two fields
' are replaced, and DataLoad writes it back. Across handlers the code shares GroupType,
' _lastGroupId, _isClosing, _accountData and _attachedFile.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.DataGrid
Imports GALRIRIX.GARTARO.UIBase
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports GALRIRIX.GARTARO.Report
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.PersonalProperty


Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Private Fields"

#End Region


    ''' <summary>
    ''' Checks the whole form and returns the context's Validated result. Inputs that do not apply
    ''' to the current GroupType or checkbox state are marked valid rather than skipped, so error
    ''' marks left from an earlier group or state are cleared. Its only side effect is on those
    ''' marks, which is why it can run on nearly every edit.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim validation As New GALRIRIX.GARTARO.Common.Validation.ValidationContext(tipValidation)

        validation.ValidateRequired(txtItemNumber)
        ' The required check and the integer check are separate, so an empty number gets a
        ' required error instead of a parse error; accepted values run from 1 to 99999999.
        validation.ValidateInteger(txtItemNumber, 1, 99999999)
        ' The result of the group's required check goes to pvGroup as well, so that indicator
        ' follows the combo's state.
        pvGroup.ControlValidate(validation.ValidateRequired(comboGroups))
        validation.ValidateRequired(txtName)

        ' Tracks only the creditor selection, so it can be passed to pvClaims below on its own;
        ' the context's overall result covers every field.
        Dim isClaimValidateOK = True

        ' Types 1 to 4 are object-like items that use pnlObject; types 5 and 6 use the money panel
        ' checked further down.
        If GroupType < 5 Then
            ' The year must be exactly four digits, so a two-digit or five-digit entry fails.
            validation.ValidateRegEx(txtMadeYear, "^\d{4}$", "Введенное значение не является годом")
            ' The lower bound 0.0001 rejects a zero quantity while still allowing fractional
            ' amounts.
            validation.ValidateDouble(txtQuantity, 0.0001, 999999999999.99)
            validation.ValidateCurrency(txtPriceBalance, 0.0, Double.MaxValue)
            validation.ValidateCurrency(txtPricePermanent, 0.0, Double.MaxValue)
            validation.ValidateCurrency(txtPriceEstimation, 0.0, Double.MaxValue)

            ' A pledged item needs a creditor. An entry whose ClaimID is Guid.Empty is treated the
            ' same as no selection.
            If cbItemDeposit.Checked Then
                Dim selectedItem As Object = cmbClaim.SelectedItem
                If selectedItem Is Nothing Then

                    validation.MarkError(cmbClaim, "Выберите кредитора")
                    isClaimValidateOK = False
                Else

                    ' This assumes cmbClaim holds only CreditorClaimComboItem entries; any other
                    ' item type would make DirectCast throw.
                    Dim claimCmbItem = DirectCast(selectedItem, CreditorClaimComboItem)
                    If claimCmbItem.ClaimID = Guid.Empty Then
                        validation.MarkError(cmbClaim, "Выберите кредитора")
                        isClaimValidateOK = False
                    Else
                        validation.MarkValid(cmbClaim)
                    End If
                End If
            Else
                validation.MarkValid(cmbClaim)
            End If

            ' A write-off needs a valid, non-empty date and a reason. Without a write-off, both
            ' fields are cleared of errors.
            If cbIsWriteOff.Checked Then
                validation.ValidateDate(mtbWriteOffDate)
                validation.ValidateRequired(mtbWriteOffDate)
                validation.ValidateRequired(txtWriteOffReason)
            Else
                validation.MarkValid(mtbWriteOffDate)
                validation.MarkValid(txtWriteOffReason)
            End If
        Else
            validation.MarkValid(txtMadeYear)
            validation.MarkValid(txtQuantity)
            validation.MarkValid(txtPriceBalance)
            validation.MarkValid(txtPricePermanent)
            validation.MarkValid(txtPriceEstimation)
            validation.MarkValid(cmbClaim)
        End If

        ' pvClaims is updated only while it is shown and enabled. OnGroupChanged shows it for
        ' types below 5, and RefreshDependentControls enables it together with cbItemDeposit.
        If pvClaims.Visible And pvClaims.Enabled Then
            pvClaims.ControlValidate(isClaimValidateOK)
        End If

        ' Money groups need a non-negative sum. When comboType6Types has index 1 selected, a
        ' currency and an account from lstAccount are also required.
        If GroupType >= 5 Then
            validation.ValidateRequired(txtSum)
            validation.ValidateCurrency(txtSum, 0.0, Double.MaxValue)

            If comboType6Types.SelectedIndex = 1 Then
                validation.ValidateRequired(comboValuta)
                validation.ValidateListControlSelection(lstAccount)
            Else
                validation.MarkValid(comboValuta)
                validation.MarkValid(lstAccount)
            End If
        Else
            validation.MarkValid(txtSum)
            validation.MarkValid(comboValuta)
            validation.MarkValid(lstAccount)
        End If

        ' The bounds cover the whole Double range, so only the form of the number can make the
        ' area check fail.
        If panelRealEstate.Enabled Then
            validation.ValidateDouble(txtSquareObject, Double.MinValue, Double.MaxValue)
        End If

        ' The sold and mortgagee sub-controls add their own field checks to the same context, so
        ' their errors also decide Validated.
        If ItemSold1.Visible Then
            ItemSold1.ValidateFields(validation)
        End If
        If ItemOwnedbyMortgagee.Visible() Then
            ItemOwnedbyMortgagee.ValidateInput(validation)
        End If

        ' Both registration dates are optional: they are checked only when the box has text, and
        ' are cleared otherwise or when the real-estate panel is hidden.
        If panelRealEstate.Visible Then
            If Not String.IsNullOrEmpty(mtbDateReg.Text) Then
                validation.ValidateDate(mtbDateReg)
            Else
                validation.MarkValid(mtbDateReg)
            End If

            If Not String.IsNullOrEmpty(mtbDateRegTerminationRight.Text) Then
                validation.ValidateDate(mtbDateRegTerminationRight)
            Else
                validation.MarkValid(mtbDateRegTerminationRight)
            End If
        Else
            validation.MarkValid(mtbDateReg)
            validation.MarkValid(mtbDateRegTerminationRight)
        End If

        Return validation.Validated
    End Function



    ''' <summary>
    ''' Rebuilds the form for a new group. The group row is fetched and GroupType set first, then
    ''' panels, tabs and enabled states are laid out, then the bidding page is refreshed. After that
    ''' the form is validated and RefreshDependentControls reapplies the checkbox-driven states. The
    ''' new group id is cached last, because the bidding check compares against the previous one.
    ''' </summary>
    Private Sub OnGroupChanged(sender As Object, e As EventArgs) Handles comboGroups.SelectedIndexChanged
        'комбо пустое
        If comboGroups.SelectedIndex = -1 Then
            ' With no group selected, the required check on comboGroups fails, which disables OK.
            ' Clearing the cached id makes the next pick count as a change.
            btnOk.Enabled = ValidateForm() 'делаем недоступной кнопку ок
            _lastGroupId = Nothing
            Return
        End If

        ' GroupIds is indexed in step with the combo's items. If no group row comes back, the user
        ' is warned and the dialog closes.
        Dim dsGroups As ItemGroupDS = BO.ItemGroupBO.GetById(GroupIds(comboGroups.SelectedIndex))
        If dsGroups.ItemGroup.Count = 0 Then
            Alert.Warning(Me, "Ошибка при получении данных группы.")
            Close()
            Return
        End If
        Dim etGroupInfo As ItemGroupDS.ItemGroupRow = dsGroups.ItemGroup(0)


        ' GroupType is set before any layout or validation code reads it.
        GroupType = dsGroups.ItemGroup(0).group_type

        LoadAssetTags(etGroupInfo)

        'если у нас материальные ценности(5 и 6 тип), то использем панель денежных средств, если не кто, то остальные данные
        pnlMoney.Visible = GroupType >= 5
        pnlMoney.Enabled = GroupType >= 5

        pnlObject.Visible = GroupType < 5
        pnlObject.Enabled = GroupType < 5

        ' Real-estate handling depends on the group's display text, with leading spaces trimmed,
        ' not on GroupType. The tab is inserted at position 3, so at least three pages must
        ' already be present.
        If LTrim(comboGroups.SelectedItem.ToString).Equals("Земельный участок") OrElse LTrim(comboGroups.SelectedItem.ToString).Equals("Изолированное помещение") OrElse LTrim(comboGroups.SelectedItem.ToString).Equals("Здания") OrElse LTrim(comboGroups.SelectedItem.ToString).Equals("Сооружения") Then
            If Not TabControl1.TabPages.Contains(TabPageForRealEstate) Then
                TabControl1.TabPages.Insert(3, TabPageForRealEstate)
            End If
            panelRealEstate.Enabled = True
            panelRealEstate.Visible = True
            ' Appointment options are refreshed only when the real-estate panel is being shown.
            UpdateAppointmentOptions()
        Else
            TabControl1.TabPages.Remove(TabPageForRealEstate)
            panelRealEstate.Enabled = False
            panelRealEstate.Visible = False
        End If

        ' These blanket enables are partly overridden later: the Select Case below adjusts them
        ' per type, and RefreshDependentControls resets the claim and write-off inputs from their
        ' checkboxes.
        comboValuta.Enabled = GroupType >= 5
        comboType6Types.Enabled = GroupType >= 5
        lstAccount.Enabled = GroupType >= 5

        txtInventoryNumber.Enabled = GroupType < 5
        txtMadeYear.Enabled = GroupType < 5
        txtQuantity.Enabled = GroupType < 5
        cbQuantityUnit.Enabled = GroupType < 5
        txtPriceBalance.Enabled = GroupType < 5
        txtPricePermanent.Enabled = GroupType < 5
        txtPriceEstimation.Enabled = GroupType < 5
        cbExclude.Enabled = GroupType < 5
        cbItemDeposit.Enabled = GroupType < 5
        cmbClaim.Enabled = GroupType < 5
        pvClaims.Visible = GroupType < 5
        cbItemSold.Enabled = GroupType < 5
        ItemSold1.ItemSold = GroupType < 5
        cbOwnedByMortgagee.Enabled = GroupType < 5
        ItemOwnedbyMortgagee.Enabled = GroupType < 5
        ItemOwnedbyMortgagee.OwnedByMortgagee = GroupType < 5
        cbIsWriteOff.Enabled = GroupType < 5
        txtWriteOffReason.Enabled = GroupType < 5
        mtbWriteOffDate.Enabled = GroupType < 5
        dtpWriteOffDate.Enabled = GroupType < 5
        cbIsAvailable.Enabled = GroupType < 5
        cbAtBalance.Enabled = GroupType < 5


        ' The account-type selector and account list are shown only for type 6 groups.
        Label15.Visible = GroupType = 6                           'отображение контролов для создания расчетных сметок
        Label21.Visible = GroupType = 6
        comboType6Types.Visible = GroupType = 6
        lstAccount.Visible = GroupType = 6
        ' _isClosing is set when a type 6 group fills the form. Leaving type 6 for another group
        ' clears the name once, so text entered for the account does not carry over.
        If _isClosing AndAlso GroupType <> 6 Then
            _isClosing = False
            txtName.Text = String.Empty
        End If

        ' Per-type overrides of the blanket settings. Types 1, 2 and 4 turn off inventory number,
        ' year and quantity, while type 3 keeps them. Type 5 locks the currency and clears the
        ' account type. Type 6 defaults to account type 1 and rubles, reloads the accounts and
        ' moves focus to the sum.
        Select Case GroupType
            Case 1   ' Недвижимое имущество: Земельный участок
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 2   ' Недвижимое имущество: Изолированное помещение
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 4   ' Недвижимое имущество: Здание, сооружение
                txtInventoryNumber.Enabled = False
                txtMadeYear.Enabled = False
                txtQuantity.Enabled = False
                cbQuantityUnit.Enabled = False
            Case 5   ' Материальные ценности: Денежные средства
                comboValuta.Enabled = False
                comboType6Types.Enabled = False
                comboType6Types.SelectedIndex = -1
            Case 6 'расчетные счета
                txtName.Text = String.Empty
                ' Changing the index here can raise OnAccountTypeChanged, which enables the
                ' currency and sets its text before the lines below run.
                comboType6Types.SelectedIndex = 1
                comboValuta.Enabled = True
                comboValuta.SelectedValue = 0
                lstAccount.Enabled = True
                ReloadAccounts()
                txtSum.Select()
                _isClosing = True
        End Select

        ' The bidding tab is added at the end for object groups and removed for money groups. The
        ' Contains checks stop it from being added twice.
        If GroupType <> 5 AndAlso GroupType <> 6 Then
            If Not TabControl1.TabPages.Contains(TabBiddingPreparation) Then
                TabControl1.TabPages.Add(TabBiddingPreparation)
                TabBiddingPreparation.Visible = True
            End If
        Else
            If TabControl1.TabPages.Contains(TabBiddingPreparation) Then
                TabControl1.TabPages.Remove(TabBiddingPreparation)
                TabBiddingPreparation.Visible = False
            End If
        End If

        ' True only when the same group id as the cached one is picked again; in that case the
        ' bidding page is left as it is. For example, the first change after initialization has no
        ' cached id, gives False and refreshes the page.
        Dim inputBiddingPreparationPageData As Boolean = If((_lastGroupId Is Nothing), False, _lastGroupId = GroupIds(comboGroups.SelectedIndex))
        If _isInitialized And Not inputBiddingPreparationPageData Then

            ' DataSave copies the page's current values into the model, so only the category and
            ' the classification list are replaced from the new group before the model is loaded
            ' back.
            Dim serverDataModel As New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ
            biddingPreparationPage.DataSave(serverDataModel)
            serverDataModel.Категория = GetBiddingCategoryName(dsGroups.ItemGroup(0))
            serverDataModel.КлассификацияЕФРСБ = GetFedresursClasses(dsGroups.ItemGroup(0))

            biddingPreparationPage.DataLoad(serverDataModel)

        End If

        ' Validation runs after the layout, so the checks follow the new GroupType.
        btnOk.Enabled = ValidateForm()   'проверяем доступность кнопки ок

        RefreshDependentControls(Me, Nothing)

        'кэшируем выбранный тип имущества, чтобы проверить в дальнейшем
        _lastGroupId = GroupIds(comboGroups.SelectedIndex)
    End Sub

#Region "Subs to set categorty list"
    ''' <summary>
    ''' Refills the tag combo from the group row each time the group changes, so a tag from the
    ''' previous group cannot stay selected. BeginUpdate and EndUpdate hold back redrawing while the
    ''' list is rebuilt, and an empty list leaves the combo disabled.
    ''' </summary>
    Private Sub LoadAssetTags(etGroupInfo As ItemGroupDS.ItemGroupRow)
        cmbAssestTag.BeginUpdate()
        cmbAssestTag.Items.Clear()
        cmbAssestTag.Enabled = True

        Dim dataSources As AssetsTagItem() = AssetsTagItem.FromItemGroup(etGroupInfo)

        If dataSources.Length > 0 Then
            cmbAssestTag.Items.AddRange(dataSources)
        Else
            cmbAssestTag.Enabled = False
        End If

        cmbAssestTag.EndUpdate()
    End Sub

    Private Function GetBiddingCategoryName(groupRow As ItemGroupDS.ItemGroupRow) As String
        ' The group's category value is cast to BiddingItemCategories and turned into its display
        ' name. SaveBiddingData later matches this name back to the enum.
        Return CType(BO.ItemListBO.GetBiddingCategoryByGroup(groupRow), GARTARO.Domain.BiddingItemCategories).GetNameByValue()
    End Function

    ''' <summary>
    ''' Получение классификации ЕФРСБ
    ''' </summary>
    Private Function GetFedresursClasses(groupRow As ItemGroupDS.ItemGroupRow) As List(Of gartaro.datamart.Efrsb_property_class)
        ' The group's classification comes as a JSON string and is deserialized into a list of
        ' classification entries for the bidding model.
        Dim classJSONStr As String = BO.ItemListBO.GetFedresursClassJsonByGroup(groupRow)
        Dim poSerialiser As New System.Web.Script.Serialization.JavaScriptSerializer()
        Return poSerialiser.Deserialize(Of List(Of gartaro.datamart.Efrsb_property_class))(classJSONStr)
    End Function

#End Region

    ''' <summary>
    ''' Runs after almost every edit. It refills blank money fields, syncs the states that depend on
    ''' checkboxes, handles unchecking sold on an item that already has sale transactions, lays out
    ''' the sold checkbox and finally recomputes OK.
    ''' </summary>
    Private Sub RefreshDependentControls(sender As Object, e As EventArgs) Handles txtItemNumber.TextChanged, txtName.TextChanged, txtMadeYear.TextChanged, txtQuantity.TextChanged, txtPriceBalance.TextChanged, txtPricePermanent.TextChanged, txtPriceEstimation.TextChanged, cbItemDeposit.CheckedChanged, txtSum.TextChanged, comboValuta.SelectedIndexChanged, comboValuta.TextChanged, cmbClaim.SelectedIndexChanged, mtbWriteOffDate.TextChanged, txtWriteOffReason.TextChanged, cbIsWriteOff.CheckedChanged, ItemSold1.ContentChanged, ItemOwnedbyMortgagee.ContentChanged, cbItemSold.CheckedChanged, lstAccount.SelectedIndexChanged, comboAppointmentObject.DrawItem, mtbDateReg.TextChanged, mtbDateRegTerminationRight.TextChanged, txtSquareObject.TextChanged, cbOwnedByMortgagee.CheckedChanged
        ' A blank price is filled with a formatted zero only while its box has no focus, so the
        ' user can clear the box while typing.
        If Not txtPriceBalance.Focused AndAlso txtPriceBalance.Text.Trim() = "" Then
            txtPriceBalance.Text = Util.FormatCurrency(0.0)
        End If
        If Not txtPricePermanent.Focused AndAlso txtPricePermanent.Text.Trim() = "" Then
            txtPricePermanent.Text = Util.FormatCurrency(0.0)
        End If
        If Not txtPriceEstimation.Focused AndAlso txtPriceEstimation.Text.Trim() = "" Then
            txtPriceEstimation.Text = Util.FormatCurrency(0.0)
        End If
        If Not txtSum.Focused AndAlso txtSum.Text.Trim() = "" Then
            txtSum.Text = Util.FormatCurrency(0.0)
        End If

        ' The creditor combo, the claim indicator and the mortgagee checkbox all follow the pledge
        ' checkbox.
        cmbClaim.Enabled = cbItemDeposit.Checked
        pvClaims.Enabled = cbItemDeposit.Checked
        cbOwnedByMortgagee.Visible = cbItemDeposit.Checked

        txtWriteOffReason.Enabled = cbIsWriteOff.Checked
        mtbWriteOffDate.Enabled = cbIsWriteOff.Checked
        dtpWriteOffDate.Enabled = cbIsWriteOff.Checked

        ' The sold control's mode is assigned only when it differs from the computed value, and it
        ' stays off in read-only mode.
        Dim isItemSold As Boolean = ItemSold1.Visible AndAlso cbItemSold.Checked AndAlso Not IsReadOnly
        If ItemSold1.ItemSold <> isItemSold Then
            ItemSold1.ItemSold = isItemSold
        End If
        ItemSold1.Visible = cbItemSold.Checked
        ItemOwnedbyMortgagee.Visible = cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked

        ' Sold and owned-by-mortgagee exclude each other: checking sold unchecks the mortgagee
        ' box, and the enables further down lock each one while the other is checked.
        If cbItemSold.Checked Then
            cbOwnedByMortgagee.Checked = False
        End If

        ' Unchecking sold on an item saved as sold that still has linked transactions asks whether
        ' to delete them; the wording changes when there is exactly one. Either answer returns
        ' early and sets DialogResult to None so the dialog stays open.
        If Not cbItemSold.Checked AndAlso ItemListRow IsNot Nothing AndAlso ItemListRow.item_sold AndAlso _accountData.AccountTransaction.Count > 0 Then
            Dim message As String = String.Empty
            If _accountData.AccountTransaction.Count = 1 Then
                message = "У данного объекта есть связанный доход" & vbCrLf & "Удалить доход от продажи объекта?"
            Else
                message = "У данного объекта есть связанные записи" & vbCrLf & "Удалить записи о продаже объекта?"
            End If

            If Alert.YesNo(Me, message) Then
                Dim transactionIds As New List(Of Guid)
                For Each transaction As AccountDS.AccountTransactionRow In _accountData.AccountTransaction
                    transactionIds.Add(transaction.transaction_id)
                Next
                ' All linked transactions are deleted by id. The data is then reloaded so the
                ' count is zero and this prompt does not come up again.
                BO.AccountTransactionBO.Delete(transactionIds, Nothing)
                _accountData = BO.AccountTransactionBO.GetRecordForItemId(ItemListRow.item_id, Nothing)
                ItemSold1.LoadFromItemRow(ItemListRow, _accountData)
                DialogResult = DialogResult.None
                Return
            End If

            ' If the user declines, sold is checked again. That raises CheckedChanged, which runs
            ' this handler once more with sold checked.
            cbItemSold.Checked = True
            DialogResult = DialogResult.None
            Return
        End If

        Dim isOwnedByMortgagee As Boolean = cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked AndAlso Not IsReadOnly
        If ItemOwnedbyMortgagee.OwnedByMortgagee <> isOwnedByMortgagee Then
            ItemOwnedbyMortgagee.OwnedByMortgagee = isOwnedByMortgagee
        End If

        ' Sold can be changed only while the mortgagee option is hidden or unchecked.
        cbItemSold.Enabled = Not cbOwnedByMortgagee.Visible OrElse Not cbOwnedByMortgagee.Checked
        cbOwnedByMortgagee.Enabled = Not cbItemSold.Checked

        ' cbItemSold is moved to sit just below the mortgagee panel when that panel shows, and
        ' below the mortgagee checkbox otherwise.
        If cbOwnedByMortgagee.Visible AndAlso cbOwnedByMortgagee.Checked Then
            cbItemSold.Location = New Point(cbItemSold.Location.X, ItemOwnedbyMortgagee.Location.Y + ItemOwnedbyMortgagee.Height)
        Else
            cbItemSold.Location = New Point(cbItemSold.Location.X, cbOwnedByMortgagee.Location.Y + cbOwnedByMortgagee.Height)
        End If

        ' Read-only mode is applied last, so it overrides every enable set above.
        If IsReadOnly Then
            cbItemDeposit.Enabled = False
            cmbClaim.Enabled = False
            pvClaims.Enabled = False
            cbItemSold.Enabled = False
        End If

        If pnlMoney.Visible Then
            If comboValuta.SelectedIndex = 3 Then
                comboValuta.SelectedText = ""
            End If
            ' For type 6 with any account type other than 1, the account selection is cleared so
            ' it is neither validated nor saved.
            If GroupType = 6 AndAlso comboType6Types.SelectedIndex <> 1 Then
                lstAccount.SelectedIndex = -1
            End If
        End If

        btnOk.Enabled = ValidateForm()
    End Sub

#Region "форматирование даты"
    ''' <summary>
    ''' When the masked box holds only the empty date mask, moving the caret to the start is posted
    ''' with BeginInvoke. It then runs after the current event has finished, not while the control
    ''' is still handling its own input.
    ''' </summary>
    Private Sub OnDateMaskChanged(maskedBox As MaskedTextBox, e As EventArgs)
        Dim selector As New MaskedTextSelector()
        selector.MaskedBox = maskedBox
        If selector.MaskedBox.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(AddressOf selector.SelectStart))
        End If
    End Sub
#End Region

#Region "Stage Bidding"

    ''' <summary>
    ''' Инициализация обработчиков для вкладки менеджерской таблицы для подготовки торгов
    ''' </summary>
    Private Sub SubscribeStateEvents()
        ' Each checkbox that affects the bidding stage triggers a recomputation. Calling this
        ' twice would attach the handler twice, so it should be paired with
        ' UnsubscribeStateEvents.
        AddHandler cbExclude.CheckedChanged, AddressOf RefreshBiddingStage
        AddHandler cbItemSold.CheckedChanged, AddressOf RefreshBiddingStage
        AddHandler cbIsAvailable.CheckedChanged, AddressOf RefreshBiddingStage
        AddHandler cbAtBalance.CheckedChanged, AddressOf RefreshBiddingStage
        AddHandler cbIsWriteOff.CheckedChanged, AddressOf RefreshBiddingStage
    End Sub

    ''' <summary>
    ''' Убираем обработчик для позволения обновлять менеджерской части таблицы 
    ''' </summary>
    Private Sub UnsubscribeStateEvents()
        ' Each control is checked for Nothing before its handler is removed, and any exception is
        ' swallowed, so this can run during teardown.
        Try
            If Me.cbExclude IsNot Nothing Then RemoveHandler Me.cbExclude.CheckedChanged, AddressOf RefreshBiddingStage
            If Me.cbItemSold IsNot Nothing Then RemoveHandler Me.cbItemSold.CheckedChanged, AddressOf RefreshBiddingStage
            If Me.cbIsAvailable IsNot Nothing Then RemoveHandler Me.cbIsAvailable.CheckedChanged, AddressOf RefreshBiddingStage
            If Me.cbAtBalance IsNot Nothing Then RemoveHandler Me.cbAtBalance.CheckedChanged, AddressOf RefreshBiddingStage
            If Me.cbIsWriteOff IsNot Nothing Then RemoveHandler Me.cbIsWriteOff.CheckedChanged, AddressOf RefreshBiddingStage
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Обновление стадии подготовки торгов при изменении чекбоксов объекта вкладки параметры в фокусной таблице менеджера
    ''' </summary>
    Private Sub RefreshBiddingStage(sender As Object, e As EventArgs)
        ' Получение стадии подготовки торгов для вкладки менеджерской таблицы
        Dim isObjectExcluded = Me.cbExclude.Checked
        ' The stage is derived only from these five checkbox states, the same inputs
        ' SaveBiddingData uses when saving.
        Dim isObjectSold = Me.cbItemSold.Checked
        Dim isObjectAvailable = Me.cbIsAvailable.Checked
        Dim isObjectOnBalaceSheet = Me.cbAtBalance.Checked
        Dim isObjectWriteOff = Me.cbIsWriteOff.Checked
        Dim stage = BO.ItemListBO.GetBiddingStageByItemState(isObjectExcluded,
                                                             isObjectSold,
                                                             isObjectAvailable,
                                                             isObjectOnBalaceSheet,
                                                             isObjectWriteOff)
        ' Получение данных для обновления данных вкладки менеджерской таблицы
        Dim serverDataModel As New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ

        ' The page's current values are copied into the model first, so only the stage changes
        ' when the model is loaded back.
        biddingPreparationPage.DataSave(serverDataModel)

        serverDataModel.Стадия = stage.GetNameByValue()

        biddingPreparationPage.DataLoad(serverDataModel)
    End Sub

#End Region

    ''' <summary>
    ''' Builds the account description for type 6 items. The currency text gets a capital first
    ''' letter, for example "рубль" becomes "Рубль", and the default is used when the text is empty.
    ''' Account type 1 takes the bank, account number and report string from the selected debtor
    ''' account, and any other type describes cash.
    ''' </summary>
    Private Function BuildAccountItem() As PropertyItemsSerialization.AccountItem
        Dim accountItem As New PropertyItemsSerialization.AccountItem()
        Dim currency As String = "Рубль"

        If Not String.IsNullOrEmpty(comboValuta.Text) Then
            ' Substring(1, Length - 1) is the rest of the text, so a single-character currency
            ' just becomes its uppercase letter.
            currency = comboValuta.Text.Substring(0, 1).ToUpper() + comboValuta.Text.Substring(1, comboValuta.Text.Length - 1)
        End If

        'если выбраны расчетные сметки
        If comboType6Types.SelectedIndex = 1 Then
            Dim da = DirectCast(lstAccount.SelectedItem, AccountChoice).DebtorAccount
            If da IsNot Nothing Then
                accountItem.Name = da.bank_fullname
                accountItem.AccountNumber = da.account
                ' With account number N and bank B the report string reads "Счет N, B". OnOkClick
                ' stores this string on the row.
                accountItem.ReportString = "Счет " & accountItem.AccountNumber & ", " & accountItem.Name
                ' The opening date and the account form are copied only when the source row has
                ' them, so empty columns are never read.
                If Not da.Isopen_dateNull Then
                    accountItem.DateOpening = da.open_date.ToShortDateString()
                End If
                If Not da.Isaccount_formNull Then
                    accountItem.ItemType = da.account_form
                End If
            End If
            ' Sub-group 0 marks a bank account and 1 marks cash.
            accountItem.AccountItemSubGroup = 0
        Else      'если наличные
            accountItem.Name = "Наличные денежные средства"
            accountItem.AccountNumber = "-1" 'отрицательное число, чтобы длинну не считать
            accountItem.ReportString = "Наличные денежные средства"
            accountItem.AccountItemSubGroup = 1
        End If


        accountItem.OwnershipType = "0" 'принадлежит кредитору

        accountItem.Description = txtComment.Text
        accountItem.CurrencyName = currency
        accountItem.Balance = txtSum.Text
        accountItem.IsExcluded = cbExclude.Checked

        Return accountItem
    End Function

    ''' <summary>
    ''' OK stores the fields into the item's row (a new one is created) with its photos; with
    ''' "continue creation" the form is cleared for the next item and stays open.
    ''' </summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOk.Click
        ' The form is validated again before saving. Setting DialogResult to None stops the dialog
        ' from closing on a failed check.
        If Not ValidateForm() Then
            DialogResult = DialogResult.None
            Return
        End If
        ' ItemListRow is the row inside _itemData that ItemListBO.Update writes out below.
        Dim row = ItemListRow
        row.group_id = GroupIds(comboGroups.SelectedIndex)
        row.item_number = CShort(txtItemNumber.Text)
        row.name = txtName.Text
        row.comment = txtComment.Text
        row.item_exclude = cbExclude.Checked
        If GroupType < 5 Then
            row.inventory_number = txtInventoryNumber.Text
            ' An empty year is stored as DBNull, not zero.
            If txtMadeYear.Text.Trim() <> "" Then row.made_year = CShort(txtMadeYear.Text) Else row("made_year") = DBNull.Value
            ' An empty quantity has no else branch, so the row keeps its previous quantity.
            If txtQuantity.Text.Trim() <> "" Then row.quantity = CDbl(Util.ParseDecimal(txtQuantity.Text))
            row.valuta = cbQuantityUnit.Text
            row.price_balance = CDbl(Util.ParseCurrency(txtPriceBalance.Text))
            row.price_permanent = CDbl(Util.ParseCurrency(txtPricePermanent.Text))
            row.price_estimation = CDbl(Util.ParseCurrency(txtPriceEstimation.Text))
            row.item_deposit = cbItemDeposit.Checked
            Dim claim = TryCast(cmbClaim.SelectedItem, CreditorClaimComboItem)
            ' A claim is stored only for a pledged item with a selected entry; otherwise the
            ' column is set to DBNull.
            If cbItemDeposit.Checked AndAlso claim IsNot Nothing Then row.claim_id = claim.ClaimID Else row("claim_id") = DBNull.Value
            row.owned_by_mortgagee = cbItemDeposit.Checked AndAlso cbOwnedByMortgagee.Checked
            ' The mortgagee price and reason are written only when the flag is set; otherwise the
            ' row keeps its earlier values.
            If row.owned_by_mortgagee Then
                row.owned_by_price = CDbl(Util.ParseCurrency(ItemOwnedbyMortgagee.PriceOwned))
                row.owned_by_reason = ItemOwnedbyMortgagee.ReasonOwned
            End If
            row.item_sold = cbItemSold.Checked
            If cbItemSold.Checked Then
                row.price_sold = CDbl(Util.ParseCurrency(ItemSold1.PriceSold))
                ' Trimming spaces and dots makes an empty date mask count as blank, so no sale
                ' date is parsed from it.
                If ItemSold1.SoldDate.Trim(" "c, "."c) <> "" Then row.date_sold = CDate(ItemSold1.SoldDate)
                row.sold_contract_number = ItemSold1.SoldContractNumber
            End If
            row.is_write_off = cbIsWriteOff.Checked
            row.write_off_reason = If(cbIsWriteOff.Checked, txtWriteOffReason.Text, String.Empty)
            ' The write-off date has already passed ValidateDate, so CDate gets a complete date.
            ' Without a write-off, the column is set to DBNull.
            If cbIsWriteOff.Checked Then row.write_off_date = CDate(mtbWriteOffDate.Text) Else row("write_off_date") = DBNull.Value
            row.is_available = cbIsAvailable.Checked
            row.at_balance = cbAtBalance.Checked
            Dim tag = TryCast(cmbAssestTag.SelectedItem, AssetsTagItem)
            ' A tag is written only when one is selected; otherwise the row keeps its previous
            ' tag.
            If tag IsNot Nothing Then row.tag = CInt(tag.Value)
            ' Real-estate details are serialized to JSON in row.json. Dates are stored only when
            ' their mask is complete, and a blank area becomes 0.
            If panelRealEstate.Visible Then
                _realEstateInfo.Address = txtAddressObject.Text
                _realEstateInfo.FoundationGosReg = txtFoundationReg.Text
                _realEstateInfo.KadastrNumber = txtKadastNumber.Text
                _realEstateInfo.NumberGosReg = txtNumberReg.Text
                _realEstateInfo.DateGosReg = If(mtbDateReg.MaskCompleted, mtbDateReg.Text, Nothing)
                _realEstateInfo.DateTerminationRight = If(mtbDateRegTerminationRight.MaskCompleted, mtbDateRegTerminationRight.Text, Nothing)
                _realEstateInfo.Appointment = CStr(comboAppointmentObject.SelectedItem)
                _realEstateInfo.RestrictionRight = CStr(comboRestrictionRight.SelectedItem)
                _realEstateInfo.VidRight = CStr(comboVidRight.SelectedItem)
                _realEstateInfo.SquareObject = If(txtSquareObject.Text.Trim() = "", 0, CDbl(Util.ParseDecimal(txtSquareObject.Text)))
                row.json = Newtonsoft.Json.JsonConvert.SerializeObject(_realEstateInfo)
            End If
            ' Bidding data is saved only for object groups, since money groups have no bidding
            ' tab.
            SaveBiddingData(row)
        Else
            row.item_sum = CDbl(Util.ParseCurrency(txtSum.Text))
            If GroupType = 6 Then
                row.type6 = comboType6Types.SelectedIndex
                If comboType6Types.SelectedIndex = 1 Then
                    row.valuta = comboValuta.Text
                    row.bank = DirectCast(lstAccount.SelectedItem, AccountChoice).DebtorAccount.deptor_account_id
                    ' The stored report string comes from BuildAccountItem, so it matches the
                    ' selected debtor account.
                    row.report_string = BuildAccountItem().ReportString
                End If
            End If
        End If

        ' isNew is taken before Update, from ItemGuid. Attachment changes are applied after the
        ' row is saved, and a new item's files are then copied to the item_id the row now holds.
        Dim isNew = ItemGuid = Guid.Empty
        row.has_pinned_file = _attachedFile.FileList.Count > 0
        BO.ItemListBO.Update(_itemData)
        _attachedFile.ApplyChanges()
        If isNew Then _attachedFile.CopyFilesToNewItem(row.item_id)
        IsConfirmed = True

        ' With continue-creation on a new item, the dialog stays open and is reset for the next
        ' item. IsConfirmed, already set, later makes closing return OK.
        If isNew AndAlso cbContinueCreation.Checked Then
            _isContinueCreating = True
            DialogResult = DialogResult.None
            PrepareNewItem()
            txtItemNumber.Select()
        End If
    End Sub

    ''' <summary>The bidding tab's category, stage, classification, recipients and region kept on the item.</summary>
    Private Sub SaveBiddingData(row As ItemListDS.ItemListRow)
        ' Loads the bidding page into a model and maps it to row columns. The category is found by
        ' comparing each enum value's display name with the model's category; with no match,
        ' category_id is left unchanged.
        Dim exposure As New gartaro.datamart.Данные_вкладки_экспозиция_объекта_КМ
        biddingPreparationPage.DataSave(exposure)
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        For Each category As BiddingItemCategories In [Enum].GetValues(GetType(BiddingItemCategories))
            If category.GetNameByValue() = exposure.Категория Then row.category_id = CInt(category)
        Next
        ' The stage is recomputed from the checkboxes rather than read from the page, using the
        ' same call as RefreshBiddingStage.
        row.bidding_stage_id = CInt(BO.ItemListBO.GetBiddingStageByItemState(cbExclude.Checked, cbItemSold.Checked, cbIsAvailable.Checked, cbAtBalance.Checked, cbIsWriteOff.Checked))
        row.fedresurs_class_json = serializer.Serialize(exposure.КлассификацияЕФРСБ)
        row.recepient_all = exposure.Круг_лиц_с_доступом.ToAll
        row.recepient_pro = exposure.Круг_лиц_с_доступом.ToSelectedPro
        row.recepient_pro_json = serializer.Serialize(exposure.Круг_лиц_с_доступом.SelectedPro)
        Dim code = FindRegionCode(cmbRegion.Text)
        ' A negative region code from FindRegionCode stores DBNull, not a number.
        If code >= 0 Then row.region_code = CStr(code) Else row("region_code") = DBNull.Value
    End Sub

    Private Sub OnFormClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Once anything has been saved, including in continue-creation mode, the dialog reports OK
        ' even when it is closed another way.
        If IsConfirmed Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub OnAccountTypeChanged(sender As Object, e As EventArgs) Handles comboType6Types.SelectedIndexChanged
        ' Types 0 and 2 disable and clear the currency and the account list. The name is cleared
        ' only when the form's title is the new-object caption. Type 1 enables both and defaults
        ' the currency to rubles.
        Select Case comboType6Types.SelectedIndex
            Case 0, 2
                If Text = "Параметры объекта — Новый объект" Then txtName.Text = String.Empty
                comboValuta.Enabled = False
                comboValuta.Text = String.Empty
                lstAccount.Enabled = False
            Case 1
                comboValuta.Enabled = True
                lstAccount.Enabled = True
                comboValuta.Text = "рубль"
        End Select
        btnOk.Enabled = ValidateForm()   'проверяем доступность кнопки ок
    End Sub

#Region "Вложенные файлы"

    Private Sub InitAttachments()
        ' The file folder is derived from ParentId and ItemGuid. An empty ItemGuid marks the
        ' attachment store as belonging to a new item, whose files OnOkClick copies once the item
        ' has an id.
        Dim filesPath As String = AttachedFileHelper.GetCurrentFilesPath(ParentId, ItemGuid, AttachedFilePath.Photo)
        _attachedFile = New AttachedFile(filesPath, ItemGuid = Guid.Empty)
        lstAttachedFiles.DisplayMember = "Name"
        BindAttachedFiles()
    End Sub

    Private Sub BindAttachedFiles()
        ' Assigning DataSource again rebinds the list, so the list reflects additions and
        ' removals.
        lstAttachedFiles.DataSource = _attachedFile.ViewFileName
    End Sub

    Private Sub OnPhotoToolbarClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles tbPhotoBar.ButtonClick
        ' The toolbar button's position picks the action: 0 adds, 1 removes, 2 opens the selected
        ' file, 3 opens the folder.
        Select Case tbPhotoBar.Buttons.IndexOf(e.Button)
            Case 0
                AddAttachment()
            Case 1
                RemoveAttachment()
            Case 2
                OpenAttachment()
            Case 3
                _attachedFile.OpenAttachedFileFolder()
        End Select
    End Sub

    Private Sub AddAttachment()
        Dim matcher As New AttachedFileNameMatcher()
        Try
            ' In enterprise mode adding requires Update permission. If the check throws, the error
            ' is logged and nothing is added.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' AddAttachedFile returns the names that were added. When at least one was added, the list
        ' is rebound and the matcher selects the first file in FileList with a matching name.
        matcher.TargetNames = _attachedFile.AddAttachedFile()
        If matcher.TargetNames.Count > 0 Then
            BindAttachedFiles()
            lstAttachedFiles.SelectedItem = _attachedFile.FileList.Find(AddressOf matcher.MatchesName)
        End If
    End Sub

    Public Sub OpenAttachment()
        If lstAttachedFiles.SelectedItem IsNot Nothing Then
            Dim fileInfo As AttachedFileInfo = DirectCast(lstAttachedFiles.SelectedItem, AttachedFileInfo)
            Try
                ' The file is opened through the shell, so the program associated with its
                ' extension starts. The path is the item folder plus the file name.
                Process.Start(New ProcessStartInfo(_attachedFile.ItemFolder.FullName & "\" & fileInfo.Name) With {.UseShellExecute = True})
            Catch ex As Exception
                ' An open failure is only reported as a warning that names the file and gives the
                ' exception message.
                Alert.Warning(Nothing, "Ошибка при открытии файла: " & fileInfo.Name & " " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub RemoveAttachment()
        Try
            ' Removing needs Delete permission in enterprise mode. As when adding, an exception
            ' from the check is logged and nothing is removed.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        ' A file is removed only after the user confirms a prompt that names it, and the list is
        ' then rebound.
        If lstAttachedFiles.SelectedItem IsNot Nothing AndAlso Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", DirectCast(lstAttachedFiles.SelectedItem, AttachedFileInfo).Name)) Then
            _attachedFile.RemoveAttachedFile(DirectCast(lstAttachedFiles.SelectedItem, AttachedFileInfo))
            BindAttachedFiles()
        End If
    End Sub

    ''' <summary>
    ''' The delete and show buttons follow whether a file is selected. With preview checked, images
    ''' are shown in newPreview, PDF and Word files go to previewHandlerHost, and any other type
    ''' gets a generic preview icon.
    ''' </summary>
    Private Sub UpdatePreviewState()
        If lstAttachedFiles.SelectedItem Is Nothing Then
            tbDelPhoto.Enabled = False
            tbShow.Enabled = False
        Else
            tbDelPhoto.Enabled = True
            tbShow.Enabled = True
        End If

        If cbPredprosmotr.Checked AndAlso lstAttachedFiles.SelectedItem IsNot Nothing Then
            Dim fileInfo As AttachedFileInfo = DirectCast(lstAttachedFiles.SelectedItem, AttachedFileInfo)
            If fileInfo.IsImage Then
                TabPage1.Controls.Remove(previewHandlerHost)
                TabPage1.Controls.Add(newPreview)
                ' The old image is kept and disposed only after the new one is assigned, so the
                ' picture box never holds a disposed image.
                Dim oldImage As Image = newPreview.Image
                Using stream As New IO.FileStream(fileInfo.Info.FullName, IO.FileMode.Open)
                    newPreview.Image = Image.FromStream(stream)
                End Using
                If oldImage IsNot Nothing Then oldImage.Dispose()
                Return
            End If

            ' The extension is compared in lower case, so ".PDF" and ".Docx" also go to the
            ' preview host.
            If fileInfo.Info.Extension.ToLower() = ".pdf" OrElse fileInfo.Info.Extension.ToLower() = ".docx" OrElse fileInfo.Info.Extension.ToLower() = ".doc" Then
                TabPage1.Controls.Remove(newPreview)
                TabPage1.Controls.Add(previewHandlerHost)
                previewHandlerHost.Open(fileInfo.Info.FullName)
                Return
            End If

            ' Other file types swap the image box back in and show the generic preview icon
            ' instead of the file.
            TabPage1.Controls.Remove(previewHandlerHost)
            TabPage1.Controls.Add(newPreview)
            newPreview.Image = IconList.GetImage("preview.png")
        End If
    End Sub

#End Region

End Class
End Namespace
