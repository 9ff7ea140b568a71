Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The orders section of the mail: a document opens in MailOtherDialog (document_type 4), deletion removes the selected ones.
''' </summary>
Public Class MailOrderController
    Inherits MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view, MailOtherDS.document_enum.order)
        MailOrderControllerInstance = Me
    End Sub

    Public Shared Property MailOrderControllerInstance As MailOrderController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOrderControllerInstance = New MailOrderController(view)
    End Sub
End Class
End Namespace
