Namespace Lookup.ListLookup
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class UCListLookup
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.cbItemsList = New System.Windows.Forms.ComboBox()
            Me.SuspendLayout()
            '
            'cbItemsList
            '
            Me.cbItemsList.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cbItemsList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.cbItemsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cbItemsList.FormattingEnabled = True
            Me.cbItemsList.Location = New System.Drawing.Point(0, 0)
            Me.cbItemsList.Name = "cbItemsList"
            Me.cbItemsList.Size = New System.Drawing.Size(195, 21)
            Me.cbItemsList.TabIndex = 0
            '
            'UCListLookup
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.cbItemsList)
            Me.Name = "UCListLookup"
            Me.Size = New System.Drawing.Size(195, 24)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents cbItemsList As System.Windows.Forms.ComboBox

    End Class
End Namespace
