' Builds and loads the debtor properties dialog. The constructors resolve the manager-procedure id
' and the related ids, then the Load handler either creates one empty debtor row (when the debtor
' id is empty) or fills the form from stored data. A flag computed from the procedure type
' switches between a citizen layout and an enterprise layout. The citizen layout adds a
' browser-hosted physical-data tab and a previous-names tab, and relabels the address groups.
' Previous names and a previous passport are read from JSON columns into five name inputs and a
' passport link, and the Collect methods turn those controls back into lists. Tab arrangement and
' the optional section selection run at the end of loading, and DPI scaling runs after everything
' else.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.Data.CS
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.UIBase

#End Region

Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
    Inherits Form
    Implements Interfaces.BrowsersExternal.Debtors.IExternalDebtor

#Region "Members"

    'Значения из базы, загруженные при открытии формы

    ' GetSystemMenu and EnableMenuItem: DebtorPropertiesForm.vb.
    Friend WithEvents ctlPreviousFIO5 As PersonNameInput
    Friend WithEvents ctlPreviousFIO4 As PersonNameInput
    Friend WithEvents ctlPreviousFIO3 As PersonNameInput
    Friend WithEvents ctlPreviousFIO2 As PersonNameInput
    Friend WithEvents ctlPreviousFIO1 As PersonNameInput
    Friend WithEvents tabPropsPhysical As TabPage
    Friend WithEvents UcPhysicalProps1 As PhysicalPropsControl
    Friend WithEvents tabPropsGeneralPhysical As TabPage
    Friend WithEvents tbPhysicalFirstName As TextBox
    Friend WithEvents tbPhysicalMiddlename As TextBox
    Friend WithEvents tbPhysicalLastName As TextBox
    Friend WithEvents tabAccount As TabPage
    Friend WithEvents btnCards As Button
    Friend WithEvents lstAccounts As ListView
    Friend WithEvents tabAddress As TabPage
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents chbCopy As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ctlPhonePicker As PhonePicker
    Friend WithEvents tabProps As TabControl
    Friend WithEvents tbBirthPlace As TextBox
    Friend WithEvents mtbBirthDate1 As MaskedTextBox
    Friend WithEvents mnuBtnAccountType As MenuButton
    Friend WithEvents cmbRegion As ComboBox
    Friend WithEvents cmbRegion2 As ComboBox
    Friend WithEvents menuGenerateAccountRequest As MenuButton
    Friend WithEvents lnkPreviousPassport As GARTARO.Data.CS.PassportDocument.Controls.PassportLinkLabel
    Friend WithEvents tabPropsGeneral As TabPage
    Friend WithEvents txtFullName As TextBox
    Friend WithEvents txtName As TextBox
    Friend WithEvents btnChangeCategory As BuilderIconButton
    Friend WithEvents Label16 As Label
    Friend WithEvents llDeptorWorker As LinkLabel
    Friend WithEvents cmbCategory As ComboBox
    Friend WithEvents cbSecurityLevels As ComboBox
    Friend WithEvents rbTypeFizlico As RadioButton
    Friend WithEvents btnImportAccounts As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents btnPrint As Button
    Friend WithEvents btnExtractFromEGRUL As Button

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the manager-procedure id that each constructor stores in ProjectGroupId.
    ''' </summary>
    Public ReadOnly Property ManProcId As Guid
        Get
            Return ProjectGroupId
        End Get
    End Property

    ''' <summary>
    ''' The cast throws InvalidCastException if the controller singleton is not a
    ''' MainMenuController.
    ''' </summary>
    Protected ReadOnly Property GARTAROState As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    ''' <summary>
    ''' Both row properties assume _deptorDataSet already holds at least one Deptor row. In insert
    ''' mode Load adds exactly one before any caller reads it.
    ''' </summary>
    Private ReadOnly Property DeptorRow As DeptorDS.DeptorRow
        Get
            Return _deptorDataSet.Deptor(0)
        End Get
    End Property

    Public ReadOnly Property DebtorRow() As DeptorDS.DeptorRow Implements Interfaces.BrowsersExternal.Debtors.IExternalDebtor.DebtorRow
        Get
            Return _deptorDataSet.Deptor(0)
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the three ids in DebtorId, DebtorAccountId and PhysicalId, in that order, and derives
    ''' the manager-procedure id from them. Load later treats an empty DebtorAccountId as insert
    ''' mode and uses PhysicalId as the procedure type.
    ''' </summary>
    Public Sub New(ByVal uManagerId As Guid, ByVal uDebtorId As Guid, ByVal uDeptorProcTypeId As Guid)
        MyClass.New()

        DebtorId = uManagerId
        DebtorAccountId = uDebtorId
        PhysicalId = uDeptorProcTypeId

        ' The lookup receives the ids in the order DebtorId, PhysicalId, DebtorAccountId, followed
        ' by Nothing.
        ProjectGroupId = BO.ManagerProcedureBO.GetManProcID(DebtorId, PhysicalId, DebtorAccountId, Nothing)

        If Common.g_IsEnterprise Then
            _projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(ProjectGroupId)
        End If
    End Sub

    ''' <summary>
    ''' Reads the first ManagerProcedure row for the given id, so a lookup that returns no rows
    ''' throws here. The project group is fetched only in enterprise mode, and in lite mode account
    ''' import is disabled.
    ''' </summary>
    Public Sub New(ByVal uManProcId As Guid)
        MyClass.New()

        ProjectGroupId = uManProcId

        Dim manProcDS As ManagerProcedureDS
        manProcDS = BO.ManagerProcedureBO.GetByManProcId(ProjectGroupId)
        DebtorId = manProcDS.ManagerProcedure(0).manager_id
        DebtorAccountId = manProcDS.ManagerProcedure(0).deptor_id
        PhysicalId = manProcDS.ManagerProcedure(0).procedure_id

        If Common.g_IsEnterprise Then
            _projectGroup = UserPermission.ProjectGroupController.Instance.GetByManProcId(uManProcId)
        End If

        If Common.g_IsLite Then
            btnImportAccounts.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs the single-id constructor first, so all of its lookups are complete before the section
    ''' name is stored. A null or empty name becomes String.Empty, and ArrangeTabs then skips
    ''' section selection.
    ''' </summary>
    Public Sub New(ByVal uManProcId As Guid, ByVal debtorFieldName As String)
        MyClass.New(uManProcId)

        If Not String.IsNullOrEmpty(debtorFieldName) Then
            ProjectName = debtorFieldName
        Else
            ProjectName = String.Empty
        End If
    End Sub


#End Region

    ''' <summary>
    ''' First disables every tab, then enables and selects only the page matching itemName. An
    ''' unrecognised name therefore leaves all tabs disabled and the selection unchanged. For the
    ''' general section, HasChanges decides between the citizen general page and the enterprise
    ''' general page.
    ''' </summary>
    Private Sub SelectTabForSection(ByVal itemName As String)
        For Each tabPage As TabPage In tabProps.TabPages
            tabPage.Enabled = False
        Next

        Select Case itemName
            Case "OpenDebtorGeneralTab"
                If HasChanges Then
                    tabPropsGeneralPhysical.Enabled = True
                    tabProps.SelectedTab = tabPropsGeneralPhysical
                Else
                    tabPropsGeneral.Enabled = True
                    tabProps.SelectedTab = tabPropsGeneral
                End If
            Case "OpenDebtorContactInfoTab"
                tabAddress.Enabled = True
                tabProps.SelectedTab = tabAddress
            Case "OpenDebtorPreviousNamesTab"
                tabPreviousNames.Enabled = True
                tabProps.SelectedTab = tabPreviousNames
            Case "DebtorAccountTab"
                tabAccount.Enabled = True
                tabProps.SelectedTab = tabAccount
            Case "DebtorPhysicalProps"
                tabPropsPhysical.Enabled = True
                tabProps.SelectedTab = tabPropsPhysical
        End Select
    End Sub

#Region "Events"

    ''' <summary>
    ''' Because AndAlso short-circuits, ValidateInput and the model check run only when the flag is
    ''' set and the dialog was cancelled, and the question appears only when all earlier checks
    ''' pass. DialogResult is switched to OK before saving, so the form closes as accepted.
    ''' </summary>
    Private Sub HandleFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If HasChanges AndAlso DialogResult = DialogResult.Cancel AndAlso ValidateInput() AndAlso IsPhysicalModelChanged() AndAlso _
            Alert.YesNo(Me, "У вас есть несохраненные данные на вкладке ""Данные ФЛ""." & vbCrLf & vbCrLf & "Сохранить внесённые изменения?") Then

            DialogResult = DialogResult.OK
            ' что бы не перечислять все условия из OnSaveClicked в этом месте, делаем обработку принудительно
            OnSaveClicked(Nothing, Nothing)
        End If

        ' Detaches this form's click handler from every account-type menu item. The cast assumes
        ' each item is a ToolStripMenuItem, and any exception raised by RemoveHandler is
        ' swallowed.
        If mnuBtnAccountType.Menu IsNot Nothing Then
            ' меню при закрытии формы создается заново, поэтому очищаем коллекцию обработчиков событий
            For i As Integer = 0 To mnuBtnAccountType.Menu.Items.Count - 1
                Dim item As ToolStripMenuItem = CType(mnuBtnAccountType.Menu.Items(i), ToolStripMenuItem)
                Try
                    RemoveHandler item.Click, AddressOf OnAccountTypeMenuItemClick
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' The mode flags are set first because BindRegions, FillCategories,
    ''' ConfigureAccountRequestMenu, ApplyAddressLayout and ArrangeTabs all read IsLoaded or
    ''' HasChanges. Any exception inside the Try shows an error box and sets DialogResult to Cancel,
    ''' which closes a modally shown form. DPI scaling still runs after a failure.
    ''' </summary>
    Private Sub LoadDebtorForm(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        MyBase.AutoSize = True
        '  INSERT или UPDATE?
        IsLoaded = (DebtorAccountId = Guid.Empty)

        ' HasChanges holds the result of ProcedureForPhysical for the procedure type. True selects
        ' the citizen title, tabs and address labels, and false selects the enterprise ones.
        HasChanges = DBCommon.ProcedureForPhysical(PhysicalId)

        Try
            cbSecurityLevels.DataSource = DBCommon.SecurityLevelNames()

            BindRegions()

            Dim rowDeptor As DeptorDS.DeptorRow
            If IsLoaded Then
                ' ВСТАВКА
                If HasChanges Then
                    MyBase.Text = "Свойства гражданина — Новый гражданин"
                Else
                    MyBase.Text = "Свойства предприятия — Новое предприятие"
                End If

                ' формируем структуру таблиц
                _deptorDataSet = New DeptorDS()
                ' Creates the single row that DeptorRow and DebtorRow read in insert mode.
                rowDeptor = BO.DeptorBO.NewDeptorRow(_deptorDataSet)
                _deptorDataSet.Deptor.AddDeptorRow(rowDeptor)

                DebtorAccountData = New DeptorAccountDS()

                btnPrint.Enabled = False
                rbTypeFizlico.Checked = True
                llDeptorWorker.Visible = False

                ' Requires SecurityLevelNames to return at least one entry, otherwise setting
                ' index 0 throws.
                cbSecurityLevels.SelectedIndex = 0
                ApplyDefaultTerritoryFactor(rowDeptor)

                'Меню выбора категорий выдает ошибку если его сделать не видимым, так как он не используется в реестре. И поэтому скрываем кнопку, а комбобокс растягиваем до нужных размеров
                btnChangeCategory.Visible = False
                ' The width of 464 is in 96-dpi units and is scaled later by ApplyDpiScaling.
                cmbCategory.Size = New Size(464, cmbCategory.Height)
            Else
                ' Edit mode loads the debtor's accounts before the fields and the account list are
                ' filled.
                DebtorAccountData = BO.DeptorAccountBO.GetByDeptorId(DebtorAccountId)
                LoadDebtorFields()
                ReloadAccounts()
                RefreshAccountList()
                'информация о дебиторе
                btnPrint.Enabled = True
                llDeptorWorker.Visible = True
                ' The name fields are editable only when the licence sets no debtor limit.
                txtFullName.Enabled = StartupModule.PendingConfig.MaxDeptors = 0
                txtName.Enabled = StartupModule.PendingConfig.MaxDeptors = 0

            End If

            FillCategories()
            ' In citizen mode this value is overwritten shortly after, because ApplyAddressLayout
            ' clears the checkbox.
            chbCopy.Checked = IsFactAddressSameAsRegistration()
            ' OK is enabled only if the loaded or default data already passes validation.
            btnOk.Enabled = ValidateInput()

            SetActionButtonsEnabled()
            ApplyAddressLayout()

            ConfigureAccountRequestMenu(PhysicalId)
            ' The cards button is shown only for the bankruptcy, administration and protection
            ' procedure types.
            btnCards.Visible = (PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy) _
                OrElse PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Administration) _
                OrElse PhysicalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Protection))

            If HasChanges Then
                ' Exposes this form to scripts in the hosted page, so the page can call the form's
                ' public members. The path must be set before LoadBrowser is called.
                UcPhysicalProps1.webBrowser.ObjectForScripting = Me
                UcPhysicalProps1.PathToIndex = PathHelper.DebtorIndex
                UcPhysicalProps1.LoadBrowser()

                btnExtractFromEGRUL.Visible = False

                ' PhysicalModel is replaced only when the json column is non-null and non-empty;
                ' otherwise it keeps its current value.
                If Not DebtorRow.IsjsonNull AndAlso Not String.IsNullOrEmpty(DebtorRow.json) Then
                    PhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(DebtorRow.json)
                End If

                ' This position is in 96-dpi units and is scaled later with everything else.
                btnPrint.Location = New Point(190, 8)
            Else
                ' In enterprise mode the physical-data tab is removed entirely, so
                ' SelectTabForSection cannot show it.
                tabProps.TabPages.Remove(tabPropsPhysical)
            End If

            LoadPreviousFios(Me.DeptorRow)

            ' The previous passport is loaded only when its column is not null.
            If Not Me.DeptorRow.Isprevious_passport_infoNull Then
                LoadPreviousPassport(Me.DeptorRow)
            End If

            InitAccountTypeMenu()
            ArrangeTabs()

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            DialogResult = DialogResult.Cancel
        End Try

        ' Runs last so that every size and location set above, including the relocated print
        ' button and the widened category box, is scaled in one pass.
        ApplyDpiScaling()
    End Sub

    ''' <summary>
    ''' Computes the factor as DpiX / 96; for example, 120 dpi gives 1.25. Scale resizes the form
    ''' and its children, while the tab item size and the ListView column widths are multiplied
    ''' separately here. A 100×20 tab item becomes 125×25. CInt uses banker's rounding, so 22.5
    ''' becomes 22.
    ''' </summary>
    Private Sub ApplyDpiScaling()
        Dim scaleFactor As Single = 1.0

        ' Форма проектировалась под разрешение 96 dpi (стандарт для windows), поэтому осуществляем динамический масштаб при
        ' отличном от стандартного разрешения

        Dim standardDpi As Single = 96.0

        ' Only the horizontal DPI is read, and the same factor is applied to both axes.
        Using g As Graphics = CreateGraphics()
            scaleFactor = g.DpiX / standardDpi
        End Using

        If scaleFactor <> 1.0 Then
            'поскольку используем кастомный скейла, то отключаем автоскейл
            AutoScaleMode = AutoScaleMode.None

            Scale(New SizeF(scaleFactor, scaleFactor))

            Dim tabHeight = CSng(tabProps.ItemSize.Height) * scaleFactor
            Dim tabWidth = CSng(tabProps.ItemSize.Width) * scaleFactor
            tabProps.ItemSize = New Size(CInt(tabWidth), CInt(tabHeight))

            For parameterIndex As Integer = 0 To lstAccounts.Columns.Count - 1
                With lstAccounts.Columns(parameterIndex)
                    .Width = CInt(.Width * scaleFactor)
                End With
            Next
        End If

    End Sub

    ''' <summary>
    ''' In insert mode the menu is hidden and no items are added. Otherwise visibility depends on
    ''' ProcedureWithPacketRequest, and items are appended per procedure type: absconded gets 2,
    ''' bankruptcy and administration 2, protection 5, the two observation-like types 1, and any
    ''' other type 0. The closed-accounts item is then added to each of these, so protection ends
    ''' with 6 items. Items are appended rather than replaced, so a second call would duplicate
    ''' them.
    ''' </summary>
    Private Sub ConfigureAccountRequestMenu(ByVal uProcId As Guid)

        If IsLoaded Then
            ' При вставки отключаем меню
            menuGenerateAccountRequest.Visible = False
            Return
        End If


        Dim hasAccountRequests As Boolean = DBCommon.ProcedureWithPacketRequest(uProcId)
        menuGenerateAccountRequest.Visible = hasAccountRequests

        If hasAccountRequests Then

            ' Select Case compares the procedure id with each Guid by value equality.
            Select Case uProcId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Absconded)
                    menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений (по известным счетам)", Nothing, AddressOf OnGetStateEvent)
                    menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений (если неизвестно, есть ли счета)", Nothing, AddressOf OnGetUnknownAccountsEvent)

                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Protection),
                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy),
                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.Administration)

                    menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений по основному счету", Nothing, AddressOf OnRefreshStateEvent)
                    menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений и закрытие счетов (по известным счетам)", Nothing, AddressOf OnCloseAddAccountsEvent)

                    If uProcId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Protection) Then
                        menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений и блокировка счетов (по известным счетам)", Nothing, AddressOf OnBlockAccountsEvent)

                        menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений и закрытие счетов (если неизвестно, есть ли счета)", Nothing, AddressOf OnCloseUnknownAccountsEvent)

                        menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений и блокировка счетов (если неизвестно, есть ли счета)", Nothing, AddressOf OnBlockUnknownAccountsEvent)

                    End If


                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation),
                  DBCommon.GetGuid(DBCommon.ManagerProcedureType.VneshnyeUpravlyayushchie)
                    menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений (по известным счетам)", Nothing, AddressOf OnAboutClosedAccountsEvent)

            End Select

            menuGenerateAccountRequest.Menu.Items.Add("Запрос сведений по закрытым счетам", Nothing, AddressOf OnAboutClosedAccountsShown)

        End If
    End Sub

    ''' <summary>
    ''' Deserializes the JSON list and copies entries into the five name inputs in order. Exit For
    ''' stops as soon as the list runs out; for example, two entries fill the first two inputs and
    ''' leave the other three untouched. An empty previous_fio_list column skips the whole step.
    ''' </summary>
    Private Sub LoadPreviousFios(ByRef drDeptor As DeptorDS.DeptorRow)
        Dim controls As PersonNameInput() = New PersonNameInput() {ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5}
        Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim lastFioList As List(Of DebtorFIO) = Nothing
        If DeptorRow.previous_fio_list <> String.Empty Then
            lastFioList = serializer.Deserialize(Of List(Of DebtorFIO))(drDeptor.previous_fio_list)
            For i As Integer = 0 To controls.Count
                If i >= lastFioList.Count Then Exit For
                controls(i).PName = lastFioList(i).Firstname
                controls(i).PLastName = lastFioList(i).Lastname
                controls(i).PMiddleName = lastFioList(i).Middlename
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows only the first passport entry. The issue date is accepted only in the exact dd.MM.yyyy
    ''' form with invariant culture, and an unparsable date leaves GivenDate unset. The birth date
    ''' and birth place stored with that entry go into the form's own fields.
    ''' </summary>
    Private Sub LoadPreviousPassport(ByVal rowDeptor As DeptorDS.DeptorRow)

        Dim listPreviousPassport As List(Of DebtorPreviousPassport) = JsonConvert.DeserializeObject(Of List(Of DebtorPreviousPassport))(rowDeptor.previous_passport_info)
        If rowDeptor.previous_passport_info IsNot Nothing AndAlso listPreviousPassport IsNot Nothing AndAlso listPreviousPassport.Any Then
            Dim passportInfo As New GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo
            passportInfo.Serial = listPreviousPassport(0).PassportSerial
            passportInfo.Number = listPreviousPassport(0).PassportNumber
            passportInfo.GivenBy = listPreviousPassport(0).IssuedBy
            passportInfo.GivenCode = listPreviousPassport(0).PassportCode
            Dim dateResult As DateTime
            If DateTime.TryParseExact(listPreviousPassport(0).PassportDate, "dd.MM.yyyy",
                                 System.Globalization.CultureInfo.InvariantCulture,
                                 System.Globalization.DateTimeStyles.None, dateResult) Then

                passportInfo.GivenDate = dateResult
            End If

            mtbBirthDate1.Text = listPreviousPassport(0).BirthDate
            tbBirthPlace.Text = listPreviousPassport(0).BirthPlace

            lnkPreviousPassport.Passport = passportInfo
        End If
    End Sub

    ''' <summary>
    ''' The list is cleared before filling, so repeated calls do not duplicate entries. Insert mode
    ''' uses the default category set; otherwise the builder check on the current row chooses
    ''' between the two variants.
    ''' </summary>
    Private Sub FillCategories()
        cmbCategory.Items.Clear()

        If IsLoaded Then
            cmbCategory.Items.AddRange(BO.DeptorBO.GetCategories())
        ElseIf BO.DeptorBO.IsBuilder(DeptorRow) Then
            cmbCategory.Items.AddRange(BO.DeptorBO.GetCategories(True))
        Else
            cmbCategory.Items.AddRange(BO.DeptorBO.GetCategories(False))
        End If
    End Sub

    ''' <summary>
    ''' Each combo gets its own BindingSource over the same region list. If they shared one source,
    ''' they would share a currency manager, and picking a region in one box would change the other.
    ''' </summary>
    Private Sub BindRegions()
        Dim bind As New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        cmbRegion.DataSource = bind
        cmbRegion.DisplayMember = "Name"
        cmbRegion.ValueMember = "Code"

        Dim bind2 As New BindingSource(RegionAddressDictionary.AllAddressRegion, Nothing)
        cmbRegion2.DataSource = bind2
        cmbRegion2.DisplayMember = "Name"
        cmbRegion2.ValueMember = "Code"

    End Sub

    Private Sub SetPreviousFio(ByVal control As PersonNameInput, ByVal lastName As String, ByVal name As String, ByVal middleName As String)
        control.PLastName = lastName
        control.PName = name
        control.PMiddleName = middleName
    End Sub

#End Region

#Region "Private methods"

    Private Function ReadPreviousFio(ByVal nameInput As PersonNameInput) As DebtorFIO
        Return New DebtorFIO() With {.Lastname = nameInput.PLastName, .Firstname = nameInput.PName, .Middlename = nameInput.PMiddleName}
    End Function

    ''' <summary>
    ''' Builds the current name from the three physical-name text boxes. CollectPreviousFios
    ''' compares against it to drop previous names equal to the current one.
    ''' </summary>
    Private Function ReadPhysicalFio() As DebtorFIO
        Return New DebtorFIO() With {
                .Lastname = tbPhysicalLastName.Text,
                .Middlename = tbPhysicalMiddlename.Text,
                .Firstname = tbPhysicalFirstName.Text
            }
    End Function

    ''' <summary>
    ''' Joins the last, first and middle names with single spaces, so empty parts leave extra
    ''' spaces; for example, last name "A" alone gives "A  ".
    ''' </summary>
    Private Function FormatFioText(ByVal nameInput As PersonNameInput) As String
        Return String.Format("{0} {1} {2}", nameInput.PLastName, nameInput.PName, nameInput.PMiddleName)
    End Function


    ''' <summary>
    ''' An input becomes an entry if it has both a last and a first name, or if it has a last name
    ''' only with empty first and middle names. Inputs with a first name but no last name are
    ''' dropped. Distinct relies on DebtorFIO's equality, and the result keeps the input order.
    ''' </summary>
    Private Function CollectPreviousFios() As List(Of DebtorFIO)

        Dim controls As PersonNameInput() = New PersonNameInput() {ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5}
        Dim lastFioList As New List(Of DebtorFIO)
        Dim physicalFio As DebtorFIO = ReadPhysicalFio()

        For i As Integer = 0 To controls.Length - 1
            Dim nameInput As PersonNameInput = controls(i)
            If Not String.IsNullOrEmpty(nameInput.PLastName) AndAlso Not String.IsNullOrEmpty(nameInput.PName) Then
                Dim newFio As New DebtorFIO
                newFio.Firstname = nameInput.PName
                newFio.Lastname = nameInput.PLastName
                newFio.Middlename = nameInput.PMiddleName
                lastFioList.Add(newFio)
            ElseIf Not String.IsNullOrEmpty(nameInput.PLastName) AndAlso String.IsNullOrEmpty(nameInput.PName) _
                AndAlso String.IsNullOrEmpty(nameInput.PMiddleName) _
                Then

                Dim newFio As New DebtorFIO
                newFio.Lastname = nameInput.PLastName
                lastFioList.Add(newFio)
            End If
        Next

        ' Any duplicate removal here depends entirely on how DebtorFIO defines equality.
        lastFioList = lastFioList.Distinct.ToList

        'Если в списке остались данные из текущей таблицы Дебитор, то такие ФИО нужно удалить из списка прежних
        For i As Integer = lastFioList.Count - 1 To 0 Step -1

            ' The loop runs backwards so that RemoveAt does not shift unvisited items. Entries
            ' with a last name only are matched against the current name by last name alone, while
            ' full entries are matched by their ToString text.
            If String.IsNullOrEmpty(lastFioList(i).Firstname) Then
                If lastFioList(i).Lastname = physicalFio.Lastname Then
                    lastFioList.RemoveAt(i)
                End If
            ElseIf lastFioList(i).ToString = physicalFio.ToString Then
                lastFioList.RemoveAt(i)
            End If
        Next

        Return lastFioList

    End Function

    ''' <summary>
    ''' Always returns a list with exactly one entry, built from the passport link and the birth
    ''' fields, even when those are empty. A missing issue date is stored as an empty string.
    ''' </summary>
    Private Function CollectPreviousPassports() As List(Of DebtorPreviousPassport)
        Dim lastPassportList As New List(Of DebtorPreviousPassport)

        Dim lastPassport As New DebtorPreviousPassport()
        lastPassport.PassportSerial = lnkPreviousPassport.Passport.Serial
        lastPassport.PassportNumber = lnkPreviousPassport.Passport.Number
        lastPassport.PassportCode = lnkPreviousPassport.Passport.GivenCode
        lastPassport.IssuedBy = lnkPreviousPassport.Passport.GivenBy
        lastPassport.PassportDate = If(lnkPreviousPassport.Passport.GivenDate.HasValue,
                                     lnkPreviousPassport.Passport.GivenDate.GetValueOrDefault().ToShortDateString,
                                     String.Empty)

        lastPassport.BirthDate = mtbBirthDate1.Text
        lastPassport.BirthPlace = tbBirthPlace.Text

        lastPassportList.Add(lastPassport)

        Return lastPassportList
    End Function

    ''' <summary>
    ''' Reports use of the debtor-accounts section through the main menu controller's datamart
    ''' statistics call.
    ''' </summary>
    Private Sub ReportStatisticsSection()
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.Debtor_Accounts)
    End Sub

#End Region

    ''' <summary>
    ''' The email field and its label on the phone picker are always shown. In citizen mode the
    ''' copy-address checkbox is hidden and unchecked, and the two address groups are relabelled as
    ''' registration and actual addresses.
    ''' </summary>
    Private Sub ApplyAddressLayout()
        ctlPhonePicker.Label16.Visible = True
        ctlPhonePicker.txtEmail.Visible = True
        If HasChanges Then
            chbCopy.Visible = False
            chbCopy.Checked = False

            GroupBox1.Text = "Адрес регистрации по месту жительства"
            GroupBox3.Text = "Адрес фактический"
        End If
    End Sub

    ''' <summary>
    ''' Both citizen-only pages are removed first. In citizen mode the enterprise general page is
    ''' then replaced by the physical general page at index 0, and the previous-names page is
    ''' appended last. If the enterprise general page was selected before, the first page is
    ''' selected so the replacement is shown.
    ''' </summary>
    Private Sub ArrangeTabs()

        tabProps.TabPages.Remove(tabPropsGeneralPhysical)
        tabProps.TabPages.Remove(tabPreviousNames)
        If HasChanges Then
            Dim isPropsGeneralPage As Boolean = _
                tabProps.SelectedTab.Equals(tabPropsGeneral)

            tabProps.TabPages.Remove(tabPropsGeneral)

            tabProps.TabPages.Insert(0, tabPropsGeneralPhysical)
            tabProps.TabPages.Insert(tabProps.TabPages.Count, tabPreviousNames)
            If isPropsGeneralPage Then
                tabProps.SelectTab(0)
            End If
        End If
        ' Section selection runs after the pages are rearranged, so it targets the final set of
        ' tabs and disables all other tabs.
        If Not String.IsNullOrEmpty(ProjectName) Then
            SelectTabForSection(ProjectName)
        End If
    End Sub


End Class
End Namespace
