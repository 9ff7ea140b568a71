Namespace GALRIRIX.GARTARO.Settlements
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddressPicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddressPicker))
        Me.txtPostIndex = New System.Windows.Forms.TextBox
        Me.btnFindSettlement = New System.Windows.Forms.Button
        Me.lblRegion = New System.Windows.Forms.Label
        Me.lblPostIndex = New System.Windows.Forms.Label
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.lblAddress = New System.Windows.Forms.Label
        Me.txtCity = New System.Windows.Forms.TextBox
        Me.lblCity = New System.Windows.Forms.Label
        Me.txtRegion = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtPostIndex
        '
        Me.txtPostIndex.Location = New System.Drawing.Point(133, 0)
        Me.txtPostIndex.MaxLength = 6
        Me.txtPostIndex.Name = "txtPostIndex"
        Me.txtPostIndex.Size = New System.Drawing.Size(67, 26)
        Me.txtPostIndex.TabIndex = 10
        '
        'btnFindSettlement
        '
        Me.btnFindSettlement.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFindSettlement.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFindSettlement.Image = CType(resources.GetObject("btnFindSettlement.Image"), System.Drawing.Image)
        Me.btnFindSettlement.Location = New System.Drawing.Point(521, 48)
        Me.btnFindSettlement.Name = "btnFindSettlement"
        Me.btnFindSettlement.Size = New System.Drawing.Size(26, 23)
        Me.btnFindSettlement.TabIndex = 35
        Me.btnFindSettlement.Text = "…"
        '
        'lblRegion
        '
        Me.lblRegion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblRegion.Location = New System.Drawing.Point(4, 28)
        Me.lblRegion.Name = "lblRegion"
        Me.lblRegion.Size = New System.Drawing.Size(124, 16)
        Me.lblRegion.TabIndex = 64
        Me.lblRegion.Text = "Субъект РФ, район: "
        Me.lblRegion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPostIndex
        '
        Me.lblPostIndex.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPostIndex.Location = New System.Drawing.Point(33, 4)
        Me.lblPostIndex.Name = "lblPostIndex"
        Me.lblPostIndex.Size = New System.Drawing.Size(96, 16)
        Me.lblPostIndex.TabIndex = 63
        Me.lblPostIndex.Text = "Индекс: "
        Me.lblPostIndex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress
        '
        Me.txtAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddress.Location = New System.Drawing.Point(133, 72)
        Me.txtAddress.MaxLength = 255
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(384, 26)
        Me.txtAddress.TabIndex = 40
        '
        'lblAddress
        '
        Me.lblAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAddress.Location = New System.Drawing.Point(4, 76)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(124, 20)
        Me.lblAddress.TabIndex = 62
        Me.lblAddress.Text = "Адрес (улица): "
        Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCity
        '
        Me.txtCity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCity.Location = New System.Drawing.Point(133, 48)
        Me.txtCity.MaxLength = 100
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(384, 26)
        Me.txtCity.TabIndex = 30
        Me.txtCity.WordWrap = False
        '
        'lblCity
        '
        Me.lblCity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCity.Location = New System.Drawing.Point(4, 52)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(124, 20)
        Me.lblCity.TabIndex = 61
        Me.lblCity.Text = "Населенный пункт: "
        Me.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRegion
        '
        Me.txtRegion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRegion.Location = New System.Drawing.Point(133, 24)
        Me.txtRegion.MaxLength = 255
        Me.txtRegion.Name = "txtRegion"
        Me.txtRegion.Size = New System.Drawing.Size(384, 26)
        Me.txtRegion.TabIndex = 20
        '
        'AddressPicker
        '
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.txtPostIndex)
        Me.Controls.Add(Me.txtCity)
        Me.Controls.Add(Me.txtRegion)
        Me.Controls.Add(Me.btnFindSettlement)
        Me.Controls.Add(Me.lblPostIndex)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.lblCity)
        Me.Controls.Add(Me.lblRegion)
        Me.Name = "AddressPicker"
        Me.Size = New System.Drawing.Size(549, 94)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblRegion As System.Windows.Forms.Label
    Friend WithEvents lblPostIndex As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtPostIndex As System.Windows.Forms.TextBox
    Friend WithEvents btnFindSettlement As System.Windows.Forms.Button
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents txtRegion As System.Windows.Forms.TextBox
End Class
End Namespace
