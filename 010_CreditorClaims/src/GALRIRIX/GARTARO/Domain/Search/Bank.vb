Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>The bank of structured bank details: name, branch, BIK and correspondent account.</summary>
    Public Class Bank
        Public Property Name As String
        Public Property BranchName As String
        Public Property BIK As String
        Public Property CorrespondentAccount As String
    End Class
End Namespace
