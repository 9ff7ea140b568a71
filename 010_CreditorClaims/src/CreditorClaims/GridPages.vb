' Lookup pages that the lookup base shows for creditors, representatives, assembly members,
' construction objects, account categories and bank accounts. Each page sets its title and grid
' columns in its constructor and loads its rows in LoadData. Most LoadData methods first call
' CheckGARTAROState, so the manager, procedure, debtor and manager's procedure of the main window
' are copied into the page before the data layer is queried. Pages that set IsCreateNewObject
' either supply a form for a new record or, for two creditor pages, build a contact from a company
' found in the analytics service. That contact is saved and logged first, and deleted again if the
' user cancels its dialog.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Data.CS.Debtor.Forms
Imports SortDirection = Xceed.Grid.SortDirection


Namespace CreditorClaims

    ''' <summary>
    ''' Lists the creditors of the debtor chosen in the main window; the page is marked as able to
    ''' create new objects.
    ''' </summary>
    Public Class DebtorCreditorsGrid
        Inherits GridPageBase

        Public Sub New()
            IsCreateNewObject = True
            Title = "Кредиторы"
            ' Only the name column has a heading and an ascending sort. The other columns carry
            ' the address parts, INN, OGRN and name parts of a contact row under empty captions,
            ' the same fields CreateDialogNewObjectOfAnalytics fills.
            Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("post_index", String.Empty, 100, True, False),
                                        New ColumnInfo("region1", String.Empty, 100, True, False),
                                        New ColumnInfo("city", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address", String.Empty, 100, True, False),
                                        New ColumnInfo("inn", String.Empty, 100, True, False),
                                        New ColumnInfo("ogrn", String.Empty, 100, True, False),
                                        New ColumnInfo("post_index2", String.Empty, 100, True, False),
                                        New ColumnInfo("region2", String.Empty, 100, True, False),
                                        New ColumnInfo("city2", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address2", String.Empty, 100, True, False),
                                        New ColumnInfo("lastname", String.Empty, 100, True, False),
                                        New ColumnInfo("firstname", String.Empty, 100, True, False),
                                        New ColumnInfo("middlename", String.Empty, 100, True, False)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            ' DeptorID is read from the main window here. If the view's state is not a
            ' GartaroState, CheckGARTAROState returns early and the query uses whatever DeptorID
            ' the page held before.
            CheckGARTAROState()
            Dim ds As New ContactDS
            ' The call fills the dataset it is given; only its Contact table goes to the grid.
            ContactBO.GetCreditorsByDeptorID(ds, DeptorID)
            Return ds.Contact
        End Function
    End Class

    ''' <summary>
    ''' Lists the creditors of the manager's procedure chosen, rather than those of the debtor
    ''' alone.
    ''' </summary>
    Public Class CreditorListGrid
        Inherits GridPageBase

        Public Sub New()
            Title = "Кредиторы"
            Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("post_index", String.Empty, 100, True, False),
                                        New ColumnInfo("region1", String.Empty, 100, True, False),
                                        New ColumnInfo("city", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address", String.Empty, 100, True, False),
                                        New ColumnInfo("inn", String.Empty, 100, True, False),
                                        New ColumnInfo("ogrn", String.Empty, 100, True, False),
                                        New ColumnInfo("post_index2", String.Empty, 100, True, False),
                                        New ColumnInfo("region2", String.Empty, 100, True, False),
                                        New ColumnInfo("city2", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address2", String.Empty, 100, True, False),
                                        New ColumnInfo("lastname", String.Empty, 100, True, False),
                                        New ColumnInfo("firstname", String.Empty, 100, True, False),
                                        New ColumnInfo("middlename", String.Empty, 100, True, False)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            ' When no procedure is chosen, GartaroState.ManProcId is Guid.Empty, and that value is
            ' what is passed here.
            Dim ds As ContactDS = CreditorBO.GetListByDeptorEx(ManProcId, True, Date.MinValue)
            ' The whole dataset goes through FillContactFullName before its Contact table is
            ' returned, because the grid's first and sorted column reads ContactFullName.
            ContactBO.FillContactFullName(ds)
            Return ds.Contact
        End Function
    End Class

    ''' <summary>
    ''' Creditors found by ContactBO.GetByFilter for the procedure and debtor chosen; this page can
    ''' also make a creditor from an analytics company.
    ''' </summary>
    Public Class FilteredCreditorsGrid
        Inherits GridPageBase

        Public Sub New()
            Title = "Кредиторы"
            Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("post_index", String.Empty, 100, True, False),
                                        New ColumnInfo("region1", String.Empty, 100, True, False),
                                        New ColumnInfo("city", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address", String.Empty, 100, True, False),
                                        New ColumnInfo("inn", String.Empty, 100, True, False),
                                        New ColumnInfo("ogrn", String.Empty, 100, True, False),
                                        New ColumnInfo("post_index2", String.Empty, 100, True, False),
                                        New ColumnInfo("region2", String.Empty, 100, True, False),
                                        New ColumnInfo("city2", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address2", String.Empty, 100, True, False),
                                        New ColumnInfo("lastname", String.Empty, 100, True, False),
                                        New ColumnInfo("firstname", String.Empty, 100, True, False),
                                        New ColumnInfo("middlename", String.Empty, 100, True, False)}

        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Dim ds As New ContactDS
            ' Both ProcedureID and DeptorID come from the CheckGARTAROState call just above.
            ContactBO.GetByFilter(ds, ProcedureID, DeptorID, String.Empty, New ArrayList, True)
            Return ds.Contact
        End Function

        ''' <summary>
        ''' Builds a new creditor contact from the company's full analytics record, saves it and
        ''' logs it. If the dialog is shown and not confirmed, it deletes the contact again and
        ''' returns Nothing. Otherwise it returns the saved row.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal contact As ContactLite, ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow

            ' GetContactJuridical gives Nothing for a missing contact or an empty id, and the
            ' method then returns Nothing without touching the database.
            Dim m_Contact As ContactFull = GetContactJuridical(contact)
            If Not IsNothing(m_Contact) Then
                Dim isAllow As Boolean = False
                Dim analiticContactDS As New ContactDS
                Dim m_ContactRow As ContactDS.ContactRow = ContactBO.NewContactRow(analiticContactDS)
                m_ContactRow.email = m_Contact.email
                m_ContactRow.fax = m_Contact.fax
                m_ContactRow.fulladdress = m_Contact.address
                m_ContactRow.inn = m_Contact.inn
                m_ContactRow.director = m_Contact.fio
                ' A KPP shorter than seven characters is dropped. For example, "12345" (5
                ' characters) becomes String.Empty, while a nine-character KPP is copied
                ' unchanged; an empty KPP takes the Else branch.
                If Not String.IsNullOrEmpty(m_Contact.kpp) AndAlso m_Contact.kpp.Length < 7 Then
                    m_ContactRow.kpp = String.Empty
                Else
                    m_ContactRow.kpp = m_Contact.kpp
                End If
                m_ContactRow.ogrn = m_Contact.ogrn
                m_ContactRow.phone = m_Contact.phone
                Dim lastName As String
                ' The short title is preferred as the name and the full title is the fallback;
                ' both lastname and ContactFullName get the same value.
                If String.IsNullOrEmpty(m_Contact.stitle) Then
                    lastName = m_Contact.title
                Else
                    lastName = m_Contact.stitle
                End If
                m_ContactRow.lastname = lastName
                m_ContactRow.ContactFullName = lastName
                ' A company with no name forces showForms, so the user can fill the name in the
                ' dialog. This only has an effect when forcedShowForms is also True.
                If String.IsNullOrEmpty(m_ContactRow.lastname) Then
                    showForms = True
                End If
                ' VB passes these row properties ByRef by copying them in and writing them back
                ' after the call. When an address is empty, SplitAddress returns early and the
                ' row's fields keep the values NewContactRow gave them.
                SplitContactAddresses(m_Contact, _
                             m_ContactRow.post_index, _
                             m_ContactRow.region1, _
                             m_ContactRow.city, _
                             m_ContactRow.a_address, _
                             m_ContactRow.post_index2, _
                             m_ContactRow.region2, _
                             m_ContactRow.city2, _
                             m_ContactRow.a_address2)
                m_ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Creditor)
                analiticContactDS.Contact.AddContactRow(m_ContactRow)
                ' The contact is written to the database before any dialog opens, because the
                ' dialog is opened on its contact_id; a cancelled dialog must therefore delete it.
                ContactBO.Create(analiticContactDS, Nothing)
                ' This log line takes the manager's procedure from the main controller's state as
                ' it is now. The dialog and the deletion log use the page's ManProcId from its
                ' last CheckGARTAROState.
                ContactLogger.LogContact(analiticContactDS, "Создана запись ", CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId)
                If showForms Then
                    isAllow = showForms
                End If

                ' AndAlso short-circuits, so the dialog is only built and shown when both flags
                ' are True. Any result other than OK deletes the new contact, logs it with empty
                ' text and returns Nothing. With no dialog shown, the saved row is returned
                ' directly.
                If forcedShowForms AndAlso isAllow AndAlso New CreditorContactDialog(True, m_ContactRow.contact_id, ManProcId, False, False).ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                    ContactBO.Delete(m_ContactRow.contact_id)
                    ContactLogger.LogContact(analiticContactDS, "", ManProcId)
                    Return Nothing
                Else
                    Return m_ContactRow
                End If

            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Creditors offered for representatives, chosen by the three values the constructor keeps.
    ''' </summary>
    Public Class RepresentativeCreditorsGrid
        Inherits GridPageBase
        ''' <summary>
        ''' The accord flag and creditor type go unchanged into GetCreditorsForRepresentatives.
        ''' </summary>
        Private _isAccord As Boolean
        Private _creditorType As Byte
        ''' <summary>
        ''' This type becomes the type_id of every contact this page creates from the analytics
        ''' service.
        ''' </summary>
        Private _contactType As DBCommon.ContactType

        Public Sub New(ByVal isAccord As Boolean, ByVal creditorType As Byte, ByVal type As DBCommon.ContactType)
            _isAccord = isAccord
            _creditorType = creditorType
            Title = "Кредиторы"
            _contactType = type
            Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("post_index", String.Empty, 100, True, False),
                                        New ColumnInfo("region1", String.Empty, 100, True, False),
                                        New ColumnInfo("city", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address", String.Empty, 100, True, False),
                                        New ColumnInfo("inn", String.Empty, 100, True, False),
                                        New ColumnInfo("ogrn", String.Empty, 100, True, False),
                                        New ColumnInfo("post_index2", String.Empty, 100, True, False),
                                        New ColumnInfo("region2", String.Empty, 100, True, False),
                                        New ColumnInfo("city2", String.Empty, 100, True, False),
                                        New ColumnInfo("a_address2", String.Empty, 100, True, False),
                                        New ColumnInfo("lastname", String.Empty, 100, True, False),
                                        New ColumnInfo("firstname", String.Empty, 100, True, False),
                                        New ColumnInfo("middlename", String.Empty, 100, True, False)}
        End Sub

        ''' <summary>
        ''' Uses ManProcId, so the list follows the manager's procedure chosen when LoadData runs.
        ''' </summary>
        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Return AssemblyRepresentativeBO.GetCreditorsForRepresentatives(_isAccord, ManProcId, _creditorType).Contact
        End Function

        ''' <summary>
        ''' Follows the same steps as FilteredCreditorsGrid's version, except that type_id comes
        ''' from the constructor and the check for a missing name depends on that type.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal contact As ContactLite, ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow

            Dim m_Contact As ContactFull = GetContactJuridical(contact)
            If Not IsNothing(m_Contact) Then
                Dim isAllow As Boolean = False
                Dim analiticContactDS As New ContactDS
                Dim m_ContactRow As ContactDS.ContactRow = ContactBO.NewContactRow(analiticContactDS)
                m_ContactRow.email = m_Contact.email
                m_ContactRow.fax = m_Contact.fax
                m_ContactRow.fulladdress = m_Contact.address
                m_ContactRow.inn = m_Contact.inn
                m_ContactRow.director = m_Contact.fio
                If Not String.IsNullOrEmpty(m_Contact.kpp) AndAlso m_Contact.kpp.Length < 7 Then
                    m_ContactRow.kpp = String.Empty
                Else
                    m_ContactRow.kpp = m_Contact.kpp
                End If
                m_ContactRow.ogrn = m_Contact.ogrn
                m_ContactRow.phone = m_Contact.phone
                SplitContactAddresses(m_Contact, _
                             m_ContactRow.post_index, _
                             m_ContactRow.region1, _
                             m_ContactRow.city, _
                             m_ContactRow.a_address, _
                             m_ContactRow.post_index2, _
                             m_ContactRow.region2, _
                             m_ContactRow.city2, _
                             m_ContactRow.a_address2)
                m_ContactRow.type_id = DBCommon.GetGuid(Me._contactType)
                Dim lastName As String
                If String.IsNullOrEmpty(m_Contact.stitle) Then
                    lastName = m_Contact.title
                Else
                    lastName = m_Contact.stitle
                End If
                m_ContactRow.lastname = lastName
                m_ContactRow.ContactFullName = lastName
                ' For the Heading, Belief and ResponsibleSynergy types, the dialog is forced
                ' unless both the last and the first name are present. The first name is not
                ' filled from the company record here. All other types need only a last name.
                If m_ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Heading) OrElse m_ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Belief) OrElse m_ContactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.ResponsibleSynergy) Then
                    If String.IsNullOrEmpty(m_ContactRow.lastname) OrElse String.IsNullOrEmpty(m_ContactRow.firstname) Then
                        showForms = True
                    End If
                Else
                    If String.IsNullOrEmpty(m_ContactRow.lastname) Then
                        showForms = True
                    End If
                End If
                analiticContactDS.Contact.AddContactRow(m_ContactRow)
                ContactBO.Create(analiticContactDS, Nothing)
                ContactLogger.LogContact(analiticContactDS, "Создана запись ", CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId)

                If showForms Then
                    isAllow = showForms
                End If

                ' A dialog not confirmed with OK deletes the contact created above and returns
                ' Nothing; otherwise the saved row is returned.
                If forcedShowForms AndAlso isAllow AndAlso New CreditorContactDialog(True, m_ContactRow.contact_id, ManProcId, False, False).ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                    ContactBO.Delete(m_ContactRow.contact_id)
                    ContactLogger.LogContact(analiticContactDS, "", ManProcId)
                    Return Nothing
                Else
                    Return m_ContactRow
                End If

            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Representatives registered for the manager's procedure chosen.
    ''' </summary>
    Public Class ProcedureRepresentativesGrid
        Inherits GridPageBase

        Public Sub New()
            Title = "Представители по процедуре"
            Columns = New ColumnInfo() {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("address", String.Empty, 100, True, False)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Return AssemblyRepresentativeBO.GetForProcedure(ManProcId).AssemblyRepresentative
        End Function
    End Class

    ''' <summary>
    ''' Members of the current assembly of the manager's procedure chosen.
    ''' </summary>
    Public Class CurrentAssemblyMembersGrid
        Inherits GridPageBase

        Public Sub New()
            Title = "Участники текущего собрания"
            Columns = New ColumnInfo() {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("address", String.Empty, 100, True, False)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Dim [assembly] As AssemblyDS.AssemblyRow = AssemblyBO.GetCurrentAssemblyWithoutType(ManProcId)
            ' With no current assembly, the page returns Nothing instead of an empty table.
            If [assembly] Is Nothing Then
                Return Nothing
            End If
            ' The adapter is opened on the assembly found. Its Участники dataset supplies the
            ' AssemblyRepresentative table shown.
            Dim adapter As New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter([assembly].assembly_id)
            Return adapter.Участники.AssemblyRepresentative
        End Function
    End Class

    ''' <summary>
    ''' Construction objects of the manager's procedure chosen; a new one is made through
    ''' ConstructionObjectForm.
    ''' </summary>
    Public Class ConstructionObjectsGrid
        Inherits GridPageBase

        Public Sub New()
            IsCreateNewObject = True
            Title = "Объекты строительства"
            Columns = New ColumnInfo() {New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("post_index", String.Empty, 100, True, False),
                                        New ColumnInfo("province", String.Empty, 100, True, False),
                                        New ColumnInfo("city", String.Empty, 100, True, False),
                                        New ColumnInfo("address", String.Empty, 100, True, False)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Dim ds As BuildingDS = BuildingBO.GetByManProc(ManProcId)
            Return ds.Building
        End Function

        Public Overrides Function CreateDialogNewObject() As Form
            ' Passes the page's ManProcId, as last taken by CheckGARTAROState in LoadData,
            ' together with Guid.Empty.
            Return New ConstructionObjectForm(ManProcId, Guid.Empty)
        End Function
    End Class

    ''' <summary>
    ''' Account categories of one type. This is the only page here that does not call
    ''' CheckGARTAROState, so its rows do not depend on the procedure chosen.
    ''' </summary>
    Public Class AccountCategoryGrid
        Inherits GridPageBase

        ''' <summary>
        ''' Selects the categories that LoadData reads and is handed on to NewKindDialog for a new
        ''' category.
        ''' </summary>
        Private _type As String

        Public Sub New(ByVal caption As String, ByVal type As String)
            Me.IsCreateNewObject = True
            _type = type
            Me.Title = caption
            Me.Columns = New ColumnInfo() {New ColumnInfo("category_name", "Наименование", 100, True, True, GridColumnTypes.Text, SortDirection.Ascending)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            Return AccountCategoryBO.GetByType(_type).AccountCategory
        End Function

        Public Overrides Function CreateDialogNewObject() As Form
            Return New NewKindDialog(_type, False)
        End Function
    End Class

    ''' <summary>
    ''' Bank accounts of the debtor chosen, with the bank, the account number and whether the
    ''' account is the main one.
    ''' </summary>
    Public Class BankAccountsGrid
        Inherits GridPageBase

        Public Sub New()
            Me.IsCreateNewObject = True
            Me.Title = "Банковские счета"
            Me.Columns = New ColumnInfo() {New ColumnInfo("bank_fullname", "Банк", 350, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                                        New ColumnInfo("account", "Расчетный счет", 230, True, True, GridColumnTypes.Text),
                                        New ColumnInfo("is_active", "Основной", 50, True, True, GridColumnTypes.CheckBox)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            Return DeptorAccountBO.GetByDeptorId(DeptorID).DeptorAccount
        End Function

        Public Overrides Function CreateDialogNewObject() As Form
            ' Unlike LoadData, this method reads the debtor and manager's procedure fresh from the
            ' main controller's state rather than from the page's fields.
            Dim DA = New DebtorAccountBridge
            Dim debId = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.DebtorID
            Dim procId = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId
            Dim accounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(debId)
            ' The form also gets the licence id and GartaroState.MaxSupportDate. That date holds
            ' LicenseInfo.EmptyDate until RefreshLicenseData has run.
            Return New FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, DA, accounts, procId, debId, True)
        End Function
    End Class

End Namespace
