Namespace CreditorClaims

    Partial Class DataExchangeForm

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            Dim formWidth As Integer = 1264
            Dim formHeight As Integer = 842
            Using formGraphics As Graphics = Me.CreateGraphics()
                Dim dpi As Integer = CInt(formGraphics.DpiX)
                Dim scale As Double = 1.0
                If dpi > 96 Then
                    scale = dpi / 96.0
                End If
                formWidth = CInt(formWidth / scale)
                formHeight = CInt(formHeight / scale)
            End Using
            Me.ClientSize = New Size(formWidth, formHeight)
            Me.MinimumSize = New Size(CType(Me.Size, Point))
            Me.MinimizeBox = False
            Me.Name = "FormDataExchange"
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Text = "Настройки обновления данных"
            Me.ResumeLayout(False)
        End Sub

    End Class

End Namespace
