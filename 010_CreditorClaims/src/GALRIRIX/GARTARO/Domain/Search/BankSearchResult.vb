Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>A bank or bank branch as the bank search field of the web forms lists it.</summary>
    Public Class BankSearchResult
        Public Property Id As String
        Public Property ShortTitle As String
        Public Property INN As String
        Public Property OGRN As String
        Public Property City As String
        Public Property Address As String
        Public Property IsStructured As Boolean
        Public Property BIK As String
        Public Property CorrespondentAccount As String
    End Class
End Namespace
