' Supports editing of an account transaction: it builds the debtor-account lists for the combo
' boxes, keeps the automatic payment basing text in step with the document fields, adds new
' accounting categories and composes change-log text for new or edited transactions. Event
' handlers drive the "save and add more" flow. That flow saves through the OK button, closes this
' form and opens a fresh TransactionEditForm that shares a new creditor registry dataset. Other
' handlers manage attached files, with an enterprise permission check before adding, printing and
' deleting. Owner-drawn combo items render the claim queue and the debtor accounts, and
' _accountingType, _isChanged and logCahges carry state between the methods.
#Region "Imports"

Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Data.CS.LivingWage.Model
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

#End Region

Namespace CreditorClaims
Partial Public Class TransactionEditForm
    Inherits Form

    ''' <summary>
    ''' BuildTransactionDescription only ever appends to this string, so each extra call adds
    ''' another full description after the previous one unless something clears it.
    ''' </summary>
    Private logCahges As String

#Region "Methods"
    ''' <summary>
    ''' Wraps the query result between two placeholders: a leading DebtorAccountItem(Nothing, True)
    ''' and a trailing DebtorAccountItem(Nothing, False). DrawDebtorAccountItem draws the trailing
    ''' one, with no account and not empty, as a blue underlined entry. For example, accountType 3
    ''' with onType True gives the empty item, then rows whose index_type is 3 with deleted False
    ''' sorted before deleted True, then the trailing item.
    ''' </summary>
    Private Function BuildDebtorAccountList(accountType As AccountTypeEnum, onType As Boolean) As List(Of DebtorAccountItem)
        Dim itms As New List(Of DebtorAccountItem)
        itms.Add(New DebtorAccountItem(Nothing, True))

        Dim dsres As EnumerableRowCollection

        If onType Then
            ' A zero enum value acts as the no-type case: with onType it takes rows whose deleted
            ' flag is True, and without onType it takes rows whose remote flag is True.
            If accountType = 0 Then
                dsres = From r In _debtorAccountData.DeptorAccount Where r.deleted = True Order By r.deleted
            Else
                dsres = From r In _debtorAccountData.DeptorAccount
                        Where r.index_type = accountType
                        Order By r.deleted
            End If
        ElseIf accountType = 0 Then
            dsres = From r In _debtorAccountData.DeptorAccount Where r.remote = True
        Else
            dsres = From r In _debtorAccountData.DeptorAccount
                    Where r.index_type = accountType
        End If
        ' dsres is declared as the non-generic EnumerableRowCollection, so each element is cast to
        ' DeptorAccountRow here; the filters above never change the row type.
        For Each r As DeptorAccountDS.DeptorAccountRow In dsres
            itms.Add(New DebtorAccountItem(r, False))
        Next
        itms.Add(New DebtorAccountItem(Nothing, False))
        Return itms
    End Function

    ''' <summary>
    ''' Any edit to notes, subcategory, document number or type, debit list text or transaction date
    ''' recomputes the default payment basing.
    ''' </summary>
    Private Sub OnDocumentFieldChanged(sender As Object, e As EventArgs) Handles tbNotes.TextChanged, tbSubcategory.TextChanged, tbDocNum.TextChanged, tbDocType.TextChanged, listDebit.TextChanged, mtbTransactionDate.TextChanged
        UpdateAutoBasingInfo()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached with AddHandler; it refreshes
    ''' the basing text before the claim data is re-applied by account type.
    ''' </summary>
    Private Sub OnAccountTypeSelected(sender As Object, e As EventArgs)
        UpdateAutoBasingInfo()
        ApplyClaimChanges(TransactionSortColumn.AccountType)
    End Sub

    Private Sub UpdateAutoBasingInfo()
        ' A date is passed only when the masked text validates, so a partly typed date contributes
        ' an empty string instead of broken text.
        Dim dateString = If(Validation.ValidationContext.DateIsValid(mtbTransactionDate, False), mtbTransactionDate.Text, String.Empty)
        ' Non-empty debit list text takes the place of the category text as the third argument;
        ' DefaultPaymentBasing is refreshed either way.
        If listDebit.Text.Equals(String.Empty) Then
            DefaultPaymentBasing = AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, cmbCategory.Text, tbNotes.Text, dateString, False)
        Else
            DefaultPaymentBasing = AccountTransactionBO.GetAutoBasingInfo(tbDocNum.Text, tbDocType.Text, listDebit.Text, tbNotes.Text, dateString, False)
        End If
        ' The text box is overwritten only while auto basing is checked, so text the user typed
        ' with the box unchecked survives field edits.
        If cbAutoBasing.Checked Then
            Me.tbPaymentBasing.Text = DefaultPaymentBasing
        End If
    End Sub

    Private Sub AddNewAccountingCategory()
        Using ar As New CategoryInputForm()
            ' Any accounting type other than these three leaves the dialog's own caption.
            Select Case Me._accountingType
                Case AccountingTypeEnum.Expense
                    ar.Text = "Новый вид расхода"
                Case AccountingTypeEnum.Income
                    ar.Text = "Новый источник поступления"
                Case AccountingTypeEnum.Transfer
                    ar.Text = "Новый вид перевода"
            End Select

            If ar.ShowDialog(Me) = DialogResult.OK Then
                ' Copies the current DataSource into a new list of strings; the cast assumes the
                ' combo is bound to string items.
                Dim list As List(Of String) = CType(Me.cmbCategory.DataSource, IEnumerable(Of Object)).Select(Function(o) DirectCast(o, String)).ToList()
                ' The duplicate check is an exact, case-sensitive IndexOf match, and an existing
                ' name skips creation and is only selected at the end.
                If list.IndexOf(ar.Category) = -1 Then
                    Dim index As String = String.Empty
                    ' Income categories get the code "I", expense and transfer categories share
                    ' "E", and any other type passes an empty code.
                    Select Case _accountingType
                        Case AccountingTypeEnum.Income
                            index = "I"
                        Case AccountingTypeEnum.Expense, AccountingTypeEnum.Transfer
                            index = "E"
                    End Select

                    ' The category is persisted before the list changes, so a BOException leaves
                    ' the combo as it was and exits before anything is selected.
                    Try
                        AccountCategoryBO.Create(ar.Category, index)
                        list.Add(ar.Category)
                        ' Rebinding a sorted copy places the new name in alphabetical order among
                        ' the existing ones.
                        Me.cmbCategory.DataSource = list.OrderBy(Function(m) m).ToList()
                        Me.cmbCategory.SetTextAndResetFilter(ar.Category)
                    Catch ex As BOException
                        _log.Error("Произошла ошибка при создании нового вида денежной операции", ex)
                        Alert.Warning(Me, "Произошла ошибка при создании нового вида денежной операции")
                        Exit Sub
                    End Try
                End If
                ' Runs for both the newly created and the already present name; for a new name it
                ' repeats the selection made inside the Try.
                Me.cmbCategory.SetTextAndResetFilter(ar.Category)
            End If
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Marks the form as changed and appends a comma-separated summary of the current field values.
    ''' A blank account gives " Основной". For example, account "Счет 1", amount "100" and category
    ''' "Налоги" append "Счет 1, сумма: 100, категория: Налоги". Empty fields and an invalid payment
    ''' date are skipped, and notes are appended without a label.
    ''' </summary>
    Public Sub BuildTransactionDescription()
        _isChanged = True

        If String.IsNullOrEmpty(cmbAccountTarget.Text) Then
            logCahges += " Основной"
        Else
            logCahges += cmbAccountTarget.Text
        End If
        If Not String.IsNullOrEmpty(tbAmount.Text) Then
            logCahges += ", сумма: " + tbAmount.Text
        End If
        If Not String.IsNullOrEmpty(tbDocNum.Text) Then
            logCahges += ", номер документа: " + tbDocNum.Text
        End If
        If Not String.IsNullOrEmpty(tbDocType.Text) Then
            logCahges += ", тип документа: " + tbDocType.Text
        End If
        If Not String.IsNullOrEmpty(cmbCategory.Text) Then
            logCahges += ", категория: " + cmbCategory.Text
        End If
        If Validation.ValidationContext.DateIsValid(mtbPaymentDate, False) Then
            logCahges += ", дата оплаты: " + mtbPaymentDate.Text
        End If
        If Not String.IsNullOrEmpty(tbPayer.Text) Then
            logCahges += ", плательщик: " + tbPayer.Text
        End If
        If Not String.IsNullOrEmpty(tbNotes.Text) Then
            logCahges += ", " + tbNotes.Text
        End If
    End Sub

    ''' <summary>
    ''' Compares the stored row with the form controls and returns a description in a local string,
    ''' leaving logCahges untouched; every difference also sets _isChanged. The account part always
    ''' names the selected account, with a type-specific prefix when unchanged. Casting SelectedItem
    ''' to NameIdComboItem needs an account to be selected.
    ''' </summary>
    Public Function DescribeChanges(transactionRow As AccountDS.AccountTransactionRow) As String
        Dim logChanges As String = String.Empty
        Select Case _accountingType
            Case AccountingTypeEnum.Income
                If transactionRow.account_id.Equals(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    logChanges += "Доход со счета " + cmbAccountTarget.Text
                Else
                    logChanges += "Изменили счет на " + cmbAccountTarget.Text
                    _isChanged = True
                End If
            Case AccountingTypeEnum.Expense
                If transactionRow.account_id.Equals(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    logChanges += "Расход со счета " + cmbAccountTarget.Text
                Else
                    logChanges += "Изменили счет на " + cmbAccountTarget.Text
                    _isChanged = True
                End If
            Case AccountingTypeEnum.Transfer
                If transactionRow.account_id.Equals(CType(cmbAccountTarget.SelectedItem, NameIdComboItem).ID) Then
                    logChanges += "Перевод со счета " + cmbAccountTarget.Text
                Else
                    logChanges += "Изменили счет на " + cmbAccountTarget.Text
                    _isChanged = True
                End If
        End Select
        ' The stored amount is compared as an absolute value, so a stored -500 against "500"
        ' counts as unchanged, while the message prints the signed stored value. The text is
        ' converted with CType, so it must parse as a number in the current culture.
        If Convert.ToDouble(Math.Abs(transactionRow.amount)) <> CType(tbAmount.Text, Double) Then
            logChanges &= ", изменили сумму " & CStr(transactionRow.amount) & " на " & tbAmount.Text
            _isChanged = True
        End If
        ' Nullable columns are compared only when the stored value is present, so a stored null is
        ' never reported even if the form now holds a value.
        If Not transactionRow.IsdocdateNull Then
            If Not transactionRow.docdate.Equals(CType(mtbTransactionDate.Text, Date)) Then
                logChanges += ", изменили дату документа " + transactionRow.docdate.ToShortDateString + " на " + mtbTransactionDate.Text
                _isChanged = True
            End If
        End If
        If Not transactionRow.IsdocnumNull Then
            If Not transactionRow.docnum.Equals(tbDocNum.Text) Then
                logChanges += ", изменили номер документа " + transactionRow.docnum + " на " + tbDocNum.Text
                _isChanged = True
            End If
        End If
        If Not transactionRow.IsdoctypeNull Then
            If Not transactionRow.doctype.Equals(tbDocType.Text) Then
                logChanges += ", изменили тип документа " + transactionRow.doctype + " на " + tbDocType.Text
                _isChanged = True
            End If
        End If
        ' Category, subcategory and notes are compared without null checks, unlike the document
        ' and payment columns.
        If Not transactionRow.category.Equals(cmbCategory.Text) Then
            logChanges += ", изменили категорию " + transactionRow.category + " на " + cmbCategory.Text
            _isChanged = True
        End If
        If Not transactionRow.subcategory.Equals(tbSubcategory.Text) Then
            logChanges += ", изменили подкатегорию " + transactionRow.subcategory + " на " + tbSubcategory.Text
            _isChanged = True
        End If
        If Not transactionRow.Ispayment_dateNull Then
            ' A stored payment date counts as changed when the masked text is not a valid date or
            ' parses to another date; OrElse keeps CType from running on invalid text.
            If Not Validation.ValidationContext.DateIsValid(mtbPaymentDate, False) OrElse Not transactionRow.payment_date.Equals(CType(mtbPaymentDate.Text, Date)) Then
                logChanges += ", изменили дату платежа " + transactionRow.payment_date.ToShortDateString + " на " + mtbPaymentDate.Text
                _isChanged = True
            End If
        End If
        If Not transactionRow.IspayerNull Then
            If Not transactionRow.payer.Equals(tbPayer.Text) Then
                logChanges += ", изменили плательщика " + transactionRow.payer + " на " + tbPayer.Text
                _isChanged = True
            End If
        End If
        If Not transactionRow.Ispayment_basingNull Then
            If Not transactionRow.payment_basing.Equals(tbPaymentBasing.Text) Then
                ' A payment basing change is always worded as a change of the income source,
                ' whatever the accounting type.
                logChanges += ", изменили источник поступления " + transactionRow.payment_basing + " на " + tbPaymentBasing.Text
                _isChanged = True
            End If
        End If
        If Not transactionRow.notes.Equals(tbNotes.Text) Then
            logChanges += ", изменили примечание " + transactionRow.notes + " на " + tbNotes.Text
            _isChanged = True
        End If
        Return logChanges
    End Function

#Region "Event Handlers"
    'Сохранение расходною операции с добавлением еще расхода
    Private Sub OnSaveAndAddMoreClicked(sender As Object, e As EventArgs) Handles btnMoreAccountTransaction.Click

        ' Validation runs before the permission check, and any exception from that check is logged
        ' and abandons the click without a message.
        If Not ValidateTransaction() Then
            Exit Sub
        End If

        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        ' Proceeds for income, when the claim dialog checkbox is ticked, or when the queue is set
        ' to "не добавлять"; a ticked checkbox short-circuits before the queue's SelectedItem is
        ' read.
        If _accountingType = AccountingTypeEnum.Income OrElse (cbOpenFormDialogCreateClaimCur.Checked OrElse cmbCurClaimsQueue.SelectedItem.Equals("не добавлять")) Then
            ' Saving goes through the OK button's handler, and the form is hidden and closed, but
            ' this handler keeps running and opens the next form as a modal child of the main
            ' form.
            btnOk.PerformClick()
            Me.Hide()
            Me.Close()
            ' A fresh CreditorRegistryDS is handed to the new form, so claims created there appear
            ' in _creditorRegistryData for the check below.
            _creditorRegistryData = New GALRIRIX.GARTARO.Data.CreditorRegistryDS
            Dim isExistCurClaim As Boolean = False
            ' Plain accounting uses one constructor overload; category A, B, C or
            ' manager-procedure cases use the other, which passes those flags on.
            If Not IsCategoryA AndAlso Not IsCategoryC AndAlso Not IsCategoryB AndAlso Not IsManagerProcedure Then
                DialogResult = DialogResult.Retry
                Dim creditorForm As New TransactionEditForm(_managerProcId, TransactionId, AccountViewBase.AccountingAccount, Me._accountingType, True, False, True, False, Me._creditorRegistryData, ContactId, True, Nothing, Nothing, Nothing, Nothing)
                creditorForm.ShowDialog(CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.MainForm)
                ' The follow-up claim form is wanted only if the user left the new form's claim
                ' dialog checkbox unticked.
                isExistCurClaim = Not creditorForm.cbOpenFormDialogCreateClaimCur.Checked
            Else
                DialogResult = DialogResult.Retry
                Dim creditorForm As New TransactionEditForm(_managerProcId, TransactionId, Me._accountingType, IsCategoryA, True, IsCategoryB, IsCategoryC, IsManagerProcedure, Me._creditorRegistryData, ContactId, True, False)
                creditorForm.ShowDialog(CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.MainForm)
                isExistCurClaim = Not creditorForm.cbOpenFormDialogCreateClaimCur.Checked
            End If
            ' Opens CreditorClaimForm3 for the first claim only when claims were created and the
            ' current user's open_create_form_claim_cur setting is False.
            If isExistCurClaim AndAlso _creditorRegistryData.CreditorClaim.Count > 0 Then
                If Not UserBO.GetById(GartaroState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim mpr As New CreditorClaimForm3(_creditorRegistryData.CreditorClaim(0), _managerProcId, False)
                    mpr.ShowDialog()
                End If

            End If
            ' Whatever the new form returned, this form's DialogResult ends as OK after the Retry
            ' set before it was opened.
            DialogResult = DialogResult.OK
        Else
            Alert.Info(Me, "Добавление еще одного расхода возможно при наличии галочки без открытия окна создания текущего требования")
        End If
    End Sub

    'Заполнение очереди списке текущих требований
    Private Sub DrawClaimQueueItem(sender As Object, e As DrawItemEventArgs) Handles cmbCurClaimsQueue.DrawItem
        ' Index -1 is drawn for an empty combo area and is skipped. The focused item gets the
        ' InactiveCaption background and others get the window background.
        If e.Index > -1 Then
            Dim f As String = cmbCurClaimsQueue.Items(e.Index).ToString
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If

            Using fnt As New System.Drawing.Font(cmbCurClaimsQueue.Font, FontStyle.Regular)
                ' Text longer than 150 characters gets a rectangle twice the item height so
                ' DrawString can wrap it onto a second line; a 200-character entry gets ItemHeight
                ' * 2.
                If f.Length > 150 Then
                    e.Graphics.DrawString(f, fnt, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight * 2))
                Else
                    e.Graphics.DrawString(f, fnt, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, cmbCurClaimsQueue.ItemHeight))
                End If
            End Using
        End If
    End Sub

    'Обработка получения фокуса расчета суммы по прожиточном минимуму
    Private Sub OnAmountEnter(sender As Object, e As EventArgs) Handles tbAmount.Click
        ' Only the first click after the box gains focus selects all the text; later clicks place
        ' the caret normally until LostFocus clears the flag.
        If Not _amountSelectPending Then
            tbAmount.SelectAll()
        End If
        _amountSelectPending = True
    End Sub

    'Обработка потери фокуса расчета суммы по прожиточном минимуму
    Private Sub OnAmountLeave(sender As Object, e As EventArgs) Handles tbAmount.LostFocus
        _amountSelectPending = False
    End Sub

    'Вывод формы для расчета суммы по прожиточном минимуму
    Private Sub OnLivingWageLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkCalCulationOfAmount.LinkClicked
        ' The procedure row supplies the debtor id, and the debtor dataset and _debtorInnResolver
        ' are passed to the calculator.
        Dim curDeptor = ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
        Dim deptorDS = DeptorBO.GetById(curDeptor.deptor_id)
        Dim deptCategory = DeptorBO.GetById(curDeptor.deptor_id).Deptor(0)

        Dim formCalcLivingWage As New FormCalculationLivingWageMinimum(_managerProcId, deptorDS, _debtorInnResolver)
        formCalcLivingWage.ShowDialog()
        ' Only a confirmed calculation writes the amount, formatted with "n": group separators and
        ' two decimals in the current culture.
        If formCalcLivingWage.DialogResult = DialogResult.OK Then
            tbAmount.Text = formCalcLivingWage.sumLivingWage.ToString("n")
        End If

        ' The analytics action is sent whether or not the user confirmed the calculation.
        GoogleAnalytics.Instance().SendAction("Прожиточный минимум", "Расчет суммы прожиточного минимума", "Расчет суммы прожиточного минимума")
    End Sub
    'Вывод огнедителя в виде картинки - добавление вида денежной операции
    Private Sub SetAddIconDisabled(sender As Object, e As EventArgs) Handles lblAdd.MouseEnter
        ' Hovering swaps in the "2" variant of the icon and gray text, and the matching MouseLeave
        ' handler restores the normal icon and black text.
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TAddElement2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub
    'Обрабтка ухода мыши - добавление вида денежной операции
    Private Sub SetAddIconEnabled(sender As Object, e As EventArgs) Handles lblAdd.MouseLeave
        ' Restores the normal add icon and black text when the mouse leaves the label.
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TAddElement.png")
        lbl.ForeColor = Color.Black
    End Sub
    'Вывод огнедителя в виде картинки - печать вложенного файла
    Private Sub SetPrintIconDisabled(sender As Object, e As EventArgs) Handles lblPrintFile.MouseEnter
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TPrint2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub
    'Обрабтка ухода мыши - печать вложенного файла
    Private Sub SetPrintIconEnabled(sender As Object, e As EventArgs) Handles lblPrintFile.MouseLeave
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TPrint.png")
        lbl.ForeColor = Color.Black
    End Sub
    'Вывод огнедителя в виде картинки - открытие папки вложенных файлов
    Private Sub SetOpenFolderIconDisabled(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.MouseEnter
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TOpenFolder2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub
    'Обрабтка ухода мыши - открытие папки вложенных файлов
    Private Sub SetOpenFolderIconEnabled(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.MouseLeave
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TOpenFolder.png")
        lbl.ForeColor = Color.Black
    End Sub
    'Вывод огнедителя в виде картинки - удаление файла из вложения
    Private Sub SetDeleteIconDisabled(sender As Object, e As EventArgs) Handles lblDelete.MouseEnter
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TDelete2.png")
        lbl.ForeColor = Color.DarkGray
    End Sub
    'Обрабтка ухода мыши - удаление файла из вложения
    Private Sub SetDeleteIconEnabled(sender As Object, e As EventArgs) Handles lblDelete.MouseLeave
        Dim lbl = CType(sender, Label)
        lbl.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("TDelete.png")
        lbl.ForeColor = Color.Black
    End Sub
    'Добавление файла
    Private Sub OnAddAttachmentClicked(sender As Object, e As System.EventArgs) Handles lblAdd.Click
        ' AddAttachedFile returns the names it added. After rebinding, the list selects the first
        ' FileList entry that FileNameFilter.MatchesFileName accepts, and with no names the list
        ' is left alone.
        Dim fileFilter As New FileNameFilter()
        'Проверка прав доступа
        Try
            ' Adding and printing check the Create command; deleting checks the Delete command.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        fileFilter.FileNames = _attachedFiles.AddAttachedFile()
        If fileFilter.FileNames.Count > 0 Then
            Me.BindAttachedFileNames()
            lbAttachedFiles.SelectedItem = _attachedFiles.FileList.Find(AddressOf fileFilter.MatchesFileName)
        End If
    End Sub

    Private Sub OnPrintAttachmentClicked(sender As Object, e As EventArgs) Handles lblPrintFile.Click
        'Проверка прав доступа
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        ' Printing acts on the selected entry only, which is cast to AttachedFileInfo.
        If lbAttachedFiles.SelectedItem IsNot Nothing Then
            CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo).TryPrintFile()
        End If
    End Sub

    Private Sub OnOpenAttachmentFolderClicked(sender As Object, e As EventArgs) Handles lblOpenAttachFolder.Click
        ' The folder opens only once the transaction has a non-empty id, and no permission check
        ' is made for it.
        If TransactionId <> Guid.Empty Then
            _attachedFiles.OpenAttachedFileFolder()
        End If
    End Sub

    Private Sub OnDeleteAttachmentClicked(sender As Object, e As EventArgs) Handles lblDelete.Click
        'Проверка прав доступа
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        If lbAttachedFiles.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' The confirmation names the file, and the list is rebound after removal so the deleted
        ' entry disappears.
        If Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo).Name)) Then
            _attachedFiles.RemoveAttachedFile(CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo))
            BindAttachedFileNames()
        End If
    End Sub


    ''' <summary>
    ''' GetFiles without a search option lists only the top level of the folder, and
    ''' DirectoryInfo.GetFiles throws if the folder does not exist.
    ''' </summary>
    Private Sub LoadAttachmentFiles(folderPath As String)
        Dim dirInfo As New System.IO.DirectoryInfo(folderPath)
        For Each file As System.IO.FileInfo In dirInfo.GetFiles()
            lbAttachedFiles.Items.Add(New ItemListFile(file.FullName))
        Next
    End Sub

    Private Sub OnAttachmentSelected(sender As Object, e As EventArgs) Handles lbAttachedFiles.SelectedIndexChanged
        If lbAttachedFiles.SelectedItem IsNot Nothing Then
            Dim fi = CType(lbAttachedFiles.SelectedItem, GARTARO.Data.CS.AttachedFile.AttachedFileInfo)
            If fi.IsImage Then
                ' The image is copied into a new Bitmap before the stream is disposed, because an
                ' image from FromStream needs its stream open; the copy lets the file close and
                ' unlock.
                Using s As New System.IO.FileStream(fi.Info.FullName, System.IO.FileMode.Open)
                    Using img = System.Drawing.Image.FromStream(s)
                        pbAttachedFile.Image = New System.Drawing.Bitmap(img)
                    End Using
                End Using
            Else
                ' Non-image attachments show a generic preview icon in place of their content.
                pbAttachedFile.Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage("preview.png")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serves both debtor account combos, choosing the backing list by sender, so combo indexes
    ''' must line up with _debtorAccountItems or _accountItems. An entry with no account that is not
    ''' empty is drawn blue and underlined, and others use the item's fore colour between the
    ''' background and focus rectangle.
    ''' </summary>
    Private Sub DrawDebtorAccountItem(sender As Object, e As DrawItemEventArgs) Handles cmbDebtorAccountTarget.DrawItem, cmbDebtorAccountSource.DrawItem
        e.DrawBackground()
        If e.Index >= 0 Then
            Dim combo = CType(sender, ComboBox)
            Dim items As List(Of DebtorAccountItem)
            If combo Is cmbDebtorAccountTarget Then
                items = _debtorAccountItems
            Else
                items = _accountItems
            End If
            Dim item As DebtorAccountItem = items(e.Index)
            If item.DebtorAccount Is Nothing AndAlso Not item.IsEmpty Then
                Using fnt As New System.Drawing.Font(combo.Font, FontStyle.Underline)
                    e.Graphics.DrawString(item.ToString(), fnt, Brushes.Blue, e.Bounds)
                End Using
            Else
                Using br As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(item.ToString(), combo.Font, br, e.Bounds)
                End Using
            End If
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                combo.GetItemText(combo.Items(e.Index))
            End If
        End If
        e.DrawFocusRectangle()
    End Sub

#End Region

End Class
End Namespace
