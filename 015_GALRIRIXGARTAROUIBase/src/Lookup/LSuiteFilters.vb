' Shared sets of lookup filters, three as arrays and one single, all Nothing until other code
' assigns them.
Option Strict On

Imports GALRIRIX.GARTARO.Data.DataTier.AbstractDataTier
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data.DataTier

Namespace Lookup
	Public Class LSuiteFilters
		Public Shared ContactTypes As LookupFilter()
		Public Shared ContactsAndChildren As LookupFilter
		Public Shared CreditorsAndContacts As LookupFilter()
		Public Shared CreditorsContactsAndDebtors As LookupFilter()


	End Class

End Namespace
