Namespace CreditorClaims
''' <summary>A signing helper DocumentGenerationForm holds a field of and doesn't use yet.</summary>
Public Class SignHelper
End Class
End Namespace
