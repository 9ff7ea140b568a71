Namespace CreditorClaims
''' <summary>
''' The support key of a manager for a date. The maker's key scheme is not part of this code, so
''' no key is made here: GenerateKey gives Nothing, which no entered code equals.
''' </summary>
Friend NotInheritable Class KeyGenerator
    Private Sub New()
    End Sub

    Friend Shared Function GenerateKey(ByVal day As Integer, ByVal lastName As String, ByVal firstName As String, ByVal middleName As String, ByVal year As Integer, ByVal month As Integer) As String
        Return Nothing
    End Function
End Class
End Namespace
