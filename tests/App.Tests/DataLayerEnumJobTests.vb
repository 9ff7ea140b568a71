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

    ' The fee formula of the manager's reports (MasterDialogs, BaseGenerator) for an observation, the
    ' type a registered procedure carries: the temporary manager's tiers on the debtor's balance price
    ' (2 000 000 gives 25 000 + 1% of 1 000 000), from the base fee of 30 000.
    <Fact>
    Public Sub TheObservationsFeeFormulaTakesTheTemporaryManagersTiers()
        Dim observation = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)
        Dim formula As New Xml.XmlDocument()
        formula.LoadXml(GALRIRIX.GARTARO.Reports.ManagerFeeN.Instance.GetManagerFeeFormulaXml(New GALRIRIX.GARTARO.Reports.ManagerFeeN.Input(2000000, observation)))
        Assert.Equal({"30000", "35000"}, {formula.SelectSingleNode("//BaseFee").InnerText, formula.SelectSingleNode("//Result").InnerText})
    End Sub

    ' The text a letter's measures dialog (DictionaryMeasureDialog) writes for a request, built for the
    ' letter's procedure: the head of a debtor in bankruptcy (КП) is asked for the papers under art. 126,
    ' a citizen in the realization of his property (РИ) for his bank cards.
    <Fact>
    Public Sub TheRequestsTextNamesWhatTheProcedureAsksFor()
        Dim text = Function(procedureType As DBCommon.ManagerProcedureType, request As DBCommon.RequestTypeEnum)
                       Return New Hashing.RequestDescriptionBuilder(DBCommon.GetGuid(procedureType), Guid.Empty).BuildRequestDescription(request, "Иванову И.И.", "Запрос")
                   End Function
        Assert.Contains("конкурсному управляющему на основании абз. 2 п. 2 ст. 126", text(DBCommon.ManagerProcedureType.Bankruptcy, DBCommon.RequestTypeEnum.RequestToHead))
        Assert.Contains("финансовому управляющему всех имеющихся банковских карт", text(DBCommon.ManagerProcedureType.RI, DBCommon.RequestTypeEnum.RequestToDebitor))
    End Sub

End Class
