Namespace GALRIRIX.GARTARO.Data.CS
''' <summary>
''' Tells that the sale's proceeds are recorded on the debtor's accounts; the link to the accounts
''' summary closes it with Ignore, OK with OK.
''' </summary>
Public Class FormMessageboxWithLink
    Inherits Form

    Public Sub New()
        Dim message As New Label() With {.Text = "Поступление от продажи учитывается на счетах должника.", .Location = New Point(12, 12), .AutoSize = True}
        Dim link As New LinkLabel() With {.Text = "Перейти к сводке по счетам", .Location = New Point(12, 36), .AutoSize = True}
        AddHandler link.LinkClicked, Sub()
                                         DialogResult = DialogResult.Ignore
                                     End Sub
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(12, 64)}
        Controls.AddRange(New Control() {message, link, btnOk})
        AcceptButton = btnOk
        Text = Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 100)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
