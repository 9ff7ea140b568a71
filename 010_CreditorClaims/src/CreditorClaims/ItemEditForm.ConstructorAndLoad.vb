' Builds and fills the item edit form. The constructor stores the ids and resolves the debtor from
' the managing procedure. The Load handler then fills the group, claim and region lists, merges
' remotely fetched exposure recipients, and takes one of three paths: clone an existing row,
' prepare a blank row, or read the stored row into the controls. Every path leaves the working row
' as the first row of _itemData, which ItemListRow exposes. The lists must be filled before that
' row is loaded, because loading selects list entries by value. Any exception during load is
' shown, and the form then closes.
Imports Xceed.SmartUI.Controls.Tab
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports gartaro.datamart
Imports Interop.Datamart
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission

Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives the row being edited: the first row of _itemData. It returns Nothing until Load has
    ''' fetched, cloned or created data, so LoadItemFields must only run after one of those steps
    ''' has filled _itemData.
    ''' </summary>
    Public ReadOnly Property ItemListRow As ItemListDS.ItemListRow
        Get
            If _itemData IsNot Nothing AndAlso _itemData.ItemList.Any() Then
                Return _itemData.ItemList(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calls the parameterless constructor first so the designer controls exist before any field is
    ''' set. flag is kept as _isUpdating, and clonningFlag sends Load down the clone path.
    ''' </summary>
    Public Sub New(id As Guid, groupId As Guid, manProcId As Guid, Optional deptorAccountId As String = Nothing, Optional flag As Boolean = False, Optional clonningFlag As Boolean = False)
        Me.New()
        Me.ItemGuid = id
        Me._claimId = groupId
        Me.ParentId = manProcId
        Me._isCloning = clonningFlag
        ' ParentId must already be set here. The debtor id is taken from the first procedure row,
        ' so the procedure is expected to exist. ProcessId is then used to load the debtor account
        ' data on the next line.
        ProcessId = BO.ManagerProcedureBO.GetByManProcId(Me.ParentId).ManagerProcedure(0).deptor_id
        DebtorAccountData = BO.DeptorAccountBO.GetByDeptorId(Me.ProcessId)
        _accountItems = New List(Of AccountChoice)()
        Me._isUpdating = flag
        Me._realEstateInfo = New RealEstateInfo()

        ' The project group is fetched only in enterprise mode; otherwise _projectGroup is left
        ' untouched.
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(ParentId)
        End If
    End Sub

    ''' <summary>
    ''' Casts the shared controller to MainMenuController. DirectCast throws if the running
    ''' controller is of another type.
    ''' </summary>
    Private ReadOnly Property GARTAROState As GartaroState
        Get
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Private ReadOnly Property CurrentSection As String
        Get
            ' Turns the section stored in the application state into its display name through
            ' SectionCatalog.
            Return SectionCatalog.GetSectionName(Me.GARTAROState.CurrentSection)
        End Get
    End Property

    ''' <summary>
    ''' Load handler. The order matters: the group, claim and region lists are filled before any
    ''' branch loads a row, because loading picks list entries by group id, claim id and region
    ''' name.
    ''' </summary>
    Private Sub InitializeForm(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Registers the folder icon in the photo image list under the string key "3".
            Me.PhotoImageList.Images.Add(CStr(3), IconList.GetImage("TOpenFolder.png"))

            ' An empty item id marks a new item. Otherwise the stored row is fetched here,
            ' although the clone branch below replaces it with a copy.
            If Me.ItemGuid = Guid.Empty Then
                Me.SelectFirstOnLoad = True
            Else
                Me._itemData = BO.ItemListBO.GetById(Me.ItemGuid)
            End If

            ' Must run before LoadItemFields or LoadItemDefaults, because both find the group
            ' index through GroupIds.
            Me.FillItemGroups()
            FillCreditorClaimComboForMassaItem(cmbClaim, Me.ParentId, BO.DeptorBO.IsBuilder(Me.ProcessId, Nothing), False)

            'Новая вкладка предварительной подготовки
            biddingPreparationPage.ucExposureRecipients.Settings.for_start = True 'надо перерисовывать список потенциальных покупателей
            ' Gives Nothing when authorization or the remote call fails; AddRecipientsToSettings
            ' then does nothing and the form still loads.
            Dim l_recipientsList = GetExposureRecipients()
            AddRecipientsToSettings(l_recipientsList)

            ' Region names must be in the combo before SelectRegion runs, since it matches entries
            ' by exact text.
            cmbRegion.Items.AddRange(RegionAddressDictionary.AllAddressRegion.Select(Function(r) r.Name).ToArray)

            ' Cloning takes priority over the new-item branch, whatever SelectFirstOnLoad holds.
            If Me._isCloning Then
                'Вызывается, когда копируется/переносится объект собственности в другой раздел
                CloneItem()
                LoadItemFields()
                Me.Text = "Клонирование объекта"
            ElseIf Me.SelectFirstOnLoad Then
                PrepareNewItem()
            Else
                LoadItemFields()
                Me.txtItemNumber.Select()
            End If

            SubscribeStateEvents()

            ' This handler is attached only after the fields are loaded, so the assignments made
            ' during loading are not recorded through it.
            AddHandler biddingPreparationPage.StateChanged, AddressOf RecordPhotoStatistic

            ' The OK button starts enabled only if the values loaded or defaulted above already
            ' pass ValidateForm.
            Me.btnOk.Enabled = ValidateForm()
            Me.tbDelPhoto.Enabled = False
            Me.tbShow.Enabled = False
            Me.InitAttachments()

            Me._isInitialized = True
        Catch ex As Exception
            ' Any failure during loading shows the error and closes the form, so a half-filled
            ' form is never left open.
            Alert.ShowErrorBox(ex)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a client for the configured API address and authorizes it with the manager id,
    ''' license id, contract number and enterprise flag. It returns the remote recipient list, or
    ''' Nothing when authorization is refused or any exception is logged.
    ''' </summary>
    Private Function GetExposureRecipients() As List(Of ExposureRecipientPro)
        Try
            Dim a_client = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
            Dim l_auth = New DatamartAuthHelper(DB.g_Connection)

            If l_auth.TryAuthBySettings(a_client, GartaroState.Manager_ID, LicenseService.License.license_id, StartupModule.PendingConfig.ContractNumber, GALRIRIX.GARTARO.Common.Common.g_IsEnterprise) Then
                Return a_client.GetExposureRecipientProList()
            Else
                Return Nothing
            End If

        Catch ex As Exception
            _log.Error("Ошибка при получении списка организаторов торгов объектами выставленными на экспозицию", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Merges recipients into the list held by the bidding page settings, changing that list in
    ''' place. Entries whose id is already present are skipped, including repeats within the
    ''' incoming list. For example, existing ids [1] plus incoming [1, 2, 2] leave [1, 2].
    ''' </summary>
    Private Sub AddRecipientsToSettings(recipients As List(Of ExposureRecipientPro))
        If recipients Is Nothing Then Return

        Dim l_factualList = biddingPreparationPage.ucExposureRecipients.Settings.recipients
        For Each l_recipient In recipients
            If ContainsRecipient(l_factualList, l_recipient) Then Continue For
            l_factualList.Add(l_recipient)
        Next
    End Sub

    ''' <summary>
    ''' Linear search comparing only the id field, so two recipients with the same id but other
    ''' differing fields count as the same.
    ''' </summary>
    Private Function ContainsRecipient(recipients As List(Of ExposureRecipientPro), m_recipient As ExposureRecipientPro) As Boolean
        For Each l_recipient In recipients
            If l_recipient.id = m_recipient.id Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Заполняет закладку Круг лиц и Данные биддинга из записи
    ''' </summary>
    Private Sub LoadBiddingData(itemRow As ItemListDS.ItemListRow)
        ' Builds the page data from the row. The category and stage names come from casting the
        ' stored ids to their enums.
        Dim l_serializer = New JavaScriptSerializer()

        Dim l_exposureData = New Данные_вкладки_экспозиция_объекта_КМ()

        Dim l_categoryName = CType(itemRow.category_id, BiddingItemCategories).GetNameByValue()
        l_exposureData.Категория = l_categoryName
        Dim l_stageName = CType(itemRow.bidding_stage_id, BiddingItemStages).GetNameByValue()
        l_exposureData.Стадия = l_stageName

        ' An empty or missing classification JSON gives an empty list rather than Nothing, so the
        ' page always receives a list.
        If Not String.IsNullOrEmpty(itemRow.fedresurs_class_json) Then
            Dim l_efrsbClassList = l_serializer.Deserialize(Of List(Of Efrsb_property_class))(itemRow.fedresurs_class_json)
            l_exposureData.КлассификацияЕФРСБ = l_efrsbClassList
        Else
            l_exposureData.КлассификацияЕФРСБ = New List(Of Efrsb_property_class)
        End If

        Dim l_exposureRecipients = l_exposureData.Круг_лиц_с_доступом
        l_exposureRecipients.ToAll = itemRow.recepient_all
        l_exposureRecipients.ToSelectedPro = itemRow.recepient_pro

        ' Selected recipients saved on the row are also merged into the settings list so they show
        ' even if the remote list lacks them. Without saved JSON, the selected-recipient flag is
        ' forced off, whatever the row says.
        If Not String.IsNullOrEmpty(itemRow.recepient_pro_json) Then
            Dim l_recipientsList = l_serializer.Deserialize(Of List(Of ExposureRecipientPro))(itemRow.recepient_pro_json)
            l_exposureRecipients.SelectedPro = l_recipientsList
            AddRecipientsToSettings(l_exposureRecipients.SelectedPro)
        Else
            l_exposureRecipients.ToSelectedPro = False
        End If

        'Идентификатор региона
        If Not itemRow.Isregion_codeNull() Then
            Dim l_regionName = RegionAddressHelper.RegionByCode(itemRow.region_code)
            If Not String.IsNullOrEmpty(l_regionName) Then SelectRegion(l_regionName)
        End If

        biddingPreparationPage.DataLoad(l_exposureData)
    End Sub

    ''' <summary>
    ''' Selects the first combo entry whose text equals the name exactly; with no match the
    ''' selection is left unchanged.
    ''' </summary>
    Private Sub SelectRegion(m_regionName As String)
        For i As Integer = 0 To cmbRegion.Items.Count - 1
            If cmbRegion.Items(i).ToString() = m_regionName Then
                cmbRegion.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverse lookup from region name to numeric code. It gives -1 for an empty name, for no
    ''' match, or when the first matching key is not a valid Short. For example, a pair with key
    ''' "77" and this name yields 77.
    ''' </summary>
    Private Function FindRegionCode(region As String) As Short
        If String.IsNullOrEmpty(region) Then Return -1

        For Each pair In RegionAddressDictionary.AllAddressRegionDictionary
            If pair.Value = region Then
                Dim code As Short = -1
                If Not Short.TryParse(pair.Key, code) Then Exit For

                Return code
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Creates a fresh dataset with one new row tied to the procedure and with no group. Adding the
    ''' row to the table is what makes ItemListRow return it.
    ''' </summary>
    Private Sub PrepareNewItem()
        Me.Text = "Параметры объекта — Новый объект"

        _itemData = New ItemListDS

        Dim drNewItem As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(_itemData)

        drNewItem.manproc_id = Me.ParentId
        drNewItem.group_id = Guid.Empty
        _itemData.ItemList.AddItemListRow(drNewItem)

        Me.txtName.Text = String.Empty
        Me.comboGroups.SelectedIndex = -1
        Me.txtInventoryNumber.Text = String.Empty
        Me.txtMadeYear.Text = String.Empty
        Me.txtQuantity.Text = String.Empty
        Me.cbQuantityUnit.Text = String.Empty

        ' Price fields start as formatted zero amounts rather than empty text.
        Me.txtPriceBalance.Text = Util.FormatCurrency(0D)
        Me.txtPricePermanent.Text = Util.FormatCurrency(0D)
        Me.txtPriceEstimation.Text = Util.FormatCurrency(0D)

        Me.cbItemSold.Checked = False
        Me.ItemSold1.PriceSold = String.Empty
        Me.ItemSold1.SoldDate = String.Empty
        Me.ItemSold1.SoldContractNumber = String.Empty
        Me.ItemSold1.ItemSold = False
        Me.cbOwnedByMortgagee.Visible = False
        Me.cbOwnedByMortgagee.Checked = False
        Me.ItemOwnedbyMortgagee.Visible = False
        Me.ItemOwnedbyMortgagee.ReasonOwned = String.Empty
        Me.ItemOwnedbyMortgagee.PriceOwned = String.Empty
        Me.ItemOwnedbyMortgagee.OwnedByMortgagee = False
        Me.cbExclude.Checked = False
        Me.cbItemDeposit.Checked = False
        Me.txtComment.Text = String.Empty
        Me.cbIsWriteOff.Checked = False
        Me.txtWriteOffReason.Text = String.Empty
        Me.cbIsAvailable.Checked = False
        Me.cbAtBalance.Checked = False
        Me.mtbWriteOffDate.Text = String.Empty
        Me.IsReadOnly = False
        Me.cmbClaim.SelectedIndex = -1
        If cbItemDeposit.Checked Then
            cmbClaim.Enabled = True
            pvClaims.Enabled = True
            cbOwnedByMortgagee.Visible = True
        End If

        Me.txtAddressObject.Text = String.Empty
        Me.mtbDateReg.Text = String.Empty
        Me.mtbDateRegTerminationRight.Text = String.Empty
        Me.txtFoundationReg.Text = String.Empty
        Me.txtKadastNumber.Text = String.Empty
        Me.txtNumberReg.Text = String.Empty
        Me.txtSquareObject.Text = String.Empty
        Me.comboAppointmentObject.SelectedIndex = -1
        Me.comboRestrictionRight.SelectedIndex = -1
        Me.comboVidRight.SelectedIndex = -1

        If Me.IsReadOnly Then
            cbItemDeposit.Enabled = False
            cmbClaim.Enabled = False
            cbItemSold.Enabled = False
        End If

        If Me.cbIsWriteOff.Checked Then
            Me.txtWriteOffReason.Enabled = True
            Me.mtbWriteOffDate.Enabled = True
            Me.dtpWriteOffDate.Enabled = True
        End If
        Me.txtSum.Text = Util.FormatCurrency(0D)
        Me.comboValuta.Text = "рубль"
        ' Accounts are reloaded only when the requested group is that specific system group.
        If Me._claimId = DBCommon.GetGuid(DBCommon.SystemItemGroups.OtherMeetingTypeDecisions) Then
            Me.ReloadAccounts()
        End If
        ' Runs last, so its item number, group selection and region default overwrite the blanks
        ' set above.
        Me.LoadItemDefaults()

        Call InitAttachments()
    End Sub

    ''' <summary>
    ''' Fills comboGroups and GroupIds in step, so combo index i always matches GroupIds(i). Root
    ''' groups come first, minus two excluded ids, sorted by kind, report order and id. Each root is
    ''' followed by its children, indented five spaces. For example, root A with children B and C
    ''' gives "A", "     B", "     C" and ids [A, B, C]. Only two levels are listed.
    ''' </summary>
    Private Sub FillItemGroups()
        Dim dsGroups As ItemGroupDS = BO.ItemGroupBO.GetList(Me.ParentId)
        Dim filter As String = String.Format("parent_group_id Is Null And Not {0} And Not group_id='{1}'", "group_id = '00000001-0000-0000-0000-000000000000'", DBCommon.GetGuid(DBCommon.SystemItemGroups.Excluded))
        Dim rootRows As DataRow() = dsGroups.ItemGroup.Select(filter, "kind, report_order_by, group_id ASC")
        For Each drGroup As ItemGroupDS.ItemGroupRow In rootRows
            Me.comboGroups.Items.Add(drGroup.name)
            Me.GroupIds.Add(drGroup.group_id)
            Dim childFilter As String = String.Format("parent_group_id = '{0}'", drGroup.group_id)
            Dim childRows As DataRow() = dsGroups.ItemGroup.Select(childFilter, "iscustom ASC, group_id, report_order_by")
            For Each drChild As ItemGroupDS.ItemGroupRow In childRows
                Me.comboGroups.Items.Add(New String(" "c, 5) & drChild.name)
                Me.GroupIds.Add(drChild.group_id)
            Next
        Next
    End Sub

    Private Sub LoadItemDefaults()
        ' The next number is the procedure's last item number plus one; if the last is 12, the
        ' field shows "13".
        Me.txtItemNumber.Text = CStr(BO.ItemListBO.GetLastNumber(Me.ParentId, Nothing) + 1)
        Me._isInitialized = True
        ' Selects the group whose id equals _claimId. When it is not listed, IndexOf gives -1 and
        ' the combo is left with no selection.
        Me.comboGroups.SelectedIndex = Me.GroupIds.IndexOf(Me._claimId)
        Me.cmbClaim.SelectedIndex = -1
        Me.txtPriceBalance.Text = Util.FormatCurrency(0.0)
        Me.txtPricePermanent.Text = Util.FormatCurrency(0.0)
        Me.txtPriceEstimation.Text = Util.FormatCurrency(0.0)
        Me.ItemSold1.PriceSold = Util.FormatCurrency(0.0)
        Me.ItemOwnedbyMortgagee.PriceOwned = Util.FormatCurrency(0.0)

        Me.cbContinueCreation.Visible = True

        ' The region defaults to the debtor's region1 when the debtor row exists and that value is
        ' non-empty.
        Dim drDeptors As DeptorDS = BO.DeptorBO.GetById(ProcessId)
        If drDeptors.Deptor.Count > 0 Then
            Dim drCurDeptor As DeptorDS.DeptorRow = drDeptors.Deptor(0)
            If Not drCurDeptor.Isregion1Null AndAlso Not String.IsNullOrEmpty(drCurDeptor.region1) Then
                SelectRegion(drCurDeptor.region1)
            End If
        End If

        ' Calls the stage refresh handler directly so the bidding stage matches the defaults just
        ' set.
        RefreshBiddingStage(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Copies every column of the stored row into a new row in a fresh dataset. The source must be
    ''' fetched before ItemGuid is cleared, since the fetch uses that id.
    ''' </summary>
    Private Sub CloneItem()
        Me._itemData = New ItemListDS
        Dim drNewItem As ItemListDS.ItemListRow = BO.ItemListBO.NewItemListRow(_itemData)
        Dim drItemList As ItemListDS.ItemListRow = BO.ItemListBO.GetById(Me.ItemGuid).ItemList(0)
        Me.ItemGuid = Guid.Empty
        drNewItem.ItemArray = drItemList.ItemArray
        ' The copy takes the cleared id, drops the pinned-file flag and gets the next free number,
        ' so it does not reuse the source's id or number.
        drNewItem.item_id = Me.ItemGuid
        drNewItem.has_pinned_file = False
        drNewItem.item_number = CLng(CStr(BO.ItemListBO.GetLastNumber(Me.ParentId, Nothing) + 1))

        Me._itemData.ItemList.AddItemListRow(drNewItem)
    End Sub

    Private Sub LoadItemFields()
        ' The group is found by position in the GroupIds list built in step with the combo; an
        ' unlisted group leaves no selection.
        Me.comboGroups.SelectedIndex = Me.GroupIds.IndexOf(Me.ItemListRow.group_id)
        Me.txtItemNumber.Text = DBCommon.StringDBValue(ItemListRow, "item_number", DBCommon.DBTypeEnum.asNumber)
        Me.txtInventoryNumber.Text = DBCommon.StringDBValue(ItemListRow, "inventory_number", DBCommon.DBTypeEnum.asItString)
        Me.txtMadeYear.Text = DBCommon.StringDBValue(ItemListRow, "made_year", DBCommon.DBTypeEnum.asString)
        Me.txtQuantity.Text = DBCommon.StringDBValue(ItemListRow, "quantity", DBCommon.DBTypeEnum.asNumber)
        ' The quantity unit is read from the "valuta" column, which type 6 items below also read
        ' as their currency.
        Me.cbQuantityUnit.Text = DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.asItString)

        Me.txtPriceBalance.Text = DBCommon.StringDBValue(ItemListRow, "price_balance", DBCommon.DBTypeEnum.asMoney)
        Me.txtPricePermanent.Text = DBCommon.StringDBValue(ItemListRow, "price_permanent", DBCommon.DBTypeEnum.asMoney)
        Me.txtPriceEstimation.Text = DBCommon.StringDBValue(ItemListRow, "price_estimation", DBCommon.DBTypeEnum.asMoney)
        Me.cbItemSold.Checked = DBCommon.BoolDBValue(ItemListRow, "item_sold")
        If cbItemSold.Checked Then
            ' Account data is fetched only for sold items; otherwise LoadFromItemRow gets whatever
            ' _accountData already holds.
            Me._accountData = BO.AccountTransactionBO.GetRecordForItemId(Me.ItemListRow.item_id, Nothing)
        End If
        Me.ItemSold1.LoadFromItemRow(Me.ItemListRow, Me._accountData)

        Me.ItemOwnedbyMortgagee.LoadFromRow(Me.ItemListRow)
        Me.cbExclude.Checked = DBCommon.BoolDBValue(ItemListRow, "item_exclude")
        Me.cbItemDeposit.Checked = DBCommon.BoolDBValue(ItemListRow, "item_deposit")
        Me.txtComment.Text = DBCommon.StringDBValue(ItemListRow, "comment", DBCommon.DBTypeEnum.asItString)
        Me.cbIsWriteOff.Checked = DBCommon.BoolDBValue(ItemListRow, "is_write_off")
        Me.txtWriteOffReason.Text = DBCommon.StringDBValue(ItemListRow, "write_off_reason", DBCommon.DBTypeEnum.asItString)
        Me.cbIsAvailable.Checked = DBCommon.BoolDBValue(ItemListRow, "is_available")
        Me.cbAtBalance.Checked = DBCommon.BoolDBValue(ItemListRow, "at_balance")
        ' The mortgagee fields are loaded only for deposit items; for other items they keep their
        ' designer state.
        If Me.cbItemDeposit.Checked Then
            Me.cbOwnedByMortgagee.Visible = True
            Me.cbOwnedByMortgagee.Checked = DBCommon.BoolDBValue(ItemListRow, "owned_by_mortgagee")
            Me.ItemOwnedbyMortgagee.Visible = Me.cbOwnedByMortgagee.Checked
            Me.ItemOwnedbyMortgagee.OwnedByMortgagee = Me.cbOwnedByMortgagee.Checked
            Me.ItemOwnedbyMortgagee.txtPriceOwned.Text = DBCommon.StringDBValue(ItemListRow, "owned_by_price", DBCommon.DBTypeEnum.asMoney)

            Me.ItemOwnedbyMortgagee.txtReasonOwned.Text = DBCommon.StringDBValue(ItemListRow, "owned_by_reason", DBCommon.DBTypeEnum.asItString)
        End If
        ' Real estate details are stored as JSON on the row. The two dates are copied only when
        ' present, so missing dates leave the masked fields as they are.
        If Not ItemListRow.IsjsonNull() Then
            _realEstateInfo = JsonConvert.DeserializeObject(Of RealEstateInfo)(ItemListRow.json)
            Me.txtAddressObject.Text = Me._realEstateInfo.Address
            Me.txtFoundationReg.Text = Me._realEstateInfo.FoundationGosReg
            Me.txtKadastNumber.Text = Me._realEstateInfo.KadastrNumber
            Me.txtNumberReg.Text = Me._realEstateInfo.NumberGosReg
            If Me._realEstateInfo.DateGosReg IsNot Nothing Then
                Me.mtbDateReg.Text = Me._realEstateInfo.DateGosReg
            End If
            If Me._realEstateInfo.DateTerminationRight IsNot Nothing Then
                Me.mtbDateRegTerminationRight.Text = Me._realEstateInfo.DateTerminationRight
            End If
            Me.comboAppointmentObject.SelectedItem = Me._realEstateInfo.Appointment
            Me.comboRestrictionRight.SelectedItem = Me._realEstateInfo.RestrictionRight
            Me.txtSquareObject.Text = Me._realEstateInfo.SquareObject.ToString()
            Me.comboVidRight.SelectedItem = Me._realEstateInfo.VidRight
        End If
        ' Checks every tag entry without stopping, so if several share the stored value, the last
        ' one stays selected.
        If Not ItemListRow.IstagNull Then
            For Each nItem As AssetsTagItem In cmbAssestTag.Items
                If CInt(nItem.Value) = Me.ItemListRow.tag Then
                    cmbAssestTag.SelectedItem = nItem
                End If
            Next
        End If
        If Not ItemListRow.Iswrite_off_dateNull Then
            Me.mtbWriteOffDate.Text = DBCommon.DateDBValue(ItemListRow, "write_off_date").ToShortDateString()
        End If
        ' Canceled items open read-only. The block further down disables the deposit, claim and
        ' sale controls and clears the sold state.
        Me.IsReadOnly = DBCommon.BoolDBValue(ItemListRow, "is_canceled")
        Me.cmbClaim.SelectedIndex = -1
        ' The claim is selected by ClaimID, taking the first match. With no match, or an empty
        ' claim id, nothing is selected.
        If DBCommon.GuidDBValue(ItemListRow, "claim_id") <> Guid.Empty Then
            For Each newcmb As CreditorClaimComboItem In cmbClaim.Items
                If newcmb.ClaimID = Me.ItemListRow.claim_id Then
                    Me.cmbClaim.SelectedItem = newcmb
                    Exit For
                End If
            Next
        End If
        If Me.cbItemDeposit.Checked Then
            cmbClaim.Enabled = True
            pvClaims.Enabled = True
        End If
        If Me.IsReadOnly Then
            Me.cbItemDeposit.Enabled = False
            Me.cmbClaim.Enabled = False
            Me.pvClaims.Enabled = False
            Me.cbItemSold.Enabled = False
            Me.ItemSold1.ItemSold = False
        End If
        If Me.cbIsWriteOff.Checked Then
            Me.txtWriteOffReason.Enabled = True
            Me.mtbWriteOffDate.Enabled = True
            Me.dtpWriteOffDate.Enabled = True
        End If
        ' Groups of type 5 and above load the item sum and lose the bidding preparation tab. Type
        ' 6 also loads its subtype, and for subtype index 1 it loads the currency and bank
        ' account.
        If GroupType >= 5 Then
            Me.txtSum.Text = DBCommon.StringDBValue(ItemListRow, "item_sum", DBCommon.DBTypeEnum.asMoney)
            If GroupType = 6 Then
                Me.comboType6Types.SelectedIndex = DBCommon.IntDBValue(ItemListRow, "type6", 0)
                If Me.comboType6Types.SelectedIndex = 1 Then
                    ' Currency entries before index 3 are matched against the stored value. On
                    ' reaching index 3, the stored value is written as free text instead.
                    For ii As Integer = 0 To Me.comboValuta.Items.Count
                        If ii = 3 Then
                            Me.comboValuta.Text = DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.asItString)
                            Exit For
                        Else
                            If CStr(Me.comboValuta.Items(ii)) = DBCommon.StringDBValue(ItemListRow, "valuta", DBCommon.DBTypeEnum.asItString) Then
                                Me.comboValuta.SelectedIndex = ii
                                Exit For
                            End If
                        End If

                    Next
                    If Not ItemListRow.IsbankNull Then
                        ' FirstOrDefault gives Nothing when no account matches the bank, which
                        ' clears the account selection.
                        Me.lstAccount.SelectedItem = Me.lstAccount.Items.OfType(Of AccountChoice)().FirstOrDefault(AddressOf MatchesSelectedBank)
                    End If
                End If
            End If
            Me.TabControl1.TabPages.Remove(Me.TabBiddingPreparation)
            Me.TabBiddingPreparation.Visible = False
        End If

        ' Bidding data is loaded even when the bidding tab was removed above.
        LoadBiddingData(Me.ItemListRow)

        Me.txtName.Text = DBCommon.StringDBValue(ItemListRow, "name", DBCommon.DBTypeEnum.asItString)
        ' The window title is built from the name just loaded, so the name must be set first.
        Me.Text = "Параметры объекта — " & Me.txtName.Text
        Me.cbContinueCreation.Visible = False
    End Sub

End Class
End Namespace
