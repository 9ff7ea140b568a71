' Wraps asset tag enum values as list entries whose display text comes from the value's
' description attribute. FromItemGroup and All choose which tags to wrap, and both pass them to
' FromTags to build the array.
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
    Public Class AssetsTagItem

        Private m_ItemAssetsLine As DBCommon.AssetsTag

        Public Sub New(ByVal itemAssetsLine As DBCommon.AssetsTag)
            Me.m_ItemAssetsLine = itemAssetsLine
        End Sub

        Public ReadOnly Property Value() As DBCommon.AssetsTag
            Get
                Return Me.m_ItemAssetsLine
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' The shown text is read from the description attribute on the enum value, so a list
            ' control displays that text.
            Return GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(Me.m_ItemAssetsLine)
        End Function


        Public Shared Function FromItemGroup(ByVal parentGroup As GALRIRIX.GARTARO.Data.ItemGroupDS.ItemGroupRow) As AssetsTagItem()
            Dim itemTypes() As DBCommon.AssetsTag = GALRIRIX.GARTARO.Data.BO.ItemGroupBO.GetContainsTag(parentGroup)
            Return FromTags(itemTypes)

        End Function

        Public Shared Function All() As AssetsTagItem()

            ' Always returns these three tags, in this order.
            Return FromTags(New DBCommon.AssetsTag() {DBCommon.AssetsTag.FinishedCapitallInProgress,
                                                      DBCommon.AssetsTag.GoodsRecSales,
                                                      DBCommon.AssetsTag.OtherCurentAssets})

        End Function
        Public Shared Function FromTags(ByVal ParamArray itemTypes As DBCommon.AssetsTag()) As AssetsTagItem()

            ' The upper bound is Length - 1, so three tags give slots 0 to 2. An empty argument
            ' gives a zero-length array, not Nothing.
            Dim result(itemTypes.Length - 1) As AssetsTagItem
            For i As Integer = 0 To itemTypes.Length - 1
                result(i) = New AssetsTagItem(itemTypes(i))
            Next
            Return result

        End Function

    End Class

End Namespace
