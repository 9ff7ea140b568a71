' Imports Km items (debtor debts, materials, money, VAT entries and fixed assets) into one
' procedure's records. Each importer subclass follows the same protocol: the constructor loads
' existing rows and the next free number, logReport must be assigned, AddKmItem is called once per
' source item, and AddItems is called once at the end. AddKmItem runs a validation that logs a
' message and counts errors. Items that pass become new rows in a pending DataSet with consecutive
' numbers. AddItems saves the pending rows in one Create call and writes the processed, error and
' added counts to the log.
Imports GALRIRIX.KmImport
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.Common.Sys
Imports GALRIRIX.GARTARO.Common.Util

Namespace GALRIRIX.GARTARO.Interop.KmImport


''' <summary>
''' Shared state and counters for the import protocol. Subclasses fill the two DataSets in their
''' constructors and cast them back to their concrete typed DataSets wherever they use them.
''' </summary>
Public MustInherit Class BaseKmImportBO
    Protected ReadOnly _ManProcID As Guid
    ''' <summary>
    ''' Rows already stored for the procedure, loaded once in the constructor. Duplicate checks
    ''' search only these rows, not the rows queued in the current run.
    ''' </summary>
    Protected m_ExistItemKm As DataSet
    ''' <summary>
    ''' Rows queued by AddKmItem. They are written only when AddItems calls Create.
    ''' </summary>
    Protected m_NewItemKm As DataSet
    Protected _logReport As WriteLog
    ''' <summary>
    ''' Next number to assign. Each accepted item takes the current value and then increments it, so
    ''' one run produces consecutive numbers.
    ''' </summary>
    Protected m_ItemNumber As Int32
    Protected m_countImport As Int32
    Protected m_countError As Int32

    ''' <summary>
    ''' Receives one source item. Each override casts it to the interface it expects, so passing an
    ''' item of another kind fails at the cast.
    ''' </summary>
    Public MustOverride Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
    ''' <summary>
    ''' Must be called after all AddKmItem calls. Until then, nothing queued in m_NewItemKm reaches
    ''' the store.
    ''' </summary>
    Public MustOverride Sub AddItems()

    Public Sub New(ByVal ManProcID As Guid)
        _ManProcID = ManProcID
    End Sub

    ''' <summary>
    ''' Doubles each apostrophe so a value can sit inside a quoted DataTable.Select filter literal,
    ''' for example O'Neil becomes O''Neil. Nothing passes through unchanged.
    ''' </summary>
    Protected Shared Function FilterText(ByVal value As String) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.Replace("'", "''")
    End Function

#Region "Properties"
    ''' <summary>
    ''' Incremented for every item that reaches a subclass's Add method, rejected ones included, so
    ''' it is the number processed, not the number added.
    ''' </summary>
    Public Property CountImport() As Int32
        Get
            Return m_countImport
        End Get
        Set(ByVal Value As Int32)
            m_countImport = Value
        End Set
    End Property

    ''' <summary>
    ''' Incremented once per rejected item by the subclass checks, however many reasons that item
    ''' failed for.
    ''' </summary>
    Public Property CountError() As Int32
        Get
            Return m_countError
        End Get
        Set(ByVal Value As Int32)
            m_countError = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts from 1 and adds the item_number of the first returned row. For example, a stored 7
    ''' gives 8, and no rows gives 1. Subclass constructors read this after MyBase.New, so
    ''' _ManProcID is already set. Overrides replace the whole calculation.
    ''' </summary>
    Protected Overridable ReadOnly Property LastItemNumber() As Int32
        Get
            ' принимаем, что последний item_number сохранен на последнюю запись
            With ItemListBO.GetLastItemNumber(_ManProcID, Nothing)
                Dim lastNumber As Int32 = 1
                ' A nonzero row count converts to True. With zero rows the number stays 1.
                If .ItemList.Count Then
                    Dim l As ItemListDS.ItemListRow = .ItemList.Item(0)
                    lastNumber += IntDBValue(l, "item_number", 0)
                    ' The DataSet is only needed for this one value, so it is cleared and disposed
                    ' before returning, whether or not it had rows.
                    .Clear()
                End If
                .Dispose()
                Return lastNumber
            End With
        End Get
    End Property

    ''' <summary>
    ''' Check and AddItems write to this log without testing it, so it must be assigned before the
    ''' first AddKmItem call.
    ''' </summary>
    Public WriteOnly Property logReport() As WriteLog
        Set(ByVal Value As WriteLog)
            _logReport = Value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Imports debtor debt records into a DeptorsDebtDS. Existing debts are loaded through
''' DeptorDebtsBO and numbered by that table's own last number.
''' </summary>
Public Class DeptorsDebtsImportBO
    Inherits BaseKmImportBO

    Public Sub New(ByVal ManProcID As Guid)
        MyBase.New(ManProcID)
        ' LastItemNumber dispatches to the override below, so numbering follows
        ' DeptorDebtsBO.GetLastNumber, not the item list.
        m_ItemNumber = LastItemNumber
        m_ExistItemKm = DeptorDebtsBO.GetDeptors(ManProcID)
        m_NewItemKm = New DeptorsDebtDS()
    End Sub

    ''' <summary>
    ''' Create runs only when at least one debt passed validation. The three summary lines are
    ''' written even when nothing was added.
    ''' </summary>
    Public Overrides Sub AddItems()
        With CType(m_NewItemKm, DeptorsDebtDS)
            If .DeptorsDebt.Count > 0 Then
                DeptorDebtsBO.Create(CType(m_NewItemKm, DeptorsDebtDS), Nothing)
            End If
            _logReport.WriteLogText("Обработано " & CountImport.ToString)
            _logReport.WriteLogText("из них с ошибками " & CountError.ToString)
            _logReport.WriteLogText("количество добавленых " & .DeptorsDebt.Count.ToString)
        End With
    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
        ' Items that do not implement IKmItemDebtorDebt raise an InvalidCastException here.
        AddKmItemDeptorsDebts(CType(KmItem, IKmItemDebtorDebt))
    End Sub


    ''' <summary>
    ''' Counts the item, validates it, and on success queues a row whose DebtNumber is the running
    ''' number. A rejected item leaves m_ItemNumber unchanged, so numbers stay gapless.
    ''' </summary>
    Public Sub AddKmItemDeptorsDebts(ByVal DebtorDebtsItem As IKmItemDebtorDebt)
        CountImport += 1
        If Not Check(DebtorDebtsItem) Then
            Exit Sub
        End If
        With CType(m_NewItemKm, DeptorsDebtDS)
            Dim deptorsDebtRow As DeptorsDebtDS.DeptorsDebtRow = DeptorDebtsBO.NewDeptorsDebtRow(CType(m_NewItemKm, DeptorsDebtDS))

            deptorsDebtRow.DebtNumber = m_ItemNumber
            deptorsDebtRow.manproc_id = _ManProcID
            deptorsDebtRow.DebitorName = DebtorDebtsItem.Name
            deptorsDebtRow.DebitorAddress = DebtorDebtsItem.Adress
            deptorsDebtRow.inn = DebtorDebtsItem.INN
            ' The balance goes through SetDbValue as text with the Money type, not by direct
            ' assignment like the other fields.
            SetDbValue(deptorsDebtRow, "Summ", DebtorDebtsItem.PriceBalance.ToString, DBCommon.DBTypeEnum.Money)
            deptorsDebtRow.comment = DebtorDebtsItem.Comment
            ' A new debt starts with no sale price, not sold, zero debt value and status 0.
            deptorsDebtRow.price_sold = 0
            deptorsDebtRow.item_sold = False
            deptorsDebtRow.DebtValue = 0
            deptorsDebtRow.DebtStatus = CByte(0)
            .DeptorsDebt.Rows.Add(deptorsDebtRow)
            m_ItemNumber += 1
        End With
    End Sub

    ''' <summary>
    ''' Builds one log sentence per item and keeps checking after a failure, so one message can list
    ''' several reasons. The duplicate search runs only when every field check has passed.
    ''' </summary>
    Public Function Check(ByVal DebtorDebtsItem As IKmItemDebtorDebt) As Boolean

        Dim str As New System.Text.StringBuilder()
        Dim resultCheck As Boolean = True

        str.Append("Дебиторская задолженность у дебитора ")

        ' The counterparty code is added to the message only when it is present and non-empty.
        If Not DebtorDebtsItem.InventoryNumber Is Nothing AndAlso DebtorDebtsItem.InventoryNumber.Length > 0 Then
            str.AppendFormat("(код в спр. контрагентов {0}) ", DebtorDebtsItem.InventoryNumber)
        End If

        If IsNothing(DebtorDebtsItem.Name) OrElse DebtorDebtsItem.Name.Length = 0 Then

            str.Append("не добавлена, т.к. у должника отсутствует название.")
            resultCheck = False
        Else
            str.AppendFormat("'{0}' ", DebtorDebtsItem.Name)
        End If

        ' When a name was found, the "not added because" phrase has not been written yet, so it is
        ' appended once before the first later reason. A missing name already wrote that phrase,
        ' so later reasons are simply appended. For example, a missing address plus a zero sum
        ' produce one prefix followed by two reasons.
        If IsNothing(DebtorDebtsItem.Adress) OrElse DebtorDebtsItem.Adress.Length = 0 Then

            If resultCheck Then
                str.Append("не добавлена, т.к.")
            End If

            str.Append(" не указан адрес должника.")
            resultCheck = False

        End If

        ' A negative sum and a zero sum are separate reasons, so any balance that is not strictly
        ' positive is rejected.
        If DebtorDebtsItem.PriceBalance < 0 Then

            If resultCheck Then
                str.Append("не добавлена, т.к.")
            End If

            str.Append(" сумма задолженности меньше нуля.")

            resultCheck = False

        End If

        If DebtorDebtsItem.PriceBalance = 0 Then

            If resultCheck Then
                str.Append("не добавлена, т.к.")
            End If

            str.Append(" сумма задолженности не может ровняться нулю.")

            resultCheck = False

        End If

        ' An empty or absent INN is accepted. Only a non-empty INN is passed to
        ' ValidationContext.ValidateINN.
        If Not IsNothing(DebtorDebtsItem.INN) AndAlso DebtorDebtsItem.INN.Length > 0 AndAlso Not ValidationContext.ValidateINN(DebtorDebtsItem.INN) Then

            If resultCheck Then
                str.Append("не добавлена, т.к.")
            End If

            str.AppendFormat("ИНН должника {0}, задан неправильно.", DebtorDebtsItem.INN)

            resultCheck = False

        End If

        If resultCheck Then

            ' An item is a duplicate when any stored debt has exactly the same DebitorName.
            ' Address and INN do not take part in the match.
            If CType(m_ExistItemKm, DeptorsDebtDS).DeptorsDebt.Select(String.Format("DebitorName='{0}'", FilterText(DebtorDebtsItem.Name))).Length > 0 Then

                str.Append("не добавлена, т.к.")
                str.Append("запись о дебиторской задолженности уже существует.")
                resultCheck = False

            End If

        End If

        If Not resultCheck Then

            CountError += 1

        End If

        ' The message is logged for every item, so a successful item leaves a line naming the
        ' debtor with no reason.
        _logReport.WriteLogText(str.ToString)

        Return resultCheck
    End Function

    ''' <summary>
    ''' Uses the debts table's last number plus one. For example, a stored last number of 12 makes
    ''' the next debt 13.
    ''' </summary>
    Protected Overrides ReadOnly Property LastItemNumber() As Int32
        Get
            Dim res As Int32 = CType(DeptorDebtsBO.GetLastNumber(_ManProcID, Nothing), Int32)
            res += 1
            Return res
        End Get
    End Property

End Class

''' <summary>
''' Imports material items into one item group. Rows go to the ItemListDS, and duplicates are
''' detected by a code embedded in existing comments.
''' </summary>
Public Class MaterialImportBO
    Inherits BaseKmImportBO
    Private _groupId As Guid
    Private _tpArgs As GALRIRIX.Common.Sys.ThreadProcEventArgs

    Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid)
        MyBase.New(ManProcID)
        _groupId = GroupID
        ' The base LastItemNumber is used here, so numbering continues from the item list, not
        ' from a per-group sequence.
        m_ItemNumber = LastItemNumber
        ' All items of the procedure are loaded, so the duplicate check in _Check spans every
        ' group, not just _groupId.
        m_ExistItemKm = ItemListBO.GetList(ManProcID)
        m_NewItemKm = New ItemListDS
    End Sub

    Public Overrides Sub AddItems()
        With CType(m_NewItemKm, ItemListDS)
            If .ItemList.Count > 0 Then
                ItemListBO.Create(CType(m_NewItemKm, ItemListDS), Nothing)
            End If
            _logReport.WriteLogText("Итого обработанно: " & CountImport.ToString)
            _logReport.WriteLogText("Обработано с ошибками: " & CountError.ToString)
            _logReport.WriteLogText("количество добавленых " & .ItemList.Count.ToString)
        End With

    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
        ' The parameter is declared as the KmItemMaterial class, so the IKmItem passed in is
        ' converted at this call.
        AddKmItemMaterial(KmItem)
    End Sub

    ''' <summary>
    ''' Counts the item, validates it, and on success queues a row in _groupId with the running
    ''' number. Fixed flags are set to not sold, not excluded and not written off.
    ''' </summary>
    Public Sub AddKmItemMaterial(ByVal item As GALRIRIX.KmImport.KmItemMaterial)
        CountImport += 1
        If Not _Check(item) Then
            Exit Sub
        End If
        Dim ilRow As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(CType(m_NewItemKm, ItemListDS))
        ' item_number is Int16, so a running number above 32767 raises an OverflowException at
        ' this conversion.
        ilRow.item_number = CType(m_ItemNumber, Int16)
        ilRow.manproc_id = _ManProcID
        ilRow.group_id = _groupId
        ilRow.comment = item.Comment
        ilRow.name = item.Name
        SetDbValue(ilRow, "price_balance", item.PriceBalance.ToString, DBTypeEnum.Money)
        ' A zero or negative count leaves quantity unset, so the column keeps whatever
        ' NewItemListRow gave it.
        If item.Count > 0 Then
            SetDbValue(ilRow, "quantity", CStr(item.Count), DBTypeEnum.Number)
        End If
        SetDbValue(ilRow, "price_permanent", item.PricePermanent.ToString, DBTypeEnum.Money)
        ilRow.valuta = item.CountUnit
        ilRow.inventory_number = item.InventoryNumber
        ilRow.price_estimation = 0
        ilRow.price_sold = 0
        ilRow.item_exclude = False
        ilRow.item_deposit = False
        ilRow.item_sold = False
        ilRow.item_sum = 0
        ilRow.at_balance = False
        ilRow.is_canceled = False
        ilRow.is_write_off = False
        ilRow.tag = 0
        ' A material counts as available only when price_permanent was actually set and is above
        ' zero. A null or zero price makes it unavailable.
        If Not ilRow.Isprice_permanentNull Then
            ilRow.is_available = (ilRow.price_permanent > 0)
        Else
            ilRow.is_available = False
        End If

        CType(m_NewItemKm, ItemListDS).ItemList.AddItemListRow(ilRow)
        m_ItemNumber += 1

    End Sub


    ''' <summary>
    ''' A missing name is logged and still allows the duplicate test to run. The count and price
    ''' tests run only while no earlier check has failed, so each of them adds at most one reason.
    ''' </summary>
    Private Function _Check(ByVal KmItem As GALRIRIX.KmImport.IKmItemMaterial) As Boolean
        Dim _resultCheck As Boolean = True
        Dim _str As New System.Text.StringBuilder()

        _str.Append("Материал ")

        If IsNothing(KmItem.Name) OrElse KmItem.Name.Length = 0 Then

            _str.AppendFormat("с номенклатурным номером {0} не имеет названия.", KmItem.InventoryNumber)
            _resultCheck = False
        Else
            _str.AppendFormat("'{0}' с номенклатурным номером {1} ", KmItem.Name, KmItem.InventoryNumber)
        End If


        ' Finds an existing row whose comment contains the text Код, then the inventory number,
        ' then a dot. For example, inventory number 105 matches any comment containing Код 105. in
        ' any position.
        If CType(m_ExistItemKm, ItemListDS).ItemList.Select(String.Format("comment LIKE '*Код {0}.*'", FilterText(KmItem.InventoryNumber))).Length > 0 Then

            _str.Append("уже существует.")
            _resultCheck = False

        End If

        If _resultCheck AndAlso KmItem.Count < 0 Then

            _str.Append("не добавлен, т.к. количество меньше нуля.")
            _resultCheck = False

        End If

        If _resultCheck AndAlso KmItem.PriceBalance < 0 Then

            _str.Append("не добавлен, т.к. стоимость меньше нуля.")
            _resultCheck = False

        End If


        If Not _resultCheck Then
            CountError += 1
        End If

        _logReport.WriteLogText(_str.ToString)

        Return _resultCheck
    End Function


End Class

''' <summary>
''' Imports cash and bank balances into the fixed system group for currency items. Bank items are
''' matched to the debtor's bank contacts and accounts, which are loaded once in the constructor.
''' </summary>
Public Class MoneyImportBO
    Inherits BaseKmImportBO
    Private m_dateUse As DateTime
    Private conAcc As DeptorAccountDS
    Private conBank As ContactDS

    Public Sub New(ByVal ManProcID As Guid, ByVal UseDate As DateTime)

        MyBase.New(ManProcID)
        m_dateUse = UseDate
        m_ItemNumber = LastItemNumber
        ' Only rows from the currency group are loaded, so the cash and bank duplicate checks look
        ' only within that group.
        m_ExistItemKm = ItemListBO.GetByGroup(ManProcID, GetGuid(SystemItemGroups.daValuta))
        m_NewItemKm = New ItemListDS
        ' The debtor is taken from the first ManagerProcedure row of this procedure. The account
        ' and contact sets below both belong to that debtor.
        Dim deptorId As Guid = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0).deptor_id
        conAcc = DeptorAccountBO.GetByDeptorId(deptorId)
        ' The contacts are restricted by the raw SQL condition passed here. Bank lookups later
        ' search only this subset.
        conBank = ContactBO.GetByDeptorId(deptorId, " C.type_id = 6 ")
    End Sub

    Public Overrides Sub AddItems()
        With CType(m_NewItemKm, ItemListDS)
            If .ItemList.Count > 0 Then
                ItemListBO.Create(CType(m_NewItemKm, ItemListDS), Nothing)
            End If
            _logReport.WriteLogText("Итого обработанно: " & CountImport.ToString)
            _logReport.WriteLogText("Обработано с ошибками: " & CountError.ToString)
            _logReport.WriteLogText("количество добавленых " & .ItemList.Count.ToString)
        End With
    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
        AddKmItemMoney(KmItem)
    End Sub

    ''' <summary>
    ''' Counts the item and validates it. On success it queues a row whose name and item_sum come
    ''' from the item. The type6 column separates the two kinds: 0 for cash and 1 for a bank
    ''' account.
    ''' </summary>
    Public Sub AddKmItemMoney(ByVal item As GALRIRIX.KmImport.IKmItem)
        CountImport += 1
        ' _Check takes IKmItemMoney, so the IKmItem passed here is converted at the call.
        If Not _Check(item) Then
            Exit Sub
        End If
        Dim ilRow As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(CType(m_NewItemKm, ItemListDS))
        ilRow.item_number = CType(m_ItemNumber, Int16)
        ilRow.manproc_id = _ManProcID
        ilRow.group_id = GetGuid(SystemItemGroups.daValuta)
        ilRow.name = item.Name
        ilRow.item_sum = item.PriceBalance
        ilRow.comment = item.Comment
        With CType(item, GALRIRIX.KmImport.IKmItemMoney)


            ' Only the CASH and BANK values are handled. Any other MoneyType leaves type6 and bank
            ' unset.
            Select Case CType(item, GALRIRIX.KmImport.IKmItemMoney).MoneyType
                Case GALRIRIX.KmImport.MoneyAccountType.CASH
                    ilRow.type6 = 0
                Case GALRIRIX.KmImport.MoneyAccountType.BANK
                    ' GetValue(0) assumes a matching contact exists, which _Check has already
                    ' confirmed for this item. A contact matches when middlename holds the
                    ' correspondent account and firstname holds the BIK.
                    Dim conRow As ContactDS.ContactRow = CType(conBank.Contact.Select(String.Format("middlename='{0}' and firstname='{1}'", FilterText(.BankAccount.Bank.corr), FilterText(.BankAccount.Bank.bik))).GetValue(0), ContactDS.ContactRow)
                    ' When the debtor has more than one account at this bank contact, a note
                    ' naming the bank (its lastname) is added to the comment.
                    If conAcc.DeptorAccount.Select(String.Format("account_contact_id='{0}'", conRow.contact_id.ToString("B"))).Length > 1 Then
                        ilRow.comment &= String.Format(" У предприятия в банке '{0}' несколько р/с. ", conRow.lastname)
                    End If
                    ' The final comment is a leading space, then the earlier comment, then the
                    ' account number and currency.
                    ilRow.comment = String.Format(" {0}Расчетный счет '{1}', валюта '{2}'", ilRow.comment, .BankAccount.Account, .Valuta)
                    ' Links the row to the debtor account with the same account number at that
                    ' bank contact. _Check has already shown that this account exists.
                    ilRow.bank = CType(conAcc.DeptorAccount.Select(String.Format("account='{0}' and account_contact_id='{1}'", FilterText(.BankAccount.Account), conRow.contact_id)).GetValue(0), DeptorAccountDS.DeptorAccountRow).deptor_account_id
                    ilRow.type6 = 1
            End Select


        End With

        ' The currency column is always rouble, whatever currency the source account reports. That
        ' reported currency appears only in the comment.
        ilRow.valuta = "рубль"

        ilRow.price_balance = 0
        ilRow.price_permanent = 0
        ilRow.price_estimation = 0
        ilRow.price_sold = 0
        ilRow.item_exclude = False
        ilRow.item_deposit = False
        ilRow.item_sold = False

        ilRow.at_balance = False
        ilRow.is_canceled = False
        ilRow.is_write_off = False
        ilRow.tag = 0


        CType(m_NewItemKm, ItemListDS).ItemList.AddItemListRow(ilRow)
        m_ItemNumber += 1
    End Sub

    ''' <summary>
    ''' Cash and bank take separate paths. Cash writes its messages directly and returns early. Bank
    ''' builds one message, stops adding reasons after the first failure, and logs the message at
    ''' the end whether it passed or failed.
    ''' </summary>
    Private Function _Check(ByVal KmItem As GALRIRIX.KmImport.IKmItemMoney) As Boolean
        Dim _str As New System.Text.StringBuilder()
        Dim _deptorAccountRow As DeptorAccountDS.DeptorAccountRow = Nothing
        Dim _resultCheck As Boolean = True

        ' At most one cash row is allowed. Any stored type6=0 row in the currency group rejects
        ' the item.
        If KmItem.MoneyType = GALRIRIX.KmImport.MoneyAccountType.CASH Then
            If CType(m_ExistItemKm, ItemListDS).ItemList.Select("type6=0").Length > 0 Then
                _logReport.WriteLogText("Запись о денежных средствах в кассе уже существует в конкурсной массе")
                CountError += 1
                Return False
            End If
            ' A zero cash balance passes. Only a negative balance is rejected.
            If CType(KmItem, IKmItem).PriceBalance < 0 Then
                _logReport.WriteLogText("Остаток в кассе меньше нуля.")
                CountError += 1
                Return False
            End If
            Return True
        Else
            ' The message starts with the account number and bank name taken from the source item.
            _str.AppendFormat("Денежные средства на р/с № {0} в банке '{1}' ", KmItem.BankAccount.Account, KmItem.BankAccount.Bank.name)

            ' The bank must be known as a debtor contact, matched by correspondent account and
            ' BIK. Otherwise the item is rejected with the missing-account reason.
            If conBank.Contact.Select(String.Format("middlename='{0}' and firstname='{1}'", FilterText(KmItem.BankAccount.Bank.corr), FilterText(KmItem.BankAccount.Bank.bik))).Length = 0 Then
                _str.Append("не добавлены, т.к. у предприятия отсутствует р/с.")
                _resultCheck = False
            Else
                Dim _conRow As ContactDS.ContactRow = CType(conBank.Contact.Select(String.Format("middlename='{0}' and firstname='{1}'", FilterText(KmItem.BankAccount.Bank.corr), FilterText(KmItem.BankAccount.Bank.bik))).GetValue(0), ContactDS.ContactRow)
                ' The same reason is used when the bank is known but the debtor has no account
                ' with this number there.
                If conAcc.DeptorAccount.Select(String.Format("account='{0}' and account_contact_id='{1}'", FilterText(KmItem.BankAccount.Account), _conRow.contact_id)).Length = 0 Then
                    _str.Append("не добавлены, т.к. у предприятия отсутствует р/с.")
                    _resultCheck = False
                Else
                    _deptorAccountRow = CType(conAcc.DeptorAccount.Select(String.Format("account='{0}' and account_contact_id='{1}'", FilterText(KmItem.BankAccount.Account), _conRow.contact_id)).GetValue(0), DeptorAccountDS.DeptorAccountRow)
                End If
            End If


            If _resultCheck Then
                ' A closed account rejects the item only when the import date is later than
                ' close_date. For example, an import date one day after closing is rejected, while
                ' an equal date passes.
                If _deptorAccountRow.is_close AndAlso CType(m_dateUse, Date).CompareTo(_deptorAccountRow.close_date) > 0 Then
                    _str.AppendFormat("не добавлены, т.к. у предприятия  р/с закрыт с {0}.", _deptorAccountRow.close_date.ToShortDateString)
                    _resultCheck = False
                End If
            End If

            If _resultCheck Then
                ' An existing bank row (type6=1) with the same name makes this a duplicate.
                If CType(m_ExistItemKm, ItemListDS).ItemList.Select(String.Format("name='{0}' and type6=1", FilterText(CType(KmItem, IKmItem).Name))).Length > 0 Then
                    ' The account prefix is erased, so the logged line holds only the
                    ' already-included notice.
                    _str.Remove(0, _str.Length)
                    _str.AppendFormat("уже включены в конкурсную массу.")
                    _resultCheck = False
                End If
            End If

            If _resultCheck Then
                ' As with cash, a zero balance passes and only a negative one is rejected.
                If CType(KmItem, IKmItem).PriceBalance < 0 Then
                    _str.AppendFormat("не добавлены, т.к. остаток меньше нуля.")
                    _resultCheck = False
                End If
            End If

        End If



        If Not _resultCheck Then
            CountError += 1
        End If

        _logReport.WriteLogText(_str.ToString)

        Return _resultCheck
    End Function

End Class

''' <summary>
''' Imports the VAT entry into a given group. It creates at most one row per group, carrying the
''' source balance as item_sum.
''' </summary>
Public Class NDSImportBO
    Inherits BaseKmImportBO
    Private _groupId As Guid

    Public Sub New(ByVal ManProcID As Guid, ByVal groupID As Guid)
        MyBase.New(ManProcID)
        _groupId = groupID
        m_ItemNumber = LastItemNumber
        ' Only rows of the given group are loaded, so the VAT duplicate check is limited to that
        ' group.
        m_ExistItemKm = ItemListBO.GetByGroup(ManProcID, groupID)
        m_NewItemKm = New ItemListDS
    End Sub

    Public Overrides Sub AddItems()
        With CType(m_NewItemKm, ItemListDS)
            If .ItemList.Count > 0 Then
                ItemListBO.Create(CType(m_NewItemKm, ItemListDS), Nothing)
            End If
            _logReport.WriteLogText("Обработано " & CountImport.ToString)
            _logReport.WriteLogText("из них с ошибками " & CountError.ToString)
            _logReport.WriteLogText("количество добавленых " & .ItemList.Count.ToString)
        End With
    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
        AddKmItemNDS(KmItem)
    End Sub

    ''' <summary>
    ''' Every accepted item becomes a row with the fixed name НДС, item_sum equal to the source
    ''' balance, and all price fields zero.
    ''' </summary>
    Public Sub AddKmItemNDS(ByVal item As GALRIRIX.KmImport.IKmItem)
        CountImport += 1
        If Not Check(item) Then
            Exit Sub
        End If
        With CType(m_NewItemKm, ItemListDS)
            Dim ilRow As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(CType(m_NewItemKm, ItemListDS))
            ilRow.item_number = CType(m_ItemNumber, Int16)
            ilRow.manproc_id = _ManProcID
            ilRow.group_id = _groupId
            ' The fixed name is also what Check searches for, so a stored row written here blocks
            ' later imports into the same group.
            ilRow.name = "НДС"
            ilRow.item_sum = item.PriceBalance
            ilRow.comment = item.Comment

            ilRow.price_balance = 0
            ilRow.price_permanent = 0
            ilRow.price_estimation = 0
            ilRow.price_sold = 0
            ilRow.item_exclude = False
            ilRow.item_deposit = False
            ilRow.item_sold = False

            ilRow.at_balance = False
            ilRow.is_canceled = False
            ilRow.is_write_off = False
            ilRow.tag = 0
            .ItemList.AddItemListRow(ilRow)
            m_ItemNumber += 1
        End With
    End Sub

    ''' <summary>
    ''' A negative balance is rejected first, and then the duplicate test is skipped. A zero balance
    ''' is accepted.
    ''' </summary>
    Public Function Check(ByVal item As GALRIRIX.KmImport.IKmItem) As Boolean
        Dim str As New System.Text.StringBuilder()
        Dim resultCheck As Boolean = True

        If item.PriceBalance < 0 Then
            str.Append("Остаток меньше нуля.")
            resultCheck = False
        End If


        ' Any stored row in the group named НДС rejects the item, whatever its amount.
        If resultCheck AndAlso CType(m_ExistItemKm, ItemListDS).ItemList.Select("name='НДС'").Length > 0 Then

            str.Append("не добавлена, т.к.")
            str.Append("т.к. в конкурсной массе она уже существует.")
            resultCheck = False

        End If

        If Not resultCheck Then
            CountError += 1
        End If

        _logReport.WriteLogText(str.ToString)

        Return resultCheck
    End Function
End Class
''' <summary>
''' Imports fixed assets into a given group. When Group1C is set, it can skip source items that
''' belong to a different source group.
''' </summary>
Public Class OSImportBO
    Inherits BaseKmImportBO
    Private _Group1C As GALRIRIX.KmImport.IEnumItem
    Private _groupId As Guid

    Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid, ByVal Group1C As GALRIRIX.KmImport.IEnumItem)
        MyBase.New(ManProcID)
        m_ExistItemKm = ItemListBO.GetList(ManProcID)
        m_NewItemKm = New ItemListDS
        _groupId = GroupID
        ' Number and existing rows come from the whole item list of the procedure, as with
        ' materials, not from the target group alone.
        m_ItemNumber = LastItemNumber
        _Group1C = Group1C
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Can be changed between AddKmItem calls. Nothing filters items when it is Nothing.
    ''' </summary>
    Public Property Group1C() As GALRIRIX.KmImport.IEnumItem
        Get
            Return _Group1C
        End Get
        Set(ByVal Value As GALRIRIX.KmImport.IEnumItem)
            _Group1C = Value
        End Set
    End Property

    Public Overrides Sub AddKmItem(ByVal KmItem As GALRIRIX.KmImport.IKmItem)
        ' A filtered-out item returns before CountImport is incremented, so it appears in neither
        ' the processed nor the error count.
        If Not IsNothing(_Group1C) AndAlso CType(KmItem, IKmItemOS).IdentifierGroupOS <> _Group1C.Identifier Then
            Exit Sub
        End If
        AddOSItem(CType(KmItem, IKmItemOS))
    End Sub

    ''' <summary>
    ''' Counts the item, validates it, and on success queues a row marked as on balance. Balance and
    ''' final cost are copied into price_balance and price_permanent.
    ''' </summary>
    Public Sub AddOSItem(ByVal KmItemOS As IKmItemOS)
        CountImport += 1
        If Not Check(KmItemOS) Then
            Exit Sub
        End If
        With CType(m_NewItemKm, ItemListDS)
            Dim ilRow As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(CType(m_NewItemKm, ItemListDS))
            ilRow.item_number = CType(m_ItemNumber, Int16)
            ilRow.manproc_id = _ManProcID
            ilRow.group_id = _groupId
            ilRow.inventory_number = KmItemOS.InventoryNumber
            ilRow.name = KmItemOS.Name
            ilRow.price_balance = KmItemOS.PriceBalance
            ilRow.price_permanent = KmItemOS.EndCost
            ' Date.MinValue marks an unknown creation date, and in that case made_year is left
            ' unset.
            If KmItemOS.DateCreate <> Date.MinValue Then
                ilRow.made_year = CType(KmItemOS.DateCreate.Year.ToString, Int16)
            End If
            ilRow.quantity = KmItemOS.Count
            ilRow.valuta = KmItemOS.CountUnit

            ' Available when the actual count equals the count or the actual price equals the
            ' balance. One match is enough, for example equal counts with different prices.
            ilRow.is_available = (KmItemOS.ActualCount = KmItemOS.Count OrElse KmItemOS.ActualPrice = KmItemOS.PriceBalance)

            ' The original comment is followed by today's date in the short format, so every row
            ' shows when it was imported.
            ilRow.comment = String.Format("{0} Дата импорта объекта в базу {1}", KmItemOS.Comment, GetDate(Date.Now, DateFormat.ShortDate))


            ilRow.price_estimation = 0
            ilRow.price_sold = 0
            ilRow.item_exclude = False
            ilRow.item_deposit = False
            ilRow.item_sold = False
            ilRow.item_sum = 0
            ilRow.at_balance = True
            ilRow.is_canceled = False
            ilRow.is_write_off = False
            ilRow.tag = 0
            .ItemList.AddItemListRow(ilRow)
            m_ItemNumber += 1
        End With
    End Sub

    ''' <summary>
    ''' A missing name is logged but does not stop the duplicate test. The negative-price test runs
    ''' only while earlier checks have passed.
    ''' </summary>
    Public Function Check(ByVal KmItemOS As IKmItemOS) As Boolean
        Dim resultCheck As Boolean = True
        Dim log As New System.Text.StringBuilder()

        log.Append("Объект основных средств ")

        If IsNothing(KmItemOS.Name) OrElse KmItemOS.Name.Length = 0 Then
            log.Append(" не имеет названия. ")
            resultCheck = False
        Else
            log.AppendFormat("'{0}' ", KmItemOS.Name)
        End If
        If Not KmItemOS.InventoryNumber Is Nothing AndAlso KmItemOS.InventoryNumber.Length > 0 Then
            log.AppendFormat("инв.№ {0}", KmItemOS.InventoryNumber)
        End If
        ' Duplicates are matched on inventory_number across all stored items. An absent number
        ' formats as empty, so it matches stored rows whose inventory number is the empty string.
        If CType(m_ExistItemKm, ItemListDS).ItemList.Select(String.Format("inventory_number = '{0}'", FilterText(KmItemOS.InventoryNumber))).Length > 0 Then
            log.Append("уже существует.")
            resultCheck = False
        End If
        If resultCheck AndAlso KmItemOS.PriceBalance < 0 Then
            log.AppendFormat(", первоначальная стоимость меньше нуля.")
            resultCheck = False
        End If

        If Not resultCheck Then
            CountError += 1
        End If

        _logReport.WriteLogText(log.ToString)

        Return resultCheck
    End Function

#End Region
    ''' <summary>
    ''' Saves the queued assets in one Create call when any exist, then logs the processed, error
    ''' and added totals.
    ''' </summary>
    Public Overrides Sub AddItems()
        With CType(m_NewItemKm, ItemListDS)
            If .ItemList.Count > 0 Then
                ItemListBO.Create(CType(m_NewItemKm, ItemListDS), Nothing)
            End If
            _logReport.WriteLogText("Количество обработанных объектов основных средств " & CountImport.ToString)
            _logReport.WriteLogText("Количество ошибок при обработке: " & CountError.ToString)
            _logReport.WriteLogText("Количество добавленых объектов основных средств: " & .ItemList.Count.ToString)
        End With
    End Sub
End Class
End Namespace
