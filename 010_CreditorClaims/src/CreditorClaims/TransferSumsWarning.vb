' Shows the modal transfer-sums warning only when its setting is enabled; owner may be Nothing,
' and the form is disposed after closing.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
    Public Class TransferSumsWarning
        Public Shared Sub ShowTransferSumsWarning(Optional owner As IWin32Window = Nothing)
            If Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport Then
                Using wrn = New TransferWarningForm()
                    wrn.ShowDialog(owner)
                End Using
            End If
        End Sub
    End Class
End Namespace
