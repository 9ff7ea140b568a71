Namespace GARTARO.Domain
''' <summary>What the scheduler synchronises (the user's scheduller_options, as the page reads and writes them in JSON).</summary>
Public Class SchedullerSettings
    Public Property SyncAssembly As Boolean
    Public Property SyncCourtDates As Boolean
    Public Property SyncTrades As Boolean
End Class
End Namespace
