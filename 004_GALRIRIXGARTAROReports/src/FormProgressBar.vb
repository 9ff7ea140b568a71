' Shows a progress window that counts up to a given maximum and, on Load, places itself relative
' to the window position and size kept in Settings.
Imports GALRIRIX.GARTARO.Common

Public Class FormProgressBar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Public "

    Public Sub New(ByVal maxValue As Integer)
        Me.New()

        ProgressBar.Maximum = maxValue
        ' Step is a twentieth of the maximum, so 100 gives 5, but MakeStep advances by 1 and stops
        ' at Maximum.
        ProgressBar.Step = CInt(Math.Round(maxValue / 20))
    End Sub

    Public Sub MakeStep()
        If ProgressBar.Value < ProgressBar.Maximum Then
            ProgressBar.Value += 1
        End If
    End Sub

#End Region

#Region " Private "

    Private Sub FormProgressBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Left = Settings.Instance.AWindowLeft
        ' When half the stored width exceeds 175, the window moves right by the excess, so a width
        ' of 800 adds 225; otherwise it moves a fixed 50.
        If Settings.Instance.AWindowWidth / 2 > 175 Then
            Left = Left + CInt(Settings.Instance.AWindowWidth / 2 - 175)
        Else
            Left = Left + 50
        End If

        Top = Settings.Instance.AWindowTop
        If Settings.Instance.AWindowHeight / 2 > 25 Then
            Top = Top + CInt(Settings.Instance.AWindowHeight / 2 - 25)
        Else
            Top = Top + 50
        End If

    End Sub

#End Region

End Class
