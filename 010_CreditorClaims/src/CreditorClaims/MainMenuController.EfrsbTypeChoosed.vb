Namespace CreditorClaims
Partial Public Class MainMenuController

    ''' <summary>Counts the chosen message type (with the decision of a court act) in the usage statistics.</summary>
    Private Sub FormChooseEfrsbMessageType_EfrsbTypeChoosed(ByVal messageType As gartaro.datamart.Efrsb_message_type, ByVal decisionType As gartaro.datamart.Efrsb_decision_type)
        Dim label = If(decisionType Is Nothing, messageType.Readable, messageType.Readable & ": " & decisionType.text)
        Call New GALRIRIX.GARTARO.Analytics.GoogleAnalytics().SendAction("Выбор типа сообщения ЕФРСБ", "Click", label)
    End Sub
End Class
End Namespace
