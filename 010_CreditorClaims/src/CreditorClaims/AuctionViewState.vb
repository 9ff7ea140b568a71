' Keeps the AuctionAdapter that AuctionController reads and replaces, as the state object of the
' auction view. The controller swaps the adapter through SetAuctionAdapter, and a refresh drops it
' through ClearDataSource unless NotClearCacheWhenRefresh is set.
Imports GALRIRIX.GARTARO.Model.Auction
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Public Class AuctionViewState
        Inherits AdapterDataView
        ''' <summary>
        ''' Stays Nothing until SetAuctionAdapter or a read of Adapter sets it, and ClearDataSource
        ''' resets it to Nothing.
        ''' </summary>
        Private mAuctionSourceCache As AuctionAdapter = Nothing
        Private _NotClearCacheWhenRefresh As Boolean

        Public Sub New(view As IView)
            MyBase.New(view)
            ' False by default, so a refresh clears the cached adapter unless a caller opts out.
            NotClearCacheWhenRefresh = False
        End Sub

        ''' <summary>
        ''' A read fills the cache from GetAuctionSource only while the cache is empty, so
        ''' reading Adapter keeps a stored adapter.
        ''' </summary>
        Public Overrides ReadOnly Property Adapter As GALRIRIX.GARTARO.Model.Base.BaseAdapter
            Get
                If mAuctionSourceCache Is Nothing Then
                    mAuctionSourceCache = GetAuctionSource()
                End If
                Return mAuctionSourceCache
            End Get
        End Property

        Public ReadOnly Property AuctionSourceCache As AuctionAdapter
            Get
                Return mAuctionSourceCache
            End Get
        End Property

        Public Property NotClearCacheWhenRefresh() As Boolean
            Get
                Return _NotClearCacheWhenRefresh
            End Get
            Set(value As Boolean)
                _NotClearCacheWhenRefresh = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            If NotClearCacheWhenRefresh = False Then
                mAuctionSourceCache = Nothing
            End If
        End Sub

        Public Sub SetAuctionAdapter(auct As AuctionAdapter)
            mAuctionSourceCache = auct
        End Sub

        Private Function GetAuctionSource() As AuctionAdapter
            Return Nothing
        End Function

    End Class
End Namespace
