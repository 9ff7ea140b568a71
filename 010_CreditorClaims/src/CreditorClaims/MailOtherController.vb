Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The other documents section of the mail: a document opens in MailOtherDialog (document_type 5), deletion removes the selected ones.
''' </summary>
Public Class MailOtherController
    Inherits MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view, MailOtherDS.document_enum.other)
        MailOtherControllerInstance = Me
    End Sub

    Public Shared Property MailOtherControllerInstance As MailOtherController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOtherControllerInstance = New MailOtherController(view)
    End Sub
End Class
End Namespace
