Namespace CreditorClaims
''' <summary>A handler DocumentGenerationForm holds a field of and doesn't use yet.</summary>
Public Class HelperHandler
End Class
End Namespace
