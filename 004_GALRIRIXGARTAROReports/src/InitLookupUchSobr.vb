' Supplies the settings for the lookup keyed "uchsobr", a multi-select picker narrowed by the
' Repr2 filter and the ContactsAndChildren suite filter.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid
Imports GARTARO.Model


Public Class InitLookupUchSobr
  Inherits InitLookup

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "uchsobr"
    End Get
  End Property

  Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
    MyBase.Create(dataname)
    ' Uses the same title text as the creditor pickers, although the main filter is Repr2 rather
    ' than Creditors.
    Return New Lookup.LookupSettings("Выбор кредитора", _
                                     New Lookup.LookupFilter() {Lookup.LFilters.Repr2, Lookup.LSuiteFilters.ContactsAndChildren}, _
                                     Lookup.TypeLookup.Lookup) With {.IsMultiSelect = True}
  End Function
End Class
