Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The current claim linked to a money transaction: its form opened from the transaction, and the saving of both.</summary>
Public NotInheritable Class ClaimLinkDialogs

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens the linked current claim (in the given registry data) with the settings; after OK gives
    ''' the form's claim and transaction data, Nothing when cancelled.
    ''' </summary>
    Public Shared Function OpenClaim(ByVal manProcId As Guid, ByVal registry As CreditorRegistryDS, ByVal claimId As Guid, ByVal transactionId As Guid,
                                     ByVal settings As CreditorClaimForm3.SettingFlagsHolder, ByVal owner As IWin32Window) As ClaimDataSources
        Using form As New CreditorClaimForm3(manProcId, registry, claimId, False, False, transactionId)
            form.Settings = settings
            If form.ShowDialog(owner) <> DialogResult.OK Then Return Nothing
            Return New ClaimDataSources With {.RegistryDS = form.CreditorRegDS, .AccDS = form.AccDS}
        End Using
    End Function

    ''' <summary>Saves the claim data and the transactions in one database transaction; False (after the message) when that fails.</summary>
    Public Shared Function SaveChanges(ByVal registry As CreditorRegistryDS, ByVal accounts As AccountDS) As Boolean
        Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            CreditorClaimBO.Create(registry, String.Empty, transaction)
            If accounts IsNot Nothing Then AccountTransactionBO.Update(accounts, transaction)
            transaction.Commit()
            Return True
        Catch ex As Exception
            transaction.Rollback()
            Alert.Error("Ошибка при сохранении текущего требования", ex)
            Return False
        End Try
    End Function

End Class
End Namespace
