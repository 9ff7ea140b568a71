Namespace CreditorClaims
Partial Class AccountGroupListForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ctlList As System.Windows.Forms.ListView
    Friend WithEvents lblDeptorAccountGroupNotFound As System.Windows.Forms.Label
    Friend WithEvents btnAssignDeptorAccountGroup As System.Windows.Forms.Button
    Friend WithEvents pnlCreateDebtorAccountGroup As System.Windows.Forms.Panel
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ctlList = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.lblDeptorAccountGroupNotFound = New System.Windows.Forms.Label()
        Me.btnAssignDeptorAccountGroup = New System.Windows.Forms.Button()
        Me.pnlCreateDebtorAccountGroup = New System.Windows.Forms.Panel()
        Me.pnlCreateDebtorAccountGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDelete
        '
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(360, 192)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(96, 24)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Удалить"
        '
        'btnEdit
        '
        Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEdit.Location = New System.Drawing.Point(360, 160)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(96, 24)
        Me.btnEdit.TabIndex = 3
        Me.btnEdit.Text = "Свойства"
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(360, 128)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(96, 24)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "Добавить…"
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Наименование"
        Me.ColumnHeader1.Width = 164
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(360, 57)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Закрыть"
        '
        'ctlList
        '
        Me.ctlList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader5})
        Me.ctlList.FullRowSelect = True
        Me.ctlList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ctlList.HideSelection = False
        Me.ctlList.Location = New System.Drawing.Point(4, 57)
        Me.ctlList.MultiSelect = False
        Me.ctlList.Name = "ctlList"
        Me.ctlList.Size = New System.Drawing.Size(340, 268)
        Me.ctlList.TabIndex = 0
        Me.ctlList.UseCompatibleStateImageBehavior = False
        Me.ctlList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Текущий остаток"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader5.Width = 163
        '
        'lblDeptorAccountGroupNotFound
        '
        Me.lblDeptorAccountGroupNotFound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeptorAccountGroupNotFound.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDeptorAccountGroupNotFound.Location = New System.Drawing.Point(0, 0)
        Me.lblDeptorAccountGroupNotFound.Name = "lblDeptorAccountGroupNotFound"
        Me.lblDeptorAccountGroupNotFound.Size = New System.Drawing.Size(463, 49)
        Me.lblDeptorAccountGroupNotFound.TabIndex = 5
        Me.lblDeptorAccountGroupNotFound.Text = "У вас нет учётной группы средств должника ""Основной"", поэтому вы не увидите движений по основному счету должника. Создайте её либо назначьте одну из существующих пользовательских групп." & vbCrLf
        '
        'btnAssignDeptorAccountGroup
        '
        Me.btnAssignDeptorAccountGroup.Location = New System.Drawing.Point(360, 239)
        Me.btnAssignDeptorAccountGroup.Name = "btnAssignDeptorAccountGroup"
        Me.btnAssignDeptorAccountGroup.Size = New System.Drawing.Size(96, 39)
        Me.btnAssignDeptorAccountGroup.TabIndex = 7
        Me.btnAssignDeptorAccountGroup.Text = "Назначить основной"
        Me.btnAssignDeptorAccountGroup.UseVisualStyleBackColor = True
        Me.btnAssignDeptorAccountGroup.Visible = False
        '
        'pnlCreateDebtorAccountGroup
        '
        Me.pnlCreateDebtorAccountGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.pnlCreateDebtorAccountGroup.Controls.Add(Me.lblDeptorAccountGroupNotFound)
        Me.pnlCreateDebtorAccountGroup.Location = New System.Drawing.Point(2, 2)
        Me.pnlCreateDebtorAccountGroup.Name = "pnlCreateDebtorAccountGroup"
        Me.pnlCreateDebtorAccountGroup.Size = New System.Drawing.Size(463, 49)
        Me.pnlCreateDebtorAccountGroup.TabIndex = 8
        '
        'AccountGroupListForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(466, 336)
        Me.Controls.Add(Me.pnlCreateDebtorAccountGroup)
        Me.Controls.Add(Me.btnAssignDeptorAccountGroup)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.ctlList)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAccountList"
        Me.Padding = New System.Windows.Forms.Padding(4, 8, 4, 8)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Список учётных групп"
        Me.pnlCreateDebtorAccountGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class

End Namespace
