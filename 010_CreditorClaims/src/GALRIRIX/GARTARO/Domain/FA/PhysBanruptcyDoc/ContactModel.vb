Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>The court of the procedure for the financial analysis page: its name and addresses.</summary>
Public Class ContactModel
    Public Property Lastname As String
    Public Property AAddress As String
    Public Property AAddress2 As String
End Class
End Namespace
