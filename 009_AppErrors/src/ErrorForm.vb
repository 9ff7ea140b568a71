''' <summary>
''' Окно сообщения об ошибке: текст ошибки и, по кнопке "Подробнее", ее полное описание
''' со всеми вложенными исключениями.
''' </summary>
Public Class ErrorForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents txtDetails As System.Windows.Forms.TextBox
    Friend WithEvents btnDetails As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button

    Public Sub New(ByVal ex As Exception)
        MyBase.New()
        InitializeComponent()

        ' Сообщение собирается из исключения и всех вложенных, от внешнего к внутреннему.
        Dim message As New System.Text.StringBuilder()
        ' When ex is Nothing the loop is skipped, but ex.ToString() below then throws
        ' NullReferenceException.
        Dim current As Exception = ex
        While Not current Is Nothing
            message.AppendLine(current.Message)
            current = current.InnerException
        End While
        ' Trim removes the newline left after the last message.
        lblMessage.Text = message.ToString().Trim()
        ' Exception.ToString gives the type, message and stack trace, including the inner
        ' exceptions.
        txtDetails.Text = ex.ToString()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMessage = New System.Windows.Forms.Label
        Me.txtDetails = New System.Windows.Forms.TextBox
        Me.btnDetails = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 12)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(416, 64)
        '
        'txtDetails
        '
        Me.txtDetails.Location = New System.Drawing.Point(12, 116)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        Me.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDetails.Size = New System.Drawing.Size(416, 200)
        Me.txtDetails.Visible = False
        Me.txtDetails.WordWrap = False
        '
        'btnDetails
        '
        Me.btnDetails.Location = New System.Drawing.Point(12, 84)
        Me.btnDetails.Name = "btnDetails"
        Me.btnDetails.Size = New System.Drawing.Size(92, 24)
        Me.btnDetails.Text = "Подробнее"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(336, 84)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(92, 24)
        Me.btnOK.Text = "ОК"
        '
        'ErrorForm
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(440, 120)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.txtDetails)
        Me.Controls.Add(Me.btnDetails)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ErrorForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ошибка"
        Me.ResumeLayout(False)
    End Sub

    Private Sub btnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetails.Click
        ' Описание показывается один раз: окно вырастает под него, кнопка становится недоступна.
        txtDetails.Visible = True
        ' 328 is the details box top (116) plus its height (200) plus a 12-pixel margin.
        Me.ClientSize = New System.Drawing.Size(440, 328)
        btnDetails.Enabled = False
    End Sub

End Class
