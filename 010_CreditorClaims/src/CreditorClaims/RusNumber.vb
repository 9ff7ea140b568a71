Imports Slepov.Russian.СуммаПрописью

Namespace CreditorClaims
''' <summary>Numbers in Russian words for the totals of the documents: the whole part, "сто двадцать три".</summary>
Public NotInheritable Class RusNumber
    Private Sub New()
    End Sub

    Public Shared Function NumberToString(ByVal number As Double) As String
        Return Число.Пропись(CLng(Math.Truncate(number)), РодЧисло.Мужской, New System.Text.StringBuilder()).ToString()
    End Function
End Class
End Namespace
