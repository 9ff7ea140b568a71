Namespace CreditorClaims
Partial Class SelectionItemsControl
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents ListItems As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panelMain = New System.Windows.Forms.Panel()
        Me.ListItems = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl()
        Me.panelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.ListItems)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 0)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(544, 336)
        Me.panelMain.TabIndex = 15
        '
        'ListItems
        '
        Me.ListItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListItems.Location = New System.Drawing.Point(0, 26)
        Me.ListItems.Name = "ListItems"
        Me.ListItems.Size = New System.Drawing.Size(544, 310)
        Me.ListItems.TabIndex = 6
        '
        'SelectionItems
        '
        Me.Controls.Add(Me.panelMain)
        Me.Name = "SelectionItems"
        Me.Size = New System.Drawing.Size(544, 336)
        Me.panelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
