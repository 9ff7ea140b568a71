Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data

' The procedure types' names (DBCommon.ManagerProcedureType) on the procedure types their callers mean.
Public Class DataLayerEnumJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' The debtor card's "Карты" offers the bank cards' handover act in the two bankruptcy procedures,
    ' the bankruptcy (КП) and the citizen's property realization (РИ, DAndGBankruptcy).
    <Fact>
    Public Sub TheCardsHandoverActIsOfferedInTheCitizensPropertyRealization()
        Dim realization = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI)
        Using cards As New DebtorCardsForm(Guid.NewGuid(), realization, Guid.NewGuid())
            cards.Show()
            Assert.True(cards.btnBankTransferCertificate.Visible)
        End Using
    End Sub

End Class
