Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>
    ''' What a web form's search field needs to query the company search service: its address (with
    ''' %QUERY for the typed text), the licence token, whether search and support are available, and
    ''' the program version. The forms read it as JSON.
    ''' </summary>
    Public Class SearchSettings
        Public Property SearchUrl As String
        Public Property Token As String
        Public Property SupportIsActive As Boolean
        Public Property SearchAvailable As Boolean
        Public Property Version As String
        Public Property ProbiliServer As String
    End Class
End Namespace
