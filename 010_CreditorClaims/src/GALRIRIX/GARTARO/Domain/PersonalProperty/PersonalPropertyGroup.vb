Namespace GALRIRIX.GARTARO.Domain.PersonalProperty
''' <summary>A group of a citizen debtor's property (an ItemGroup row that is a personal property group).</summary>
Public Class PersonalPropertyGroup
    Public Property Id As Guid
    Public Property Title As String
End Class
End Namespace
