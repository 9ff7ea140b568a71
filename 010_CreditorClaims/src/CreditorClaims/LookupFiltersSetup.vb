' Builds, once, the shared grid pages that the lookups pick from by giving each slot of LFilters
' and LSuiteFilters a new page object, then assembles the suites from those same objects. Init
' must run before any lookup reads these slots. The page classes below each supply a title,
' columns and a LoadData that returns the rows to show. The contact kinds, the creditors and the
' debtors appear both on their own and inside the suites as the very same instances, not as
' copies.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports SortDirection = Xceed.Grid.SortDirection

Namespace CreditorClaims

    ''' <summary>
    ''' The shared pages of the lookups (015's LFilters and LSuiteFilters), made once at the start
    ''' from the pages of the program that the lookups' callers name.
    ''' </summary>
    Public Module LookupFiltersSetup

        Public Sub Init()
            ' Calling Init again replaces every slot with new objects, and the suites below are
            ' rebuilt from the new ones.
            LFilters.Managers = New ManagersGrid()
            LFilters.Contacts = New AllContactsGrid()
            ' The ContactGrid pages differ only by the title and the ContactType passed to the
            ' constructor.
            LFilters.ContactsPerson = New ContactGrid("Физические лица", ContactType.Person)
            LFilters.ContactsCompany = New ContactGrid("Юридические лица", ContactType.Legal)
            LFilters.ContactsBank = New ContactGrid("Банки", ContactType.Bank)
            LFilters.ContactsJudg = New ContactGrid("Суды", ContactType.Court)
            LFilters.ContactsSelfControl = New ContactGrid("Саморегулируемые организации", ContactType.SRO)
            LFilters.ContactsCommissioner = New ContactGrid("Регистрирующие органы", ContactType.Rosreestr)
            LFilters.ContactsTax = New ContactGrid("Налоговые инспекции", ContactType.Налоговая_инспекция)
            LFilters.ContactsPress = New ContactGrid("Печатные издания", ContactType.Печатное_издание)
            LFilters.ContactsOther = New ContactGrid("Иные", ContactType.Иное)
            LFilters.Creditors = New DebtorCreditorsGrid()
            LFilters.CreditorsInclude = New CreditorListGrid()
            ' One DebtorListGrid class serves both debtor pages; the Boolean picks citizens (True)
            ' or organizations (False).
            LFilters.DebtorsEnterprise = New DebtorListGrid("Должники - организации", False)
            LFilters.DebtorsPhysical = New DebtorListGrid("Должники - граждане", True)
            LFilters.CategoriesIncomes = New AccountCategoryGrid("Виды доходов", "I")
            LFilters.CategoriesExpences = New AccountCategoryGrid("Виды расходов", "E")
            LFilters.CategoriesDebits = New AccountCategoryGrid("Виды дебетов", "D")
            LFilters.DeptorAccount = New BankAccountsGrid()
            LFilters.Debitor = New DebtorsGrid()
            LFilters.Building = New ConstructionObjectsGrid()
            LFilters.Repr2 = New CurrentAssemblyMembersGrid()

            ' All contacts with a page of each kind beneath them (a page of its own, so that the
            ' lookups that list LFilters.Contacts beside a kind don't show the kinds twice).
            LSuiteFilters.ContactsAndChildren = New AllContactsGrid()
            ' The nine kind pages become children as the same objects held in LFilters, so a
            ' setting made on one shows in both places.
            LSuiteFilters.ContactsAndChildren.Children = {LFilters.ContactsPerson, LFilters.ContactsCompany, LFilters.ContactsBank, LFilters.ContactsJudg,
                                                          LFilters.ContactsTax, LFilters.ContactsCommissioner, LFilters.ContactsSelfControl,
                                                          LFilters.ContactsPress, LFilters.ContactsOther}
            ' The suites hold ContactsAndChildren rather than LFilters.Contacts, so each suite
            ' shows the contacts with their kinds beneath them.
            LSuiteFilters.CreditorsAndContacts = {LFilters.Creditors, LSuiteFilters.ContactsAndChildren}
            LSuiteFilters.CreditorsContactsAndDebtors = {LFilters.Creditors, LSuiteFilters.ContactsAndChildren, LFilters.DebtorsEnterprise, LFilters.DebtorsPhysical}
        End Sub

    End Module

    ''' <summary>Every contact of the card index; a contact made here, or a company found in the analytics service, is a company.</summary>
    Public Class AllContactsGrid
        Inherits ContactGrid

        Public Sub New()
            MyBase.New("Все контрагенты", ContactType.Legal)
            Analytics.SearchInAnalytics = True
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            ' Every contact row is returned whatever its kind; the Legal type given to the base
            ' constructor does not narrow this list.
            Return ContactBO.GetAll(Nothing).Contact
        End Function
    End Class

    ''' <summary>The arbitration managers.</summary>
    Public Class ManagersGrid
        Inherits GridPageBase

        Public Sub New()
            Title = "Арбитражные управляющие"
            ' Only the surname column carries a sort, ascending, so managers are listed in
            ' alphabetical order of surname.
            Columns = {New ColumnInfo("lastname", "Фамилия", 150, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                       New ColumnInfo("firstname", "Имя", 100, True),
                       New ColumnInfo("middlename", "Отчество", 100, True),
                       New ColumnInfo("inn", "ИНН", 100, True)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            Return ManagerBO.GetAll(Nothing).Manager
        End Function
    End Class

    ''' <summary>The debtors, organizations or citizens.</summary>
    Public Class DebtorListGrid
        Inherits GridPageBase

        ''' <summary>
        ''' True on the citizens page and False on the organizations page, as Init passes them.
        ''' </summary>
        Private ReadOnly _physical As Boolean

        Public Sub New(ByVal caption As String, ByVal physical As Boolean)
            Title = caption
            _physical = physical
            Columns = {New ColumnInfo("name", "Наименование", 300, True, True, GridColumnTypes.Text, SortDirection.Ascending),
                       New ColumnInfo("inn", "ИНН", 100, True),
                       New ColumnInfo("ogrn", "ОГРН", 100, True)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            Dim ds = DeptorBO.GetAll(False)
            ' ToList takes a snapshot of the rows to drop, because removing rows from the table
            ' while enumerating it would fail. For example, with two citizens and one company, the
            ' organizations page (_physical False) removes the two citizens and returns one row.
            For Each row In ds.Deptor.Where(Function(d) DeptorBO.IsPhysical(d) <> _physical).ToList()
                ds.Deptor.Rows.Remove(row)
            Next
            ' The filtered table belongs to a freshly loaded data set, so each call to LoadData
            ' reloads from DeptorBO.GetAll.
            Return ds.Deptor
        End Function
    End Class

End Namespace
