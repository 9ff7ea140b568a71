Namespace CreditorClaims

''' <summary>
''' The main form's navigation panel of the earlier layout: the form makes and sets it up; the
''' sections now show in the WPF panels (PanelNavigateFull, PanelNavigateMini).
''' </summary>
Public Class PanelNavigate
    Inherits Panel

    ''' <summary>Shows the previous of the panel's pages (its controls, one shown at a time).</summary>
    Public Sub PrevPage()
        ShowPage(-1)
    End Sub

    ''' <summary>Shows the next of the panel's pages.</summary>
    Public Sub NextPage()
        ShowPage(1)
    End Sub

    Private Sub ShowPage(ByVal offset As Integer)
        If Controls.Count = 0 Then Return
        Dim current = Controls.Cast(Of Control)().ToList().FindIndex(Function(page) page.Visible)
        Dim target = Math.Min(Math.Max(current + offset, 0), Controls.Count - 1)
        For index = 0 To Controls.Count - 1
            Controls(index).Visible = index = target
        Next
    End Sub
End Class

End Namespace
