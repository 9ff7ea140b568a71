Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManagerTaskListPanel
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
        Me.wbTasksList = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbTasksList
        '
        Me.wbTasksList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbTasksList.Location = New System.Drawing.Point(0, 0)
        Me.wbTasksList.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbTasksList.Name = "wbTasksList"
        Me.wbTasksList.Size = New System.Drawing.Size(150, 150)
        Me.wbTasksList.TabIndex = 0
        '
        'UCManagerTodoList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.wbTasksList)
        Me.Name = "UCManagerTodoList"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wbTasksList As System.Windows.Forms.WebBrowser

End Class
End Namespace
