' Displays one action log record: the constructor copies its four arguments into controls and
' reports the form caption to analytics.
Imports GALRIRIX.GARTARO.Analytics


Namespace CreditorClaims
Public Class ActionLogRecordForm
    Public Sub New(ByVal actionType As String, ByVal registeredAt As DateTime, ByVal userName As String, ByVal description As String)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Label2.Text = actionType
        ' Long date and long time, in the current culture, joined by one space.
        Label4.Text = registeredAt.ToLongDateString() & " " & registeredAt.ToLongTimeString()
        Label6.Text = userName
        TextBox1.Text = description
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Public Sub HandleCloseClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
