Namespace CreditorClaims
Partial Class ProcedureMoveToRdForm

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.WebBrowser.ObjectForScripting = Me
        Me.ClientSize = New System.Drawing.Size(706, 404)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Перевод процедуры"
        SetFormAutoScale()
        AddHandler Load, AddressOf FormMoveToRd_Load
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
