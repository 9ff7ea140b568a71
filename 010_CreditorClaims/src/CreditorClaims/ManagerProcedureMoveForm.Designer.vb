Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ManagerProcedureMoveForm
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
        Me.wbMoveProcedure = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbMoveProcedure
        '
        Me.wbMoveProcedure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbMoveProcedure.Location = New System.Drawing.Point(0, 0)
        Me.wbMoveProcedure.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbMoveProcedure.Name = "wbMoveProcedure"
        Me.wbMoveProcedure.Size = New System.Drawing.Size(704, 361)
        Me.wbMoveProcedure.TabIndex = 0
        '
        'FormMoveProcedure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 361)
        Me.Controls.Add(Me.wbMoveProcedure)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMoveProcedure"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Перевод процедуры"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wbMoveProcedure As WebBrowser
End Class
End Namespace
