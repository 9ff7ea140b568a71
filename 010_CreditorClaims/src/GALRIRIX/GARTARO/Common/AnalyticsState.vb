Namespace GALRIRIX.GARTARO.Common
''' <summary>The state of an analytics request (AnalyticsQuery) and the access level of the history section: 1, the requests on legal persons.</summary>
Public Enum AnalyticsState
    InProgress = 1
End Enum
End Namespace
