Namespace GALRIRIX.GARTARO.Common

    ''' <summary>The text box of a money amount; GetValue gives its text without the spaces that group the digits.</summary>
    Public Class CurrencyTextBox
        Inherits TextBox

        Public Function GetValue() As String
            Return Text.Replace(" ", "").Replace(ChrW(160), "")
        End Function

    End Class

End Namespace
