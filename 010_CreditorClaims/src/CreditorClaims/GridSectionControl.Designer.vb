Namespace CreditorClaims
  Partial Class GridSectionControl
    Inherits ArbitratorMenu

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not Components Is Nothing Then
          Components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ContentViewGrid As GALRIRIX.GARTARO.UIBase.BaseXceedListControl

    Friend WithEvents CollapseButton As FormButton
    Friend WithEvents pnlBodyBottom As System.Windows.Forms.Panel

    Friend WithEvents m_SearchPanel As New System.Windows.Forms.Integration.ElementHost
    Friend WithEvents m_SearchGrid As GALRIRIX.GARTARO.UI.SearchGrid

    Private Components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

      Me.Components = New System.ComponentModel.Container
      Me.ContentViewGrid = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl
      Me.CollapseButton = New FormButton
      Me.pnlBodyBottom = New System.Windows.Forms.Panel
      Me.Panel2.SuspendLayout()
      Me.SuspendLayout()
      '
      'Panel2
      '
      Me.Panel2.Controls.Add(Me.CollapseButton)
      Me.Panel2.Controls.Add(Me.ContentViewGrid)
      Me.Panel2.Controls.Add(Me.pnlBodyBottom)
      Me.Panel2.Name = "Panel2"
      '
      'CollapseButton
      '
      Me.CollapseButton.ActionImage = Nothing
      Me.CollapseButton.ActionImageHover = Nothing
      Me.CollapseButton._backgroundBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
      Me.CollapseButton.Location = New System.Drawing.Point(6, 3)
      Me.CollapseButton._showBackground = False
      Me.CollapseButton.Name = "CollapseButton"
      Me.CollapseButton.Size = New System.Drawing.Size(22, 14)
      Me.CollapseButton.Visible = False
      Me.CollapseButton.TabIndex = 3
      '
      'ContentViewGrid
      '
      Me.ContentViewGrid.BackColor = System.Drawing.SystemColors.Control
      Me.ContentViewGrid.Dock = System.Windows.Forms.DockStyle.Fill
      Me.ContentViewGrid.ForeColor = System.Drawing.SystemColors.Control
      Me.ContentViewGrid.Location = New System.Drawing.Point(0, 0)
      Me.ContentViewGrid.Name = "ContentViewGrid"
      Me.ContentViewGrid.Size = New System.Drawing.Size(664, 406)
      Me.ContentViewGrid.TabIndex = 4
      '
      'pnlBodyBottom
      '
      Me.pnlBodyBottom.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.pnlBodyBottom.Name = "pnlBodyBottom"
      Me.pnlBodyBottom.Size = New System.Drawing.Size(664, 40)
      Me.pnlBodyBottom.Visible = False
      '
      'm_SearchPanel
      '
      Me.m_SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill

      Me.PanelStatusBottom.Controls.Add(Me.m_SearchPanel)
      Me.PanelStatusBottom.Controls.SetChildIndex(Me.m_SearchPanel, 0)
      '
      'GridSectionControl
      '
      Me.Name = "BaseExtGridControl"
      Me.Controls.SetChildIndex(Me.Panel2, 0)
      Me.Panel2.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub

  End Class
End Namespace
