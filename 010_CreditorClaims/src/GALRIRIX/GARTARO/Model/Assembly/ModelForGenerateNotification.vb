
Namespace GALRIRIX.GARTARO.Model.Assembly

    ''' <summary>The meeting page's options for notifications saved as Word documents.</summary>
    Public Class ModelForGenerateNotification

        Public Property добавитьВДелопроизводство As Boolean
        Public Property добавитьПодписьАУ As Boolean
        Public Property сохранятьВФХ As Boolean
        Public Property выбранныеКредиторы As List(Of ModelMeetingParticipantForMeetingNotification)
    End Class

End Namespace
