' Groups the inherited item list by the g_name column by default. It offers one grouping entry for
' that column and reports a grid name of its own, distinct from the base list's "PledgedItems
' grid".
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
''' <summary>The estate's list (PledgedItemsView) grouped by the items' groups.</summary>
Public Class MassaAllSectionByGroupContentControl
    Inherits PledgedItemsView

    Private Shared ReadOnly _defaultGroups As GroupingInfo() = {New GroupingInfo("По группам", "g_name")}

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return _defaultGroups
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            Return "g_name"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "MassaAllByGroup grid"
        End Get
    End Property
End Class
End Namespace
