Option Strict On
Namespace GALRIRIX.GARTARO.Settlements
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFindSettlement
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvwSettlement As System.Windows.Forms.ListView
    Friend WithEvents colSettlement As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRegion As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSubRegion As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPostIndex As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPhoneCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFindSettlement))
        Me.lvwSettlement = New System.Windows.Forms.ListView
        Me.colSettlement = New System.Windows.Forms.ColumnHeader
        Me.colRegion = New System.Windows.Forms.ColumnHeader
        Me.colSubRegion = New System.Windows.Forms.ColumnHeader
        Me.colPostIndex = New System.Windows.Forms.ColumnHeader
        Me.colPhoneCode = New System.Windows.Forms.ColumnHeader
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lvwSettlement
        '
        Me.lvwSettlement.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSettlement, Me.colRegion, Me.colSubRegion, Me.colPostIndex, Me.colPhoneCode})
        Me.lvwSettlement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwSettlement.FullRowSelect = True
        Me.lvwSettlement.GridLines = True
        Me.lvwSettlement.HideSelection = False
        Me.lvwSettlement.Location = New System.Drawing.Point(0, 0)
        Me.lvwSettlement.Name = "lvwSettlement"
        Me.lvwSettlement.Size = New System.Drawing.Size(544, 133)
        Me.lvwSettlement.TabIndex = 0
        Me.lvwSettlement.View = System.Windows.Forms.View.Details
        '
        'colSettlement
        '
        Me.colSettlement.Text = "Населённый пункт"
        Me.colSettlement.Width = 185
        '
        'colRegion
        '
        Me.colRegion.Text = "Регион"
        Me.colRegion.Width = 112
        '
        'colSubRegion
        '
        Me.colSubRegion.Text = "Район"
        Me.colSubRegion.Width = 100
        '
        'colPostIndex
        '
        Me.colPostIndex.Text = "Индекс"
        Me.colPostIndex.Width = 57
        '
        'colPhoneCode
        '
        Me.colPhoneCode.Text = "Тел. код"
        Me.colPhoneCode.Width = 65
        '
        'FormFindSettlement
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(544, 133)
        Me.Controls.Add(Me.lvwSettlement)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFindSettlement"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Поиск населённого пункта"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
