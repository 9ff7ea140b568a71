' Notifies about an update file: the constructor stores its path, Load puts the version parsed
' from its name into the label, and the run link hands the path and this form to UpdateManager.
Namespace CreditorClaims
Public Class UpdateNotificationForm

    Private UpdateFileName As String = String.Empty

    Public Sub New(ByVal fileName As String)

        ' Этот вызов является обязательным конструктором.
        InitializeComponent()

        ' Добавьте все инициализации после вызова InitializeComponent().
        UpdateFileName = fileName

    End Sub

    Private Sub FormUpdateNotification_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = Label1.Text.Replace("3.12.0.1", GetVersionNumber(UpdateFileName))
    End Sub

    Private Function GetVersionNumber(fileName As String) As String
        Dim vr() = IO.Path.GetFileNameWithoutExtension(fileName).Split("-")
        Return vr(1)
    End Function

    Private Sub lnkClose_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkClose.LinkClicked
        ' Close
        Me.Close()
    End Sub

    Private Sub lnkRunUpdate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkRunUpdate.LinkClicked
        ' Run update
        UpdateManager.GetInstance.RunUpdater(UpdateFileName, Me)
    End Sub

End Class
End Namespace
