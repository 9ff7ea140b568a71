' Supplies the settings for the lookup keyed "debitor": a multi-select picker narrowed by the
' Debitor filter, with no suite filter.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid
Imports GARTARO.Model


Public Class InitLookupDebitor
  Inherits InitLookup

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "debitor"
    End Get
  End Property

  Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
    MyBase.Create(dataname)
    ' The filter array holds a single entry, Debitor.
    Return New Lookup.LookupSettings("Выбор дебитора", _
                                    New Lookup.LookupFilter() {Lookup.LFilters.Debitor}, _
                                     Lookup.TypeLookup.Lookup) With {.IsMultiSelect = True}
  End Function
End Class
