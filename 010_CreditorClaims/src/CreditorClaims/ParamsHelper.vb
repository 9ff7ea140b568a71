Namespace CreditorClaims
''' <summary>The controller of DocumentGenerationForm's parameter grid, handed to the grid when the form sets one (it sets none).</summary>
Public Class ParamsHelper
End Class
End Namespace
