Namespace CreditorClaims
Partial Class CourtDocumentsForm
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FormCourtDocuments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width
        End If
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height - 20
        End If
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim w As Integer = CInt(System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim h As Integer = CInt(System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width * 0.75)
            Using graphics As System.Drawing.Graphics = Me.CreateGraphics()
                Dim dpiX = CInt(graphics.DpiX)
                Dim scale As Double = 1.0
                If dpiX > 96 Then
                    scale = dpiX / 96.0
                End If
                w = CInt(w / scale)
                h = CInt(h / scale)
            End Using
            Me.ClientSize = New System.Drawing.Size(h, w)
        End If
        Me.MaximizeBox = True
        Me.Name = "FormCourtDocuments"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Судебные акты "
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
