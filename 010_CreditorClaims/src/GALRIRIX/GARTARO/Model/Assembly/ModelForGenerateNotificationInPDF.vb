
Namespace GALRIRIX.GARTARO.Model.Assembly

    ''' <summary>The meeting page's options for notifications saved as PDF files.</summary>
    Public Class ModelForGenerateNotificationInPDF

        Public Property путьДоФХ As String
        Public Property открытьПапкуПослеСохранения As Boolean
        Public Property добавитьПодписьАУ As Boolean
        Public Property добавитьВДелопроизводство As Boolean
        Public Property генерироватьПакетно As Boolean
    End Class

End Namespace
