Namespace GALRIRIX.GARTARO.WebForms.AddressForm
''' <summary>How FormAddress asks for an address: with a country field, and whether the region must be one of the list.</summary>
Public Class AddressOptions
    Public Property ShowCountrySection As Boolean
    Public Property ValidateAddress As Boolean
End Class
End Namespace
