Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PersonNameInput
    Inherits System.Windows.Forms.UserControl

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
        Me.components = New System.ComponentModel.Container()
        Me.tipPFIOButtons = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkDeleteFIO = New System.Windows.Forms.LinkLabel()
        Me.lnkPastePreviousFIO = New System.Windows.Forms.LinkLabel()
        Me.txtPMiddleName = New PlaceHolderTextBox()
        Me.txtPName = New PlaceHolderTextBox()
        Me.txtPLastName = New PlaceHolderTextBox()
        Me.tblLayoutPnl = New System.Windows.Forms.TableLayoutPanel()
        Me.tblLayoutPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'lnkDeleteFIO
        '
        Me.lnkDeleteFIO.AutoSize = True
        Me.lnkDeleteFIO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkDeleteFIO.Location = New System.Drawing.Point(530, 0)
        Me.lnkDeleteFIO.Name = "lnkDeleteFIO"
        Me.lnkDeleteFIO.Padding = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lnkDeleteFIO.Size = New System.Drawing.Size(60, 27)
        Me.lnkDeleteFIO.TabIndex = 4
        Me.lnkDeleteFIO.TabStop = True
        Me.lnkDeleteFIO.Text = "Удалить"
        '
        'lnkPastePreviousFIO
        '
        Me.lnkPastePreviousFIO.AutoSize = True
        Me.lnkPastePreviousFIO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkPastePreviousFIO.Location = New System.Drawing.Point(375, 0)
        Me.lnkPastePreviousFIO.Name = "lnkPastePreviousFIO"
        Me.lnkPastePreviousFIO.Padding = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lnkPastePreviousFIO.Size = New System.Drawing.Size(149, 27)
        Me.lnkPastePreviousFIO.TabIndex = 3
        Me.lnkPastePreviousFIO.TabStop = True
        Me.lnkPastePreviousFIO.Text = "Вставить из предыдущего"
        '
        'txtPMiddleName
        '
        Me.txtPMiddleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPMiddleName.ForeColor = System.Drawing.Color.Black
        Me.txtPMiddleName.Location = New System.Drawing.Point(251, 3)
        Me.txtPMiddleName.Name = "txtPMiddleName"
        Me.txtPMiddleName.PlaceHolder = "Отчество..."
        Me.txtPMiddleName.Size = New System.Drawing.Size(118, 21)
        Me.txtPMiddleName.TabIndex = 2
        '
        'txtPName
        '
        Me.txtPName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPName.ForeColor = System.Drawing.Color.Black
        Me.txtPName.Location = New System.Drawing.Point(127, 3)
        Me.txtPName.Name = "txtPName"
        Me.txtPName.PlaceHolder = "Имя..."
        Me.txtPName.Size = New System.Drawing.Size(118, 21)
        Me.txtPName.TabIndex = 1
        '
        'txtPLastName
        '
        Me.txtPLastName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPLastName.ForeColor = System.Drawing.Color.Black
        Me.txtPLastName.Location = New System.Drawing.Point(3, 3)
        Me.txtPLastName.Name = "txtPLastName"
        Me.txtPLastName.PlaceHolder = "Фамилия..."
        Me.txtPLastName.Size = New System.Drawing.Size(118, 21)
        Me.txtPLastName.TabIndex = 0
        '
        'tblLayoutPnl
        '
        Me.tblLayoutPnl.ColumnCount = 5
        Me.tblLayoutPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tblLayoutPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tblLayoutPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tblLayoutPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 155.0!))
        Me.tblLayoutPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.tblLayoutPnl.Controls.Add(Me.txtPLastName, 0, 0)
        Me.tblLayoutPnl.Controls.Add(Me.lnkDeleteFIO, 4, 0)
        Me.tblLayoutPnl.Controls.Add(Me.txtPName, 1, 0)
        Me.tblLayoutPnl.Controls.Add(Me.txtPMiddleName, 2, 0)
        Me.tblLayoutPnl.Controls.Add(Me.lnkPastePreviousFIO, 3, 0)
        Me.tblLayoutPnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLayoutPnl.Location = New System.Drawing.Point(0, 0)
        Me.tblLayoutPnl.Name = "tblLayoutPnl"
        Me.tblLayoutPnl.RowCount = 1
        Me.tblLayoutPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLayoutPnl.Size = New System.Drawing.Size(593, 27)
        Me.tblLayoutPnl.TabIndex = 5
        '
        'PreviousFIO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblLayoutPnl)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Name = "PreviousFIO"
        Me.Size = New System.Drawing.Size(593, 27)
        Me.tblLayoutPnl.ResumeLayout(False)
        Me.tblLayoutPnl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPLastName As PlaceHolderTextBox
    Friend WithEvents txtPName As PlaceHolderTextBox
    Friend WithEvents txtPMiddleName As PlaceHolderTextBox
    Friend WithEvents tipPFIOButtons As ToolTip
    Friend WithEvents lnkDeleteFIO As LinkLabel
    Friend WithEvents lnkPastePreviousFIO As LinkLabel
    Friend WithEvents tblLayoutPnl As TableLayoutPanel
End Class
End Namespace
