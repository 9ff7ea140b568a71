Imports GALRIRIX.GARTARO.UIBase

''' <summary>
''' Keyed "allcreditor"; its caption, filters and mode match the "creditor" and "deptorcreditor"
''' pickers.
''' </summary>
Public Class InitLookupAllCreditor
  Inherits InitLookup

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "allcreditor"
    End Get
  End Property

  Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
    MyBase.Create(dataname)
    ' The ContactsAndChildren suite filter is added alongside Creditors; the standard lookup, with
    ' multi-select on.
    Return New Lookup.LookupSettings("Выбор кредитора", _
                                     New Lookup.LookupFilter() {Lookup.LFilters.Creditors, Lookup.LSuiteFilters.ContactsAndChildren}, _
                                     Lookup.TypeLookup.Lookup) With {.IsMultiSelect = True}
  End Function
End Class
