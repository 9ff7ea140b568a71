Imports GALRIRIX.GARTARO.Data.BO

Namespace Cases
''' <summary>
''' The outgoing mail section: a letter opens in DictionaryMeasureDialog, deletion removes the selected letters.
''' </summary>
Public Class MailOutController
    Inherits CreditorClaims.MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        MailOutControllerInstance = Me
    End Sub

    Public Shared Property MailOutControllerInstance As MailOutController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOutControllerInstance = New MailOutController(view)
    End Sub

    Protected Overrides Function CreatePropsDialog(ByVal mailId As Guid) As Form
        Return New MailIn.DictionaryMeasureDialog(GARTAROState.ManProcId, mailId, CreditorClaims.GartaroState.CurrentUser2.Id, Nothing, False, False)
    End Function

    Protected Overrides Sub DeleteRecord(ByVal mailId As Guid)
        MailOutBO.Delete(mailId)
    End Sub
End Class
End Namespace
