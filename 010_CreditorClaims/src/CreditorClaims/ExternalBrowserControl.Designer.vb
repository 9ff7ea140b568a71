Imports System.Windows.Forms.Integration
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Partial Class ExternalBrowserControl

    Private components As System.ComponentModel.IContainer
    Private WithEvents m_SearchPanel As New ElementHost
    Private statusLabel As New Label
    Private ReadOnly WaitingImage As New PictureBox()
    Private _browser As GALRIRIX.GARTARO.Analytics.Forms.Browser

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler _browser.Navigating, AddressOf Me.Browser_Navigating
        RemoveHandler Me.Resize, AddressOf Me.PanelContent_SizeChanged
        RemoveHandler _browser.Navigated, AddressOf Me.Browser_Navigated
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        Me.WaitingImage.Image = IconList.GetImage("LoadBar.gif")
        Me.WaitingImage.Size = WaitingImage.Image.Size
        Me.WaitingImage.BackColor = Color.Transparent
        SetProgressVisible(False)
        statusLabel.BackColor = Color.Transparent

        statusLabel.Location = New Point(Me.WaitingImage.Location.X, Me.WaitingImage.Location.Y + Me.WaitingImage.Image.Size.Height + size_font)

        statusLabel.AutoSize = True
        Panel2.Controls.Add(WaitingImage)
        Panel2.Controls.Add(statusLabel)

        components = New System.ComponentModel.Container()
        Browser = GALRIRIX.GARTARO.Analytics.Forms.Browser.BrowserInstance

        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Browser
        '
        Panel2.Controls.Add(Me._browser)
        Me.Panel2.Name = "Panel2"
        Me._browser.BackColor = System.Drawing.SystemColors.Control
        Me._browser.Dock = System.Windows.Forms.DockStyle.Fill
        Me._browser.ForeColor = System.Drawing.SystemColors.Control
        Me._browser.Location = New System.Drawing.Point(0, 0)
        Me._browser.Name = "Browser"
        Me._browser.Size = New System.Drawing.Size(664, 406)
        Me._browser.TabIndex = 4
        Me._browser.ObjectForScripting = Me
        GALRIRIX.GARTARO.Analytics.Forms.Browser.ResetContent()

        '
        'm_SearchPanel
        '
        Me.m_SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelStatusBottom.Controls.Add(Me.m_SearchPanel)
        Me.PanelStatusBottom.Controls.SetChildIndex(Me.m_SearchPanel, 0)
        Me.Name = "BaseExtBrowserControl"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)


    End Sub

End Class
End Namespace
