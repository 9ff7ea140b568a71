Namespace GALRIRIX.GARTARO.UI
''' <summary>The scroll state of a section list: the page the list stands at, bound by its scroll bar.</summary>
Public Class State
    Inherits NotifyPropertyChanged

    Private _indexPage As Double

    Public Property IndexPage As Double
        Get
            Return _indexPage
        End Get
        Set(ByVal value As Double)
            _indexPage = value
            OnPropertyChanged("IndexPage")
        End Set
    End Property
End Class
End Namespace
