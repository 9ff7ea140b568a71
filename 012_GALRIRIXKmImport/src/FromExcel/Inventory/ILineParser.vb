' Contract for turning a document's rows into items, one Parse call per row.
Namespace FromExcel.Inventory
Public Interface ILineParser


    Function Parse() As IKmItem


    ReadOnly Property DocParser() As IDocParser

    ReadOnly Property CurIndex() As Integer

    ReadOnly Property CountError() As Integer

End Interface
End Namespace
