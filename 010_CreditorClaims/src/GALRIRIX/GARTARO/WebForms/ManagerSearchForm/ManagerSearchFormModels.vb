Namespace GALRIRIX.GARTARO.WebForms.ManagerSearchForm

''' <summary>The manager search page's manager, as its script sends it (JSON: the names are the page's).</summary>
Public Class ManagerSearchModel
    Public Property fio As String
    Public Property lastName As String
    Public Property firstName As String
    Public Property middleName As String
    Public Property efrsb_numb As String
    Public Property inn As String
    Public Property email As String
    Public Property phone As String
    Public Property sroName As String
    Public Property sro_title As String
    Public Property sroRegNum As String
    Public Property sro_inn As String
    Public Property sro_ogrn As String
    ''' <summary>The SRO's address: a JSON string of <see cref="SroAdressModel"/>.</summary>
    Public Property sro_adress As String
End Class

''' <summary>The SRO's address as the page sends it.</summary>
Public Class SroAdressModel
    Public Property index As String
    Public Property subject As String
    Public Property locality As String
    Public Property address As String
End Class

''' <summary>The proxy the page's settings ask for.</summary>
Public Class ProxySettings
    Public Property useProxy As Boolean
    Public Property address As String
    Public Property port As String
    Public Property login As String
    Public Property password As String
End Class

End Namespace
