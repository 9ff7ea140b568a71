' Supplies the settings for the lookup keyed "creditor": a multi-select creditor picker narrowed
' by the Creditors filter and the ContactsAndChildren suite filter.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid
Imports GARTARO.Model


Public Class InitLookupCreditor
  Inherits InitLookup

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "creditor"
    End Get
  End Property

  Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
    ' The base Create result is discarded; only the settings built below are returned.
    MyBase.Create(dataname)
    Return New Lookup.LookupSettings("Выбор кредитора", _
                                     New Lookup.LookupFilter() {Lookup.LFilters.Creditors, Lookup.LSuiteFilters.ContactsAndChildren}, _
                                     Lookup.TypeLookup.Lookup) With {.IsMultiSelect = True}
  End Function
End Class
