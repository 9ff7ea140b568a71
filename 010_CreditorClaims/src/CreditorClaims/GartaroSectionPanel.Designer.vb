Namespace CreditorClaims

Partial Class GartaroSectionPanel
    Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As Global.System.ComponentModel.IContainer

    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Name = "SectionPanel"
        Me.GroupSpacing = 10
        Me.MarginWidth = 10
    End Sub

End Class
End Namespace
