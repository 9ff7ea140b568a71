' Supplies the settings for the lookup keyed "deptorcreditor", built the same way as the
' "creditor" lookup: same title, multi-select, Creditors plus ContactsAndChildren filters.
Imports GALRIRIX.GARTARO.UIBase

Public Class InitLookupDeptorCreditor
  Inherits InitLookup

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "deptorcreditor"
    End Get
  End Property

  Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
    ' The base Create result is discarded; fresh settings are returned.
    MyBase.Create(dataname)
    Return New Lookup.LookupSettings("Выбор кредитора", _
                                     New Lookup.LookupFilter() {Lookup.LFilters.Creditors, Lookup.LSuiteFilters.ContactsAndChildren}, _
                                     Lookup.TypeLookup.Lookup) With {.IsMultiSelect = True}
  End Function
End Class
