Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The agreements section of the mail: an agreement opens in MailOtherDialog (document_type 3), deletion removes the selected ones.
''' </summary>
Public Class MailAgreementController
    Inherits MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view, MailOtherDS.document_enum.agreement)
        MailAgreementControllerInstance = Me
    End Sub

    Public Shared Property MailAgreementControllerInstance As MailAgreementController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailAgreementControllerInstance = New MailAgreementController(view)
    End Sub
End Class
End Namespace
