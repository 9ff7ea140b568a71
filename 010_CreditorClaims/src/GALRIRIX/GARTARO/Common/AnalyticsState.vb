Namespace GALRIRIX.GARTARO.Common
''' <summary>The state of an analytics request (AnalyticsQuery): 2 while the server prepares it.</summary>
Public Enum AnalyticsState
    InProgress = 2
End Enum
End Namespace
