Namespace CreditorClaims
''' <summary>
''' Whom a request or a mailing is about: the debtor, the debtor's spouse, the persons in a
''' subsidiary liability case, or the creditors notified. The mailing leaves the reports out of
''' every role but the debtor's (MailOutGenerator.IsReportExcluded: roles 2 to 4).
''' </summary>
Public Enum PartyRole
    Debtor = 1
    Spouse = 2
    Subsidiary = 3
    CreditorsNotification = 4
End Enum
End Namespace
