Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ManagerReportPreviewForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.wbManagerReportPreview = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbManagerReportPreview
        '
        Me.wbManagerReportPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbManagerReportPreview.IsWebBrowserContextMenuEnabled = False
        Me.wbManagerReportPreview.Location = New System.Drawing.Point(0, 0)
        Me.wbManagerReportPreview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbManagerReportPreview.Name = "wbManagerReportPreview"
        Me.wbManagerReportPreview.Size = New System.Drawing.Size(1154, 872)
        Me.wbManagerReportPreview.TabIndex = 0
        '
        'FormManagerReportPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1154, 872)
        Me.Controls.Add(Me.wbManagerReportPreview)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1170, 911)
        Me.Name = "FormManagerReportPreview"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Просмотр предварительного отчёта"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wbManagerReportPreview As WebBrowser
End Class
End Namespace
