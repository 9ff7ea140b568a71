Namespace CreditorClaims
''' <summary>The estate section grouped by the items' groups: the items' commands (ItemController).</summary>
Public Class MassaAllSectionByGroupController
    Inherits ItemController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
