Imports GALRIRIX.GARTARO.Data
Imports log4net


Namespace Lookup.StandartLookup
    ''' <summary>
    ''' Форма для поиска по картотеке
    ''' </summary>
    ''' <remarks>
    ''' реализовывает интерфейс 
    ''' "представление" в архитектуре MVC
    ''' </remarks>
    Partial Public Class FormLookup
        Inherits BaseLookupForm
        Implements GALRIRIX.Common.UI.Base.IView

        ''' <summary>
        ''' Cleared by searchControl_Paint after the first paint moves focus into the search box, so
        ''' focus is taken there once per form and not on every repaint.
        ''' </summary>
        Private IsSelectItemAtEnter As Boolean = True

        ''' <summary>
        ''' Переменная отображает состояние
        ''' открыта форма или закрыта
        ''' </summary>
        Public Property IsClosed As Boolean = False

        ''' <summary>
        ''' Created in the constructor before InitializeComponent and placed into the toolbar
        ''' afterwards; every search, watermark and column-menu operation of the form goes through
        ''' this one instance.
        ''' </summary>
        Private _searchControl As SearchControl

        Public ReadOnly Property Search As SearchControl
            Get
                Return _searchControl
            End Get

        End Property

        Private _controller As LookupController
        ''' <summary>
        ''' The setter narrows to LookupController, so assigning any other IController
        ''' implementation throws InvalidCastException; Formlookup_Load replaces whatever was
        ''' assigned with a new controller bound to this form.
        ''' </summary>
        Public Property Controller As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
            Get
                Return _controller
            End Get
            Set(Value As GALRIRIX.Common.UI.Base.IController)
                _controller = CType(Value, LookupController)
            End Set
        End Property

        Private _state As LookupState
        ''' <summary>
        ''' Same narrowing cast as Controller; State, MyState and BaseState all return the single
        ''' LookupState created in the constructor.
        ''' </summary>
        Public Property State As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
            Get
                Return _state
            End Get
            Set(Value As GALRIRIX.Common.UI.Base.IState)
                _state = CType(Value, LookupState)
            End Set
        End Property

        Public ReadOnly Property MyState As LookupState
            Get
                Return _state
            End Get
        End Property

        Public Overrides ReadOnly Property BaseState As ILookupState
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property MyController As LookupController
            Get
                Return _controller
            End Get
        End Property

        ''' <summary>
        ''' The state is created only after InitializeComponent and receives this form. In
        ''' NewCounterparty mode the help label shows the search prompt, the OK button reads
        ''' "Создать новый" (the caption btnOk_Click tests before sending "Create"), and the create
        ''' link, filter link and filter title are hidden.
        ''' </summary>
        Public Sub New(ByVal lsettings As LookupSettings)
            MyBase.New()
            Xceed.Grid.Licenser.LicenseKey = "YOUR-XCEED-GRID-LICENSE-KEY"
            Xceed.SmartUI.Licenser.LicenseKey = "YOUR-XCEED-SMARTUI-LICENSE-KEY"
            _searchControl = New SearchControl
            InitializeComponent()
            _state = New LookupState(Me, lsettings)
            ContentViewToolbar.Items.Add(_searchControl)
            If (lsettings.TypeOfLookup = TypeLookup.NewCounterparty) Then
                EmptyHelper.ShowEmpty(labelHelp)
                labelHelp.Visible = True
                btnOk.Text = "Создать новый"
                lnkCreate.Visible = False
            Else
                labelHelp.Visible = False
            End If

            linkLabelFilters.Visible = lsettings.TypeOfLookup <> TypeLookup.NewCounterparty

            labelTitleFilter.Visible = lsettings.TypeOfLookup <> TypeLookup.NewCounterparty

            ' A FilterDefault from the settings replaces the state's current filter before Load
            ' builds the filter list, so it becomes the preselected entry there.
            If Not lsettings.FilterDefault Is Nothing Then
                MyState.FilterCurrent = lsettings.FilterDefault
            End If
            ' Tooltips on the connection indicator appear after a 500 ms hover.
            toolTip1.InitialDelay = 500
        End Sub

        ''' <summary>
        ''' Prompt shown in the empty search box, set by Customizeform together with
        ''' DefaultWatermarkTextColor.
        ''' </summary>
        Private DefaultWatermarkText As String = "Введите ИНН, ОГРН, название или адрес"

        Private DefaultWatermarkTextColor As Color = Color.Gray

        ''' <summary>
        ''' Initial value for the Analytics checkbox: True when the global setting and the current
        ''' filter both allow Analytics search, and always True in NewCounterparty mode. With the
        ''' setting on but the filter's SearchInAnalytics off, the result is False outside
        ''' NewCounterparty.
        ''' </summary>
        Public Function GetFirstStateAnalyticsSearch() As Boolean
            Return ((Common.Settings.Instance.ASearchInLookupOnAnalytics AndAlso MyState.FilterCurrent.Analytics.SearchInAnalytics) OrElse MyState.TypeOfLookup = TypeLookup.NewCounterparty)
        End Function

        ''' <summary>
        ''' Настраиваем контролы
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Customizeform()
            ' The current width cancels out, so the new width is the menu width plus the search
            ' icon's X position: with a menu 20 px wide and the icon at X=300 the search box
            ' becomes 320 px, whatever its width was before.
            _searchControl.SetWidth(_searchControl.Width + _searchControl.menu.Bounds.Width + (pictureBoxSearchIcon.Location.X - _searchControl.Width))
            ge.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical


            ' The results grid is shown without fixed header rows.
            ge.Grid.FixedHeaderRows.Clear()
            listBoxPreview.AutoSize = True
            ' The create link is offered only when the state allows creation and the current
            ' filter is not the LFilters.Creditors instance; Is compares references, so a
            ' different filter object with the same content would still show the link.
            lnkCreate.Visible = MyState.IsCreate AndAlso Not MyState.FilterCurrent Is LFilters.Creditors

            Me.Text = MyState.Settings.Title
            _searchControl.SetWatermarkText(DefaultWatermarkText, DefaultWatermarkTextColor)

            _searchControl.menu.Visible = False
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_hover.png")
            pictureBoxSearchIcon.SizeMode = PictureBoxSizeMode.CenterImage
            listBoxPreview.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top
            ' A 96x96 base with Dpi mode makes the form scale with the system DPI setting.
            Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            _searchControl.VirtualTextBox.BackColor = Color.White
            _searchControl.VirtualTextBox.ForeColor = Color.Black
            listBoxFilters.AutoSize = True

        End Sub

        ''' <summary>
        ''' Fills the filter drop-down, applies the current filter, then rebuilds the search
        ''' control's column menu from the current filter's columns, adding each visible column with
        ''' its title and field name and leaving hidden ones out.
        ''' </summary>
        Private Sub Customizelistboxfilters()
            viewFilters()
            setfilter(MyState.FilterCurrent)
            _searchControl.ClearItems()

            If Not IsNothing(MyState.FilterCurrent) Then
                Dim cinfo As GALRIRIX.Common.UI.Grids.ColumnInfo
                For Each cinfo In MyState.FilterCurrent.Columns
                    If cinfo.Visible Then
                        _searchControl.AddItem(cinfo.Title, cinfo.FieldName)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Определяет, по каким полям(Счета, задолженность по ЖКУ и т.д) ищем и заполняем в гриде(ge) данные
        ''' </summary>
        ''' <param name="filter">По какому полю ищем  и заполняем грид</param>
        ''' <remarks></remarks>
        Private Sub setfilter(ByVal filter As LookupFilter)
            ' The controller is told first; the create link and checkbox logic below read MyState,
            ' including FilterCurrent, after that call.
            MyController.SetFilter(filter)
            lnkCreate.Visible = MyState.IsCreate AndAlso Not MyState.FilterCurrent Is LFilters.Creditors
            'Если аналитикс выключен пользователем(отсутствует в settings.config) или мы в режиме "Новый контрагент"
            If Not filter.Analytics.SearchInAnalytics OrElse MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                checkBoxAnalyticsEnable.Enabled = False
                checkBoxAnalyticsEnable.Checked = filter.Analytics.SearchInAnalytics
                ' Setting Checked just above raises CheckedChanged only when the value actually
                ' changes, so the handler is also called directly to pass the flag to the
                ' controller every time; the Boolean False sender skips the Refresh command, and
                ' since the checkbox is disabled the forced value is not written to the global
                ' settings.
                checkBoxAnalyticsEnable_CheckedChanged(False, Nothing)
            Else
                checkBoxAnalyticsEnable.Enabled = True
                ' With Analytics allowed for this filter the checkbox is editable and reflects the
                ' state's SearchInAnalytics flag.
                checkBoxAnalyticsEnable.Checked = MyState.SearchInAnalytics
            End If

            ' Under testing, a filter that supports Analytics switches the state's Analytics
            ' search on regardless of the checkbox.
            If (MyState.Settings.IsUnderTesting AndAlso filter.Analytics.SearchInAnalytics) Then
                MyState.SearchInAnalytics = True
            End If

        End Sub


#Region "Events form"
        ''' <summary>
        ''' Records ObjectDisposedException and other errors from the indicator and help-label
        ''' updates at debug level.
        ''' </summary>
        Private _logger As ILog = LogManager.GetLogger(GetType(FormLookup))

        Private toolTip1 As New ToolTip
        ''' <summary>
        ''' The controller has to exist before Customizelistboxfilters, because binding the filter
        ''' list raises SelectedIndexChanged, which calls setfilter and through it
        ''' MyController.SetFilter; "StartWorkLookupAPI" is issued before any filter is applied.
        ''' </summary>
        Private Sub Formlookup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            _controller = New LookupController(Me)
            Controller.DoCommand("StartWorkLookupAPI")

            Customizelistboxfilters()
            Customizeform()

            ' Assigning Checked raises CheckedChanged with the checkbox as sender when the value
            ' changes, which saves it to the global settings if the checkbox is enabled and passes
            ' it to the controller without a Refresh.
            checkBoxAnalyticsEnable.Checked = GetFirstStateAnalyticsSearch()

            ' Choosing an item in the search control's menu sends the controller's "Delete"
            ' command through btnDelete_Click.
            AddHandler _searchControl.SelectItemEvent, AddressOf btnDelete_Click
            ' Every text change goes through SearchText, which decides whether a new search is
            ' needed.
            AddHandler _searchControl.VirtualTextBox.TextChanged, AddressOf SearchText
            AddHandler ge.Grid.SelectedRowsChanged, AddressOf SelectedRowsChange
            AddHandler splitContainer.Panel2.Click, AddressOf splitContainer_Panel2_Click
            ' Every control on the form, at any depth, closes the filter drop-down when clicked;
            ' grid clicks are added separately on the next line.
            AddControlClick(Me.Controls)
            AddHandler ge.Grid.MouseClick, AddressOf HideFilters
            ' AddControlClick also attached HideFilters to the filter link; removing it lets
            ' linkLabelFilters_LinkClicked toggle the drop-down without the same click also hiding
            ' it.
            RemoveHandler linkLabelFilters.Click, AddressOf HideFilters
        End Sub

        ''' <summary>
        ''' Walks the control tree depth-first, attaching HideFilters to each control's Click and
        ''' recursing into every control that has children.
        ''' </summary>
        Private Sub AddControlClick(ByVal controlCollection As Control.ControlCollection)
            Dim control As Control

            For Each control In controlCollection
                AddHandler control.Click, AddressOf HideFilters
                If control.Controls.Count > 0 Then
                    AddControlClick(control.Controls)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds the drop-down as a flat list holding each top-level filter followed by its direct
        ''' children; deeper descendants are not listed. For Filters [A with children A1, A2; B] the
        ''' list is [A, A1, A2, B]. Without a Filters collection only the current filter and its
        ''' children are listed.
        ''' </summary>
        Private Sub viewFilters()
            'Преобразование древовидной структуры в одномерный список
            Dim data As New List(Of LookupFilter)
            If IsNothing(MyState.Filters) Then
                data.Add(MyState.FilterCurrent)
                If Not IsNothing(MyState.FilterCurrent.Children) Then
                    data.AddRange(MyState.FilterCurrent.Children)
                End If
            Else
                Dim f As LookupFilter
                For Each f In MyState.Filters
                    data.Add(f)
                    If Not IsNothing(f.Children) Then
                        data.AddRange(f.Children)
                    End If
                Next
            End If
            ' Binding the list raises SelectedIndexChanged and so setfilter; selecting
            ' FilterCurrent afterwards makes the current filter the highlighted entry and the one
            ' named in the link caption.
            listBoxFilters.DataSource = MoveFirstFilterToTop(data)
            listBoxFilters.SelectedItem = MyState.FilterCurrent
            showMenuFilters()

        End Sub

        'Ставим первым в выпадающем списке фильтр, отмеченный как первый
        Private Function MoveFirstFilterToTop(ByVal data As List(Of LookupFilter)) As List(Of LookupFilter)
            ' Only the first filter flagged IsFirstFilterInList moves to index 0, and the list is
            ' changed in place and returned. From [A, A1, A2, B] with A2 flagged the result is
            ' [A2, A, A1, B]; with none flagged the order stays.
            Dim selected As LookupFilter = data.FirstOrDefault(Function(filter As LookupFilter) filter.IsFirstFilterInList)
            If Not IsNothing(selected) Then
                data.Remove(selected)
                data.Insert(0, selected)
            End If
            Return data
        End Function

        Private Sub listBoxFilters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxFilters.SelectedIndexChanged
            ' Each change of the selected entry, including the one raised by binding in
            ' viewFilters, applies that filter through setfilter.
            setfilter(CType(listBoxFilters.SelectedItem, LookupFilter))
        End Sub

        Private Sub linkLabelFilters_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLabelFilters.LinkClicked
            ' The link toggles the drop-down; HideFilters closes it again on clicks elsewhere.
            listBoxFilters.Visible = Not listBoxFilters.Visible
        End Sub

        Private Sub showMenuFilters()
            ' The caption is the selected filter's text followed by two ChrW(128) characters and a
            ' down-arrow glyph; the link area starts at 0 and is one character shorter than the
            ' text, so the final glyph lies outside the link.
            linkLabelFilters.Text = listBoxFilters.SelectedItem.ToString & ChrW(128) & ChrW(128) & "▾"
            linkLabelFilters.LinkArea = New Windows.Forms.LinkArea(0, linkLabelFilters.Text.Length - 1)
        End Sub

        Private Sub listBoxFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxFilters.Click
            ' Clicking an entry refreshes the caption and closes the drop-down; the filter itself
            ' is applied by SelectedIndexChanged.
            showMenuFilters()
            listBoxFilters.Visible = False
        End Sub

        'Предварительный просмотр
        Private Sub SelectedRowsChange(ByVal sender As Object, ByVal e As EventArgs)
            ' On each grid selection change the preview is rebuilt and, in NewCounterparty mode,
            ' the OK button switches to creating from the selected row.
            ViewPreview()
            SetDefaultBtnOkText()
        End Sub


        ''' <summary>
        ''' Fills the search box from code; the assignment raises TextChanged and thus SearchText
        ''' before the control is flagged as searching.
        ''' </summary>
        Public Sub SetSearchText(ByVal searchText As String)
            _searchControl.VirtualTextBox.Text = searchText
            _searchControl.SetIsSearch(True)
        End Sub

        Private Sub SetDefaultBtnOkText()
            ' Only sets the "based on selected" caption; EmptyHelper.ShowEmpty(btnOk) turns it
            ' back into "Создать новый" when the search text is empty or nothing is found, and
            ' btnOk_Click picks its command by comparing against that caption.
            If MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                btnOk.Text = "Создать на основе выбранного"
            End If
        End Sub

        Private Sub ContentViewToolbar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContentViewToolbar.Resize
            ' Keeps the search control 5 px narrower than the toolbar.
            _searchControl.SetWidth(ContentViewToolbar.Width - 5)
        End Sub

        ''' <summary>
        ''' Rebuilds the preview pane for the grid selection: the list is cleared and shrunk to its
        ''' minimum height, then filled only when the state reports exactly one selected row and the
        ''' grid's first selected row is visible; otherwise it stays empty.
        ''' </summary>
        Sub ViewPreview()
            listBoxPreview.Items.Clear()
            listBoxPreview.Size = New Size(listBoxPreview.Size.Width, listBoxPreview.MinimumSize.Height)
            listBoxPreview.AutoSize = True
            Dim infos As ArrayList = MyState.SelectRows(False)


            If Not IsNothing(infos) AndAlso infos.Count = 1 _
                AndAlso Not IsNothing(ge.Grid.SelectedRows(0)) _
                AndAlso CType(ge.Grid.SelectedRows(0), Xceed.Grid.GridElement).Visible Then
                ' The row comes from the state's selection rather than from the grid, and its
                ' concrete dataset row type picks which fields are shown below.
                Dim row As DataRow = CType(MyState.SelectRows(False)(0), DataRow)
                ' Static locals in an instance method are created once per form instance, on the
                ' first preview, and reused for every later one.
                Static _title As Font = New Font("Tahoma", 16)
                Static small_title As Font = New Font("Tahoma", 11)
                Static small_title_italic As Font = New Font("Tahoma", 11, FontStyle.Italic)
                Static small_value As Font = New Font("Tahoma", 11)
                Static medium_title_italic As Font = New Font("Tahoma", 11, FontStyle.Italic)
                Static medium_value As Font = New Font("Tahoma", 11)
                Static legend_medium As Font = New Font("Tahoma", 11, FontStyle.Italic)
                Static value_medium As Font = New Font("Tahoma", 11)

                ' Typed rows are tested first; the plain DataRow branch at the end catches any
                ' other row and reads the Analytics result columns.
                If TypeOf row Is ContactDS.ContactRow Then
                    Dim contact As ContactDS.ContactRow = CType(row, ContactDS.ContactRow)
                    ' Persons show first, middle and last name joined by StringUtils.FullName;
                    ' every other contact type shows only lastname as the title.
                    Select Case contact.type_id
                        Case DBCommon.GetGuid(DBCommon.ContactType.Person)
                            listBoxPreview.Items.Add(New InfoPreviewItem(Common.StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), Color.Black, _title))
                        Case Else
                            listBoxPreview.Items.Add(New InfoPreviewItem(contact.lastname, Color.Black, _title))
                    End Select

                    Dim address As String = Common.StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, Common.StringUtils.AddressForm.SAddress)
                    If Not String.IsNullOrEmpty(address) Then
                        ' An InfoPreviewItem built without arguments is a single-space line in a
                        ' small font, used as a gap between blocks.
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(address, Color.Black, small_title))
                    End If

                    If Not String.IsNullOrEmpty(contact.director) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem("Руководитель", Color.Gray, small_title_italic))
                        listBoxPreview.Items.Add(New InfoPreviewItem(contact.director, Color.Black, small_value))
                    End If

                    addInnOgrnToPreviewList(contact.inn, contact.ogrn, legend_medium, value_medium)
                ElseIf TypeOf row Is DeptorDS.DeptorRow Then
                    Dim debtor As DeptorDS.DeptorRow = CType(row, DeptorDS.DeptorRow)

                    listBoxPreview.Items.Add(New InfoPreviewItem(debtor.name, Color.Black, _title))

                    If Not String.IsNullOrEmpty(debtor.a_address) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(debtor.a_address, Color.Black, small_title))
                    End If


                    ' The three name parts are joined with spaces, so all-empty parts give "  ";
                    ' trimming before the emptiness check keeps that case from adding an empty
                    ' "Руководитель" block.
                    Dim director As String = debtor.manager_lastname & " " & debtor.manager_firstname & " " & debtor.manager_middlename
                    If Not String.IsNullOrEmpty(director.Trim()) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem("Руководитель", Color.Gray, small_title_italic))
                        listBoxPreview.Items.Add(New InfoPreviewItem(director, Color.Black, small_value))
                    End If
                    addInnOgrnToPreviewList(debtor.inn, debtor.ogrn, legend_medium, value_medium)
                ElseIf TypeOf row Is ManagerDS.ManagerRow Then
                    Dim manager As ManagerDS.ManagerRow = CType(row, ManagerDS.ManagerRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(manager.lastname & " " & manager.firstname & " " & manager.middlename, Color.Black, _title))
                    If Not String.IsNullOrEmpty(manager.a_address) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(manager.a_address, Color.Black, small_title))
                    End If
                    ' Managers pass no OGRN, so the empty string sends addInnOgrnToPreviewList
                    ' into its INN-only branch; debtor-debt rows below do the same.
                    addInnOgrnToPreviewList(manager.inn, "", legend_medium, value_medium)
                ElseIf TypeOf row Is DeptorsDebtDS.DeptorsDebtRow Then
                    Dim debtordebt As DeptorsDebtDS.DeptorsDebtRow = CType(row, DeptorsDebtDS.DeptorsDebtRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(debtordebt.DebitorName, Color.Black, _title))
                    If Not String.IsNullOrEmpty(debtordebt.DebitorAddress) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(debtordebt.DebitorAddress, Color.Black, small_title))
                    End If
                    addInnOgrnToPreviewList(debtordebt.inn, "", legend_medium, value_medium)
                ElseIf TypeOf row Is AssemblyRepresentativeDS.AssemblyRepresentativeRow Then
                    Dim representative As AssemblyRepresentativeDS.AssemblyRepresentativeRow = CType(row, AssemblyRepresentativeDS.AssemblyRepresentativeRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(representative.name, Color.Black, _title))
                    If Not String.IsNullOrEmpty(representative.address) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(representative.address, Color.Black, small_title))
                    End If

                ElseIf TypeOf row Is BuildingDS.BuildingRow Then
                    Dim building As BuildingDS.BuildingRow = CType(row, BuildingDS.BuildingRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(building.name, Color.Black, _title))
                    If Not String.IsNullOrEmpty(building.address) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(building.address, Color.Black, small_title))
                    End If

                ElseIf TypeOf row Is AccountDS.AccountRow Then
                    Dim account As AccountDS.AccountRow = CType(row, AccountDS.AccountRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(account.account_name, Color.Black, _title))
                ElseIf TypeOf row Is DeptorAccountDS.DeptorAccountRow Then
                    Dim account As DeptorAccountDS.DeptorAccountRow = CType(row, DeptorAccountDS.DeptorAccountRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(account.account, Color.Black, _title))
                ElseIf TypeOf row Is AccountDS.AccountRow Then
                    Dim account As AccountDS.AccountRow = CType(row, AccountDS.AccountRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(account.account_name, Color.Black, _title))
                ElseIf TypeOf row Is AccountDS.AccountCategoryRow Then
                    Dim category As AccountDS.AccountCategoryRow = CType(row, AccountDS.AccountCategoryRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(category.category_name, Color.Black, _title))
                ElseIf TypeOf row Is CommitmentDS.CommitmentRow Then
                    Dim account As CommitmentDS.CommitmentRow = CType(row, CommitmentDS.CommitmentRow)
                    listBoxPreview.Items.Add(New InfoPreviewItem(account.commitment_name, Color.Black, _title))
                ElseIf TypeOf row Is DataRow Then
                    ' Any other row is read through the Analytics column names: the title, then
                    ' address, director and registration-date blocks when each is non-empty, and
                    ' finally INN and OGRN.
                    listBoxPreview.Items.Add(New InfoPreviewItem(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle)), Color.Black, _title))
                    If Not String.IsNullOrEmpty(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address))) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address)), Color.Black, small_title))
                    End If
                    If Not String.IsNullOrEmpty(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio))) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem("Руководитель", Color.Gray, small_title_italic))
                        listBoxPreview.Items.Add(New InfoPreviewItem(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio)), Color.Black, small_value))
                    End If
                    If Not String.IsNullOrEmpty(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg))) Then
                        listBoxPreview.Items.Add(New InfoPreviewItem)
                        listBoxPreview.Items.Add(New InfoPreviewItem("Дата регистрации", Color.Gray, medium_title_italic))
                        listBoxPreview.Items.Add(New InfoPreviewItem(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg)), Color.Black, medium_value))
                    End If
                    addInnOgrnToPreviewList(CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn)), CStr(row.Item(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn)), legend_medium, value_medium)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Adds a spacer, a gray legend line and a value line, choosing the legend by which of the
        ''' two numbers is non-empty: both give "ИНН / ОГРН" with "inn / ogrn", e.g. "7701" and
        ''' "1027" show "7701 / 1027"; only one gives its own legend; both empty add nothing.
        ''' </summary>
        Private Sub addInnOgrnToPreviewList(ByVal inn As String, ByVal ogrn As String, ByVal innOgrnLegendFont As Font, ByVal innOgrnFont As Font)
            If Not String.IsNullOrEmpty(inn) AndAlso Not String.IsNullOrEmpty(ogrn) Then
                listBoxPreview.Items.Add(New InfoPreviewItem)
                listBoxPreview.Items.Add(New InfoPreviewItem("ИНН / ОГРН", Color.Gray, innOgrnLegendFont))
                listBoxPreview.Items.Add(New InfoPreviewItem(inn & " / " & ogrn, Color.Black, innOgrnFont))
            ElseIf Not String.IsNullOrEmpty(inn) Then
                listBoxPreview.Items.Add(New InfoPreviewItem)
                listBoxPreview.Items.Add(New InfoPreviewItem("ИНН", Color.Gray, innOgrnLegendFont))
                listBoxPreview.Items.Add(New InfoPreviewItem(inn, Color.Black, innOgrnFont))
            ElseIf Not String.IsNullOrEmpty(ogrn) Then
                listBoxPreview.Items.Add(New InfoPreviewItem)
                listBoxPreview.Items.Add(New InfoPreviewItem("ОГРН", Color.Gray, innOgrnLegendFont))
                listBoxPreview.Items.Add(New InfoPreviewItem(ogrn, Color.Black, innOgrnFont))
            End If

        End Sub

        ''' <summary>
        ''' Добавление Item в ListBoxPreview
        ''' </summary>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Private Sub addItemToPreviewList(ByVal value As InfoPreviewItem)
            listBoxPreview.Items.Add(value)
        End Sub

        ''' <summary>
        ''' Holds the OK-button captions and the helpers that give the help label and the button
        ''' their empty-search look; NewCounterpartyText must equal the caption set by
        ''' ShowEmpty(Button), because btnOk_Click compares the button text with it to send
        ''' "Create".
        ''' </summary>
        Private Class EmptyHelper
            Public Const NewCounterpartyText As String = "Создать новый"
            Public Const BasedOnSelectedText As String = "Создать на основе выбранного"

            Public Shared Sub ShowEmpty(ByVal labelEmpty As Label)
                ' Prompt asking the user to search, shown in gray.
                labelEmpty.Text = "Произведите поиск для заполнения данных"
                labelEmpty.ForeColor = Color.Gray
            End Sub

            Public Shared Sub ShowEmpty(ByVal btn As Button)
                btn.Text = "Создать новый"
            End Sub
        End Class

        ''' <summary>
        ''' One line of the owner-drawn preview list; listBoxPreview_DrawItem and MeasureItem read
        ''' _item, _color and _font from the list items through late binding, so these public fields
        ''' are what drawing relies on.
        ''' </summary>
        Public Class InfoPreviewItem
            ''' <summary>
            ''' Заголовок
            ''' </summary>
            ''' <remarks></remarks>
            Public _item As String
            ''' <summary>
            ''' Цвет текста
            ''' </summary>
            ''' <remarks></remarks>
            Public _color As Color = New Color
            ''' <summary>
            ''' шрифт
            ''' </summary>
            ''' <remarks></remarks>
            Public _font As Font

            Public Sub New()
                ' Passing "7" lets VB convert the string to the size 7, giving a short gap line
                ' holding a single space.
                _font = New Font("Tahoma", "7")
                _color = Color.Black
                _item = " "
            End Sub

            Public Sub New(ByVal value As String, ByVal color As Color, ByVal font As Font)
                _item = value
                _color = color
                _font = font
            End Sub
        End Class

        Private Sub searchControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ContentViewToolbar.Paint
            ' The first toolbar paint moves focus into the search box once, if it is not already
            ' selected.
            If IsSelectItemAtEnter AndAlso Not _searchControl.Selected Then
                _searchControl.Select()
                IsSelectItemAtEnter = False
            End If
        End Sub

        'Удаление последнего фильтра
        Private Sub btnDelete_Click()
            ' Sends the controller's "Delete" command; raised by the search control's
            ' SelectItemEvent.
            Controller.DoCommand("Delete")
        End Sub

        'Поиск по контролу и гриду
        Private _oldtext As String = String.Empty
        ''' <summary>
        ''' A Boolean True sender (from the OK button or the search icon) always sends "SearchText"
        ''' and rebuilds the preview. Otherwise a search runs only when the text differs from the
        ''' last searched text and either no watermark is shown or the grid is empty outside
        ''' NewCounterparty mode.
        ''' </summary>
        Private Sub SearchText(ByVal sender As Object, ByVal e As System.EventArgs)
            'код иницируюий поиск если форма открылась и отобразился текстовый курсор,
            'то есть сама форма всегда инициирует поиск по первой букве 
            '(события TextChanged отрабатывается всегда при открытии формы(в случае, когда пустой контрол, даже при IsWatermark), что хорошо)
            If MyState.TypeOfLookup = TypeLookup.NewCounterparty AndAlso String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) Then
                ' An empty box in NewCounterparty mode resets the OK caption to "Создать новый",
                ' so OK then creates a new record.
                EmptyHelper.ShowEmpty(btnOk)
            End If

            ' The forced path neither checks nor updates _oldtext, so the same text can be
            ' searched again from the button or the icon.
            If TypeOf sender Is Boolean AndAlso CType(sender, Boolean) Then
                Controller.DoCommand("SearchText")
                ViewPreview()
                Return
            End If

            'Поиск идет только в том случае, если в контроле отсутствует подсказка
            If _oldtext <> _searchControl.VirtualTextBox.Text AndAlso (Not _searchControl.IsWatermark OrElse (ge.Grid.DataRows.Count = 0 AndAlso MyState.TypeOfLookup <> TypeLookup.NewCounterparty)) Then
                ' While any grid row is visible the "not found" label is hidden before the new
                ' search starts.
                If ge.Grid.DataRows.Cast(Of Xceed.Grid.Row)().Any(Function(row As Xceed.Grid.Row) row.Visible) Then
                    NotShowNullResultSearch()
                End If
                ' Remembering the text before searching means a later TextChanged carrying the
                ' same text does not search again.
                _oldtext = _searchControl.VirtualTextBox.Text
                Controller.DoCommand("SearchText")
                ViewPreview()
            End If
        End Sub

        Private Sub SearchText()
            Controller.DoCommand("SearchText")
        End Sub

        'Нажатие кнопки ок или Создать
        Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
            ' While the search box has focus the button acts as a search trigger; in
            ' NewCounterparty mode an empty or watermark-only box first shows the empty prompt
            ' through ShowNullResultSearch, then a forced search runs.
            If _searchControl.Focused Then
                If String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) OrElse _searchControl.IsWatermark Then
                    If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty Then
                        ShowNullResultSearch()
                    End If
                End If
                SearchText(True, Nothing)
            Else
                ' Otherwise the caption decides: "Создать новый" sends "Create", and any other
                ' caption, including "Создать на основе выбранного", sends "BEnter".
                If btnOk.Text = EmptyHelper.NewCounterpartyText Then
                    Controller.DoCommand("Create")
                Else
                    Controller.DoCommand("BEnter")
                End If
            End If
        End Sub

        Private Sub pictureBoxSearchIcon_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureBoxSearchIcon.MouseDown
            ' Shows the pressed icon; mouse-up restores the hover icon and forces a search.
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_on.png")
        End Sub
        Private Sub LabelSearch_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureBoxSearchIcon.MouseUp
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_hover.png")
            SearchText(True, Nothing)
        End Sub

        Private Sub FormLookup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' Escape closes the form; Insert with neither Shift nor Control sends "Create" and
            ' marks the key as handled.
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
            If e.KeyCode = Keys.Insert AndAlso Not e.Shift AndAlso Not e.Control Then
                Controller.DoCommand("Create")
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' May be called off the UI thread: the update is marshalled through Invoke, skipped under
        ''' testing or before the window handle exists, and an ObjectDisposedException from a form
        ''' disposed in between is swallowed.
        ''' </summary>
        Public Sub ShowConnect()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If
            If Not Me.IsHandleCreated Then
                Exit Sub
            End If
            Try
                Me.Invoke(New MethodInvoker(AddressOf ShowConnectTread))
            Catch ex As ObjectDisposedException
            End Try
        End Sub

        Private Sub ShowConnectTread()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If
            ' Green means Analytics search is on; when it is off the yellow indicator is drawn
            ' through ShowDisconnect, whose Invoke then runs directly on the current UI thread.
            If MyState.SearchInAnalytics Then
                ' _connectState records what is drawn, so repeated calls do not allocate and paint
                ' a new Bitmap each time.
                If _connectState = ConnectState.connect Then
                    Exit Sub
                End If
                If FormIsClosing OrElse MyState.Settings.IsUnderTesting Then
                    Exit Sub
                End If
                ' A new bitmap the size of the indicator is filled with a circle covering its
                ' whole client area.
                pictureBoxIndicator.Image = New Drawing.Bitmap(pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                Using graphic As Graphics = Drawing.Graphics.FromImage(pictureBoxIndicator.Image)
                    graphic.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    Using brush As New SolidBrush(Color.LimeGreen)
                        graphic.FillEllipse(brush, 0, 0, pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                    End Using
                End Using
                _connectState = ConnectState.connect
            Else
                ShowDisconnect()
            End If
        End Sub

        ''' <summary>
        ''' Tracks what the indicator shows; it starts as undefined so the first ShowConnect or
        ''' ShowDisconnect always draws, and pictureBoxIndicator_MouseHover picks its tooltip from
        ''' it, showing none while undefined.
        ''' </summary>
        Public Enum ConnectState
            undefined
            connect
            disconnect
            search
        End Enum
        Private _connectState As ConnectState = ConnectState.undefined

        ''' <summary>
        ''' Same marshalling rules as ShowConnect, except that an ObjectDisposedException is logged
        ''' at debug level.
        ''' </summary>
        Public Sub ShowDisconnect()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If
            If Not Me.IsHandleCreated Then
                Exit Sub
            End If
            Try
                Me.Invoke(New MethodInvoker(AddressOf ShowDisconnectTread))
            Catch ex As ObjectDisposedException
                _logger.Debug(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Set in FormClosing so that indicator redraws arriving while the lookup API stops are
        ''' skipped.
        ''' </summary>
        Private FormIsClosing As Boolean = False
        Private Sub ShowDisconnectTread()
            If FormIsClosing OrElse MyState.Settings.IsUnderTesting Then
                Return
            End If
            If _connectState = ConnectState.disconnect Then
                Exit Sub
            End If
            pictureBoxIndicator.Image = New Drawing.Bitmap(pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
            Using graphic As Graphics = Drawing.Graphics.FromImage(pictureBoxIndicator.Image)
                graphic.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                Using brush As New SolidBrush(Color.Yellow)
                    graphic.FillEllipse(brush, 0, 0, pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                End Using
            End Using
            _connectState = ConnectState.disconnect
        End Sub

        ''' <summary>
        ''' Swaps in the animated loading image once until another state replaces it; unlike
        ''' ShowConnect it does not marshal through Invoke, and any exception is only logged.
        ''' </summary>
        Public Sub ShowSearching()
            Try
                If MyState.Settings.IsUnderTesting Then
                    Exit Sub
                End If
                If _connectState <> ConnectState.search Then
                    pictureBoxIndicator.Image = IconList.GetImage("LoadBarMini.gif")
                    _connectState = ConnectState.search
                End If
            Catch ex As Exception
                _logger.Debug(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the UI thread via Invoke: in NewCounterparty mode with an empty box the help
        ''' label shows the search prompt; otherwise it shows "Не найдено" in gray and, in
        ''' NewCounterparty mode, resets the OK caption so OK creates a new record.
        ''' </summary>
        Public Sub ShowNullResultSearch()
            Try
                If MyState.Settings.IsUnderTesting Then
                    Exit Sub
                End If
                Me.Invoke(New MethodInvoker(Sub()
                                                If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty AndAlso String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) Then
                                                    EmptyHelper.ShowEmpty(labelHelp)
                                                    labelHelp.Visible = True
                                                Else
                                                    labelHelp.Text = "Не найдено"
                                                    labelHelp.ForeColor = Color.Gray
                                                    labelHelp.Visible = True
                                                    If MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                                                        EmptyHelper.ShowEmpty(btnOk)
                                                    End If
                                                End If
                                            End Sub))
            Catch ex As ObjectDisposedException
                _logger.Debug(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Hides the help label; SearchText calls it while the grid has visible rows.
        ''' </summary>
        Public Sub NotShowNullResultSearch()
            labelHelp.Visible = False
        End Sub


        ''' <summary>
        ''' Owner-draws each preview line in its own color and font, wrapped into the item bounds;
        ''' the background is painted only when the list allows selection, while the focus rectangle
        ''' is always drawn.
        ''' </summary>
        Private Sub listBoxPreview_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles listBoxPreview.DrawItem
            If e.Index >= 0 Then
                If listBoxPreview.SelectionMode <> SelectionMode.None Then
                    e.DrawBackground()
                End If
                e.DrawFocusRectangle()
                Using bg As New Drawing.SolidBrush(CType(listBoxPreview.Items(e.Index)._color, Color))
                    e.Graphics.DrawString(CType(listBoxPreview.Items(e.Index)._item, String), CType(listBoxPreview.Items(e.Index)._font, Font), bg, e.Bounds)
                End Using
                ' After MeasureItem has measured a list holding exactly one item, the next draw
                ' grows the list by one pixel, once.
                If _firstItemListBox Then
                    listBoxPreview.Height += 1
                    _firstItemListBox = False
                End If
            End If
        End Sub
        Private _firstItemListBox As Boolean

        ''' <summary>
        ''' Each line is as tall as its text wrapped to the list's width in its own font; CInt
        ''' rounds to the nearest integer, so a measured 18.6 gives 19.
        ''' </summary>
        Private Sub listBoxPreview_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles listBoxPreview.MeasureItem
            If e.Index >= 0 Then
                e.ItemHeight = CInt(e.Graphics.MeasureString(CType(listBoxPreview.Items(e.Index)._item, String), CType(listBoxPreview.Items(e.Index)._font, Font), listBoxPreview.Width).Height)
                If e.Index = 0 AndAlso listBoxPreview.Items.Count = 1 Then
                    _firstItemListBox = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Form resizes reapply the width rule from Customizeform: menu width plus the search
        ''' icon's X position.
        ''' </summary>
        Private Sub ToolStrip_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            _searchControl.SetWidth(_searchControl.Width + _searchControl.menu.Bounds.Width + (pictureBoxSearchIcon.Location.X - _searchControl.Width))
        End Sub

        ''' <summary>
        ''' Stops a running search and detaches the selection, menu and panel handlers added in
        ''' Load, then marks the form as closing before "StopWorkLookupAPI", so indicator updates
        ''' raised from then on are skipped; IsClosed lets outside code see that the form is
        ''' closing.
        ''' </summary>
        Private Sub Formlookup_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
            IsClosed = True
            Controller.DoCommand("StopSearch")
            RemoveHandler _searchControl.SelectItemEvent, AddressOf btnDelete_Click
            RemoveHandler ge.Grid.SelectedRowsChanged, AddressOf SelectedRowsChange
            RemoveHandler splitContainer.Panel2.Click, AddressOf splitContainer_Panel2_Click

            FormIsClosing = True
            Controller.DoCommand("StopWorkLookupAPI")
        End Sub

        'Выравнивание кнопки создать

        Private Sub btnOk_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Resize
            ' Places the create link just left of the OK button, separated by the button's left
            ' margin, keeping its vertical position: with the button at X=400, a link 80 px wide
            ' and a 3 px margin the link goes to X=317.
            lnkCreate.Location = New System.Drawing.Point(btnOk.Location.X - lnkCreate.Size.Width - btnOk.Margin.Left, lnkCreate.Location.Y)
        End Sub

        Private Sub labelHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles labelHelp.Click
            ' Clicks on the help label, the preview and the panels below clear the search
            ' control's selected state.
            _searchControl.Selected = False
        End Sub

        Private Sub listBoxPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listBoxPreview.Click
            _searchControl.Selected = False
        End Sub

        Private Sub lnkCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCreate.Click
            Controller.DoCommand("Create")
        End Sub


        Private Sub splitContainer_Panel2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            _searchControl.Selected = False
        End Sub

        Private Sub pnl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnl.Click
            _searchControl.Selected = False
        End Sub

        Private Sub searchControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles basementPanelSearch.Click
            _searchControl.Selected = False
        End Sub

        'Нужный в UserTest
        Public Function GetTextInGrid() As IEnumerable(Of String)
            ' Returns, for each grid data row in order, the value of the current filter's first
            ' column, or an empty string for hidden rows, so the list always has one entry per
            ' data row.
            Return ge.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Select(Function(row As Xceed.Grid.DataRow)
                                                                             Dim strrow As String
                                                                             If CType(row, Xceed.Grid.GridElement).Visible Then
                                                                                 strrow = CType(row, Xceed.Grid.CellRow).Cells(MyState.FilterCurrent.Columns(0).FieldName).Value.ToString
                                                                             Else
                                                                                 strrow = String.Empty
                                                                             End If
                                                                             Return strrow
                                                                         End Function).ToList
        End Function
#End Region


        ''' <summary>
        ''' The global Analytics setting is written only while the checkbox is enabled, so a value
        ''' forced by setfilter while disabled is not saved; the controller always gets the current
        ''' value, and "Refresh" follows only when the sender is the Boolean True.
        ''' </summary>
        Private Sub checkBoxAnalyticsEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBoxAnalyticsEnable.CheckedChanged
            If checkBoxAnalyticsEnable.Enabled Then
                Common.Settings.Instance.ASearchInLookupOnAnalytics = checkBoxAnalyticsEnable.Checked
            End If
            MyController.EnableAnalyticsSearch(checkBoxAnalyticsEnable.Checked)
            If TypeOf sender Is Boolean AndAlso CType(sender, Boolean) Then
                _controller.DoCommand("Refresh")
            End If
        End Sub

        Private Sub HideFilters(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Clicks coming from a ListBox, such as the filter drop-down or the preview, leave the
            ' drop-down open; clicks on any other control close it.
            If Not TypeOf sender Is ListBox Then
                listBoxFilters.Visible = False
            End If
        End Sub

        Private Sub checkBoxAnalyticsEnable_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBoxAnalyticsEnable.EnabledChanged
            ' The parenthesis labels around the indicator follow the checkbox's enabled state.
            labelLeftParenthesisIndicator.Enabled = checkBoxAnalyticsEnable.Enabled
            labelRightParenthesisIndicator.Enabled = checkBoxAnalyticsEnable.Enabled
        End Sub

        Private Sub pictureBoxIndicator_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureBoxIndicator.MouseHover
            ' The tooltip text follows the indicator's current state; nothing is shown while it is
            ' undefined.
            Select Case _connectState
                Case ConnectState.connect
                    toolTip1.Show("Поиск с учётом картотеки Аналитикс", pictureBoxIndicator)
                Case ConnectState.disconnect
                    toolTip1.Show("Поиск по локальной базе", pictureBoxIndicator)
                Case ConnectState.search
                    toolTip1.Show("Ищем в Аналитиксе...", pictureBoxIndicator)
            End Select
        End Sub

        Public Overrides Sub SelectFirst()
            ' Selecting the first result is left to the controller.
            MyController.SelectFirst()
        End Sub

    End Class
End Namespace
