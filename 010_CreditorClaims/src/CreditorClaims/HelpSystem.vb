Namespace CreditorClaims
''' <summary>Opens the legal base (the help file DocBase.chm beside the program) at a topic or a page of its navigator.</summary>
Public NotInheritable Class HelpSystem

    Private Sub New()
    End Sub

    Private Shared ReadOnly Property DocBasePath As String
        Get
            Return IO.Path.Combine(Application.StartupPath, "DocBase.chm")
        End Get
    End Property

    Public Shared Sub ShowDocBase(ByVal topicId As Integer)
        Help.ShowHelp(Nothing, DocBasePath, HelpNavigator.TopicId, topicId.ToString())
    End Sub

    Public Shared Sub ShowDocBase(ByVal navigator As HelpNavigator)
        Help.ShowHelp(Nothing, DocBasePath, navigator)
    End Sub
End Class
End Namespace
