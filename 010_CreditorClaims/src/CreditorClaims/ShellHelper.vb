Namespace CreditorClaims
''' <summary>What the "go to vote" command opens with the shell: the managers' community page of the settings.</summary>
Public NotInheritable Class ShellHelper

    Private Sub New()
    End Sub

    Public Shared Function GetShellTarget() As String
        Return GALRIRIX.GARTARO.Common.Settings.Instance.AUCommunityLink
    End Function
End Class
End Namespace
