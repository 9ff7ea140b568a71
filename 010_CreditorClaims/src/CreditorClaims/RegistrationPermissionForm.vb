Namespace CreditorClaims
''' <summary>
''' Opened by MailInPropsForm for an answer to a request to the traffic police (reply type 2): a vehicle
''' registered to the debtor that the answer reports is entered as a new item of the procedure's estate
''' in the vehicle group, with the program's item editor.
''' </summary>
Public Class RegistrationPermissionForm
    Inherits ItemEditForm

    Public Sub New(ByVal manProcId As Guid)
        MyBase.New(Guid.Empty, GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.SystemItemGroups.Vehicle), manProcId)
    End Sub
End Class
End Namespace
