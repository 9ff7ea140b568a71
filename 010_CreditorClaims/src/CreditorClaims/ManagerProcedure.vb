Namespace CreditorClaims
''' <summary>What the procedure's letters are, as the financial analysis reads its requests (RequestItemModel.RequestType).</summary>
Public NotInheritable Class ManagerProcedure
    ''' <summary>
    ''' The request kinds of LetterCatalog.RequestLabels the reporter singles out: "Другое" (0) and
    ''' the notification of the state registration office (12, "Уведомление в Росреестр"); a request
    ''' about the debtor's spouse and one without a type have no key there.
    ''' </summary>
    Public Enum MailInTypeEnum
        RequestOther = 0
        RequestStateRegistration = 12
        RequestMortgage = GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel.SpouseRequestType
        Unknown = GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel.UnknownType
    End Enum
End Class
End Namespace
