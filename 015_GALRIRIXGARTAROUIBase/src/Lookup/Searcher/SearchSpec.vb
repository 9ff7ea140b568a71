' Pairs a fixed display title with a replaceable revisioned request dispatcher, and ToString
' exposes only the title.
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch

Namespace Lookup.Searcher
Public Class SearchSpec
    Private ReadOnly m_title As String
    ''' <summary>
    ''' Unlike the title, this can be swapped after construction through RequestDispatcher.
    ''' </summary>
    Private m_requestDispatcher As IRevisionedRequestDispatcher
    Public Sub New(ByVal title As String, ByVal dispatcher As IRevisionedRequestDispatcher)
        m_title = title
        RequestDispatcher = dispatcher
    End Sub
    Public Property RequestDispatcher() As IRevisionedRequestDispatcher
        Get
            Return m_requestDispatcher
        End Get
        Set(ByVal value As IRevisionedRequestDispatcher)
            m_requestDispatcher = value
        End Set
    End Property
    ''' <summary>
    ''' Controls that display items through ToString will show the title.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return m_title
    End Function
End Class
End Namespace
