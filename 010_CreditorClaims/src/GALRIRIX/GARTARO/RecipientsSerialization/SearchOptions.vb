' Carries search settings through Newtonsoft.Json, with each property mapped to a camelCase JSON
' key by its JsonProperty attribute.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.RecipientsSerialization
    Public Class SearchOptions
        ''' <summary>
        ''' The attribute fixes the JSON key, so renaming a property leaves the serialized name
        ''' unchanged.
        ''' </summary>
        <JsonProperty("token")>
        Public Property Token As String

        <JsonProperty("searchUrl")>
        Public Property SearchUrl As String

        <JsonProperty("supportIsActive")>
        Public Property SupportIsActive As Boolean

        <JsonProperty("searchAvailable")>
        Public Property SearchAvailable As Boolean

        <JsonProperty("version")>
        Public Property Version As String

    End Class
End Namespace
