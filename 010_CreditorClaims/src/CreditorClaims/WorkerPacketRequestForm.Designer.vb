Namespace CreditorClaims
Partial Class WorkerPacketRequestForm

    Private Sub InitializeComponent()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.MinimumSize = New System.Drawing.Size(860, 900)

        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width
        End If
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.MinimumSize = New System.Drawing.Size(Me.MinimumSize.Width, System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height - 20)
            Me.Height = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height - 20
        End If

        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim m_height = CInt(System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim m_width = CInt(System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Width * 0.75)

            Using graphics = Me.CreateGraphics()
                Dim ldpiX = CInt(graphics.DpiX)

                Dim rate = 1.0
                If ldpiX > 96 Then
                    rate = ldpiX / 96
                End If

                m_height = CInt(m_height / rate)
                m_width = CInt(m_width / rate)
            End Using
            Me.ClientSize = New System.Drawing.Size(m_width, m_height)
        End If

        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FormWorkersPacketRequest"
        Me.Text = "Уведомления сотрудников об увольнении"
    End Sub

End Class
End Namespace
