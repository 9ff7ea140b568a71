Namespace CreditorClaims
''' <summary>The estate section as one list of items: the items' commands (ItemController).</summary>
Public Class MassaAllSectionByListController
    Inherits ItemController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
