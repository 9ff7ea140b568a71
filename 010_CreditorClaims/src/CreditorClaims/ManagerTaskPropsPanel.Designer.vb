Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManagerTaskPropsPanel
    Inherits System.Windows.Forms.UserControl

    'Управление очисткой переопределяет Dispose, чтобы очистить список компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.wbTaskProps = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbTaskProps
        '
        Me.wbTaskProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbTaskProps.Location = New System.Drawing.Point(0, 0)
        Me.wbTaskProps.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbTaskProps.Name = "wbTaskProps"
        Me.wbTaskProps.Size = New System.Drawing.Size(150, 150)
        Me.wbTaskProps.TabIndex = 0
        '
        'UCManagerTaskProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.wbTaskProps)
        Me.Name = "UCManagerTaskProps"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wbTaskProps As System.Windows.Forms.WebBrowser
End Class
End Namespace
