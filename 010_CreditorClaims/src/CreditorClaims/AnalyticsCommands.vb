' Holds analytics command names as string constants, so every place that issues or compares a
' command uses identical text.
Namespace CreditorClaims
Public NotInheritable Class AnalyticsCommands
    Public Const RefreshWebBrowserCommand As String = "RefreshWebBrowser"
    Public Const NewAnalyticsQueryCommand As String = "NewAnalyticsQuery"

    Public Const OpenAnalyticsFMCommand As String = "OpenAnalyticsFM"

    Public Const SendRegistrationDataCommand As String = "SendRegistrationData"

End Class
End Namespace
