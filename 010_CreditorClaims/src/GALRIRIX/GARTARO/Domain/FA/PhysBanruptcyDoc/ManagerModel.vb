Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>The manager for the financial analysis page: name, address, contacts and the SRO.</summary>
Public Class ManagerModel
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property LastName As String
    Public Property AAdress As String
    Public Property AIndex As String
    Public Property Phone As String
    Public Property Email As String
    Public Property MemeberOf As String
    Public Property MemberNumber As String
    Public Property SroAddress As String
    Public Property ShortSro As String
End Class
End Namespace
