Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>
    ''' A contact as the search fields of the web forms list it (CreditorContactMapper.BuildContactSearchResult),
    ''' sent to them as JSON and read back from it.
    ''' </summary>
    Public Class ContactSearchResult
        Public Property Id As Guid
        Public Property Title As String
        Public Property ShortTitle As String
        Public Property ShortName As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property MiddleName As String
        Public Property Director As String
        Public Property INN As String
        Public Property OGRN As String
        Public Property City As String
        Public Property Region As String
        Public Property AddressF As String
        Public Property FactAdress As GALRIRIX.GARTARO.Domain.Address.Address
        Public Property СorrespondenceAddress As String
        Public Property PostAddress As GALRIRIX.GARTARO.Domain.Address.Address
        Public Property Bank As BankRequisites
        Public Property Phone As String
        Public Property PassportType As String
        Public Property PassportSeries As String
        Public Property PassportNumber As String
        Public Property PassportGiven As String
        Public Property ContactType As String
    End Class
End Namespace
