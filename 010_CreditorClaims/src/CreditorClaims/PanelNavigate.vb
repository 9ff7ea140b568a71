Namespace CreditorClaims

''' <summary>
''' The main form's navigation panel of the earlier layout: the form makes and sets it up; the
''' sections now show in the WPF panels (PanelNavigateFull, PanelNavigateMini).
''' </summary>
Public Class PanelNavigate
    Inherits Panel
End Class

End Namespace
