Imports System.Windows.Forms
Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PersonParamsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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
        Me.WebBrowserFinanalizPerson = New System.Windows.Forms.WebBrowser()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowserFinanalizPerson
        '
        Me.WebBrowserFinanalizPerson.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowserFinanalizPerson.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowserFinanalizPerson.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowserFinanalizPerson.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserFinanalizPerson.Name = "WebBrowserFinanalizPerson"
        Me.WebBrowserFinanalizPerson.ScrollBarsEnabled = False
        Me.WebBrowserFinanalizPerson.Size = New System.Drawing.Size(788, 404)
        Me.WebBrowserFinanalizPerson.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.WebBrowserFinanalizPerson)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(788, 404)
        Me.Panel1.TabIndex = 3
        '
        'FormFinanalizPersonParams
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(788, 404)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFinanalizPersonParams"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Формирование финансового анализа"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WebBrowserFinanalizPerson As System.Windows.Forms.WebBrowser
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
