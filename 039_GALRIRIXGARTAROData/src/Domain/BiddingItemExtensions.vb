Imports System.Runtime.CompilerServices
Imports GALRIRIX.Common.DataMap

Namespace GARTARO.Domain
    ''' <summary>The names of the bidding categories and stages as the exposure tab shows them.</summary>
    Public Module BiddingItemExtensions
        <Extension>
        Public Function GetNameByValue(ByVal category As BiddingItemCategories) As String
            Return CodeAndDescriptionAttribute.GetDescription(category)
        End Function

        <Extension>
        Public Function GetNameByValue(ByVal stage As BiddingItemStages) As String
            Return CodeAndDescriptionAttribute.GetDescription(stage)
        End Function
    End Module
End Namespace
