Namespace gartaro.datamart
''' <summary>The organisers offered for exposure, and whether the list is set up for a new transfer (for_start).</summary>
Public Class Exposure_settings
    Public Property recipients As New List(Of ExposureRecipientPro)
    Public Property for_start As Boolean
End Class
End Namespace
