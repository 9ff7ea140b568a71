Imports Xceed.DockingWindows

Namespace CreditorClaims
    Partial Public Class NavigatePanel
        Inherits Xceed.DockingWindows.ToolWindow

        'Form overrides dispose to clean up the component list.
        Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
            If m_manager IsNot Nothing Then m_manager.Dispose()
        End Sub

        Private components As System.ComponentModel.IContainer
        Friend WithEvents ContentStatusBar As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar
        Friend WithEvents labelExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents labelDeExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents SeparatorTool1 As Xceed.SmartUI.Controls.ToolBar.SeparatorTool
        Friend WithEvents label3 As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents panel As GartaroSectionPanel
        Friend WithEvents Pin As PinButton
        Friend WithEvents panelStatus As System.Windows.Forms.Panel
        Friend WithEvents Manager As Xceed.DockingWindows.DockLayoutManager

#Region " шаблон"
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent(ByVal initialState As ToolWindowState, ByVal panelWidth As Integer)
            components = New System.ComponentModel.Container()
            Me.ContentStatusBar = New Xceed.SmartUI.Controls.StatusBar.SmartStatusBar(components)
            Me.labelExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.labelDeExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.SeparatorTool1 = New Xceed.SmartUI.Controls.ToolBar.SeparatorTool
            Me.label3 = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.Pin = New PinButton
            Me.panelStatus = New System.Windows.Forms.Panel

            DirectCast(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
            SuspendLayout()
            '
            'labelExp
            '
            Me.labelExp.Text = "развернуть все"

            Me.labelExp.ForeColor = System.Drawing.Color.FromArgb((CInt(CByte(0))), (CInt(CByte(0))), (CInt(CByte(255))))

            Me.labelExp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, (CType(204, Byte)))

            Me.labelExp.Cursor = System.Windows.Forms.Cursors.Hand
            '
            'labelDeExp
            '
            Me.labelDeExp.Text = "свернуть все"
            Me.labelDeExp.ForeColor = System.Drawing.Color.FromArgb((CInt(CByte(0))), (CInt(CByte(0))), (CInt(CByte(255))))

            Me.labelDeExp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, (CType(204, Byte)))

            Me.labelDeExp.Cursor = System.Windows.Forms.Cursors.Hand
            '
            'label3
            '
            Me.label3.Text = ""

            Me.label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, (CType(204, Byte)))

            '
            'Pin
            '
            Me.Pin.Name = "pic"
            Me.Pin.Size = New System.Drawing.Size(19, 18)
            Me.Pin.BackColor = System.Drawing.Color.Transparent

            '
            'ContentStatusBar
            '
            Me.ContentStatusBar.BackColor = System.Drawing.SystemColors.Control
            Me.ContentStatusBar.Items.AddRange(New Object() {Me.labelDeExp, Me.SeparatorTool1, Me.labelExp, Me.label3})
            Me.ContentStatusBar.Location = New System.Drawing.Point(0, 0)
            Me.ContentStatusBar.Dock = DockStyle.Bottom
            Me.ContentStatusBar.Size = New System.Drawing.Size(664, 20)
            Me.ContentStatusBar.Name = "ContentStatusBar"
            Me.ContentStatusBar.TabIndex = 7
            Me.panelStatus.Controls.Add(Me.ContentStatusBar)

            Me.panelStatus.Dock = DockStyle.Bottom
            Me.panelStatus.Location = New System.Drawing.Point(0, 0)
            Me.panelStatus.Name = "PanelStatus"
            Me.panelStatus.Size = New System.Drawing.Size(664, 22)
            Me.panelStatus.TabIndex = 8

            Me.BorderColor = System.Drawing.SystemColors.Control
            Me.Text = "Панель разделов"
            Me.State = initialState
            Visible = False
            DirectCast(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
            ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
