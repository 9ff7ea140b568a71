' Holds lookup filters shared across the application as static fields. None is created here, so
' each field stays Nothing until other code assigns a LookupFilter subclass instance to it.
' Because the fields are Shared, one assignment is visible to every caller in the process.
Option Strict On

Imports GALRIRIX.GARTARO.Data.DataTier.AbstractDataTier
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data.DataTier

Namespace Lookup

Public Class LFilters
	#Region "Filters"
	''' <summary>
	''' The fields are public and writable, so any code can replace a filter, and every later reader
	''' sees the replacement.
	''' </summary>
	Public Shared Managers As LookupFilter
	Public Shared DebtorsEnterprise As LookupFilter
	Public Shared DebtorsPhysical As LookupFilter
	Public Shared Contacts As LookupFilter
	Public Shared NewContacts As LookupFilter
    Public Shared Creditors As LookupFilter
    Public Shared CreditorsInclude As LookupFilter
    Public Shared AllCreditors As LookupFilter
    Public Shared ContactsPerson As LookupFilter
	Public Shared ContactsJudg As LookupFilter
	Public Shared ContactsCompany As LookupFilter
	Public Shared ContactsPress As LookupFilter
	Public Shared ContactsOther As LookupFilter
	Public Shared ContactsBank As LookupFilter
	Public Shared ContactsTax As LookupFilter
	Public Shared ContactsCommissioner As LookupFilter
	Public Shared ContactsSelfControl As LookupFilter

	Public Shared CategoriesExpences As LookupFilter
	Public Shared CategoriesIncomes As LookupFilter
	Public Shared CategoriesDebits As LookupFilter
	Public Shared DeptorAccount As LookupFilter
	Public Shared Debitor As LookupFilter
	Public Shared Building As LookupFilter

	Public Shared ReprByProc As LookupFilter
	Public Shared Repr2 As LookupFilter
	Public Shared Commitment As LookupFilter

	Public Shared ContactsBankInDeptorAccount As LookupFilter
	Public Shared ContactsBankWithoutExisting As LookupFilter

	#End Region

End Class


End Namespace
