Namespace CreditorClaims
Partial Class BrowserContentView

    Public ReadOnly _browser As WebBrowser = GALRIRIX.GARTARO.WebForms.Browser.SectionInstance

    Private Sub InitializeComponent()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()

        Me.Panel2.Controls.Add(Me._browser)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me._browser.BackColor = System.Drawing.SystemColors.Control
        Me._browser.Dock = System.Windows.Forms.DockStyle.Fill
        Me._browser.ForeColor = System.Drawing.SystemColors.Control
        Me._browser.Location = New System.Drawing.Point(0, 0)
        Me._browser.Name = "Browser"
        Me._browser.Size = New System.Drawing.Size(664, 406)
        Me._browser.TabIndex = 4

        Me.Name = "BaseBrowserContentView"
        Me.Controls.SetChildIndex(Me.Panel2, 0)

        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

        AddHandler _browser.PreviewKeyDown, AddressOf Browser_PreviewKeyDown
    End Sub

    ''' <summary>
    ''' Очищаем панель
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(disposing As Boolean)

        If _browser.Document IsNot Nothing Then
            RemoveHandler _browser.Document.ContextMenuShowing, AddressOf Document_ContextMenuShowing
        End If

        RemoveHandler _browser.PreviewKeyDown, AddressOf Browser_PreviewKeyDown

        _browser.AllowNavigation = True
        Me.Panel2.Controls.Remove(Me._browser)
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
