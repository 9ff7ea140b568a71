' Shows a warning that says whether transfers between the debtor's accounts are counted in report
' totals, based on a flag read from the shared Settings instance. The constructor and the options
' link both build the message from that flag, so the text follows changes made in the options
' dialog. Pressing OK stores the inverse of the "do not show again" checkbox as the warning's show
' flag.
Imports System.Text
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class TransferWarningForm

    Public Sub New()

        ' The flag is read before InitializeComponent, but the label is set only after it, because
        ' lblMessage exists only once the designer code has run.
        Dim considerTransferAccountTransactionsInTotalSum As Boolean = Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum()

        InitializeComponent()

        Me.lblMessage.Text = GetMessageText(considerTransferAccountTransactionsInTotalSum)
    End Sub

    Private Sub TransferWarningForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.pbIcon.Image = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Exclamation).ToBitmap()
        ' The checkbox shows the inverse of the stored flag: a stored True leaves it unchecked.
        Me.cbDoNotShowAgain.Checked = Not Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport

        Me.Text = Application.ProductName
    End Sub

    Private Sub linkFormProperties_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkFormProperties.LinkClicked
        Dim formProperties = New OptionsForm()
        ' Selecting the tab before ShowDialog opens the dialog directly on the account options.
        formProperties.tabProperties.SelectedTab = formProperties.TabAccountsUsing

        Using formProperties
            ' The message is rebuilt only on OK, so cancelling keeps the current text.
            If formProperties.ShowDialog(Me) = DialogResult.OK Then
                Dim considerTransferAccountTransactionsInTotalSum As Boolean = Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum()
                Me.lblMessage.Text = GetMessageText(considerTransferAccountTransactionsInTotalSum)
            End If
        End Using
    End Sub

    Private Function GetMessageText(considerTransferAccountTransactionsInTotalSum As Boolean) As String
        Dim messageBuilder = New StringBuilder()

        messageBuilder.Append("В итоговых суммах")
        ' False inserts " не" ("not"), so the sentence says transfers are not included in the
        ' totals.
        If Not considerTransferAccountTransactionsInTotalSum Then
            messageBuilder.Append(" не")
        End If

        messageBuilder.Append(" учитываются переносы денежных средств между счетами должника. ")
        messageBuilder.Append("Чтобы это изменить укажите соответствующую настройку в Параметрах генерации отчетов")

        Return messageBuilder.ToString()
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' This runs only on the OK click, so closing the form any other way keeps the stored flag.
        Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport = Not Me.cbDoNotShowAgain.Checked
    End Sub

End Class
End Namespace
