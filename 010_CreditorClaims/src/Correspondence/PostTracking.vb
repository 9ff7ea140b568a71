' Shared helpers for mail tracking: mapping a return-status filter to a nullable flag, checking
' that an id resolves to exactly one account transaction, and opening the tracking web page.
Namespace Correspondence
    Public Class PostTracking

        ''' <summary>
        ''' NoReturn gives True and Return gives False; None or any other value gives Nothing, so
        ''' the field goes unchecked.
        ''' </summary>
        Public Shared Function ToReturnFlag(ByVal kind As PostTracking.ReturnKind) As Boolean?
            Select Case kind
                Case ReturnKind.NoReturn : Return True
                Case ReturnKind.Return : Return False
            End Select
            Return Nothing
        End Function

        Public Enum ReturnKind As Short
            None = 0 'не проверять поле
            NoReturn = 1 'только не возвращенные
            [Return] = 2 'возвращенные
        End Enum

        ''' <summary>
        ''' Returns False for an empty id, for no result, or for any count other than one.
        ''' </summary>
        Public Shared Function IsSingleAccountTransaction(ByVal id As Guid) As Boolean
            If id = Guid.Empty Then Return False
            Dim transactions As GALRIRIX.GARTARO.Data.AccountDS = GALRIRIX.GARTARO.Data.BO.AccountTransactionBO.GetById(id, Nothing)
            If transactions Is Nothing Then Return False
            If transactions.AccountTransaction.Count = 0 OrElse transactions.AccountTransaction.Count > 1 Then Return False
            Return True
        End Function

        Public Shared Sub OpenTrackingPage(ByVal trackNumber As String)
            If Not String.IsNullOrEmpty(trackNumber) Then
                ' The track number is appended after "tracking#" to the configured link and opened
                ' through the shell.
                System.Diagnostics.Process.Start(String.Format(GALRIRIX.GARTARO.Common.Settings.Instance.RussianPostLink & "tracking#{0}", trackNumber))
            End If
        End Sub

    End Class
End Namespace
