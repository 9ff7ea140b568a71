Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class AboutForm
    Inherits Form
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub Load_(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim sb As New StringBuilder

        sb.Append("ООО «Компания-Пример»").Append(vbCrLf)
        sb.Append(vbCrLf)
        sb.Append("Россия, 000000, Примерная область,").Append(vbCrLf)
        sb.Append("г. Примерск, ул. Примерная, дом 1").Append(vbCrLf)
        sb.Append("телефоны: +7 (000) 000 00 00, +7 (000) 000 00 01").Append(vbCrLf)
        sb.Append("Email: ").Append(GALRIRIX.GARTARO.Common.Settings.Instance.InfoEmail).Append(vbCrLf)
        sb.Append("интернет: http://www.company.example").Append(vbCrLf)
        sb.Append(vbCrLf)
        sb.Append("Техническая поддержка").Append(vbCrLf)
        sb.Append("Email: ").Append(GALRIRIX.GARTARO.Common.Settings.Instance.SupportEmail).Append(vbCrLf)
        sb.Append("Телефоны: +7 (000) 000 00 00, +7 (000) 000 00 01").Append(vbCrLf)
        sb.Append("Режим работы: пн.-пт. 07.00-19.00(мск)").Append(vbCrLf)
        sb.Append("                           сб.-вс. 10.00-14.00(мск)").Append(vbCrLf)
        sb.Append(vbCrLf)
        ' Each optional line is added only when its value is non-empty, so a missing contract
        ' number simply leaves no line.
        If Not String.IsNullOrEmpty(StartupModule.PendingConfig.ContractNumber) Then
            sb.Append("Договор: " & StartupModule.PendingConfig.ContractNumber).Append(vbCrLf)
        End If
        If Not String.IsNullOrEmpty(StartupModule.PendingConfig.EfirNumber) Then
            ' This is the last line, so it gets no trailing line break and the text box ends
            ' without an empty row.
            sb.Append("ЕФРСБ: " & StartupModule.PendingConfig.EfirNumber)
        End If

        Me.txtInfo.Text = sb.ToString()
        Me.txtVersion.Text = ProductInfo.ProductVersionFull
        Me.lblCopyright.Text = GALRIRIX.GARTARO.Common.Settings.Instance.Copyright
    End Sub
End Class
End Namespace
