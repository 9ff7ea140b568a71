Namespace CreditorClaims
''' <summary>
''' Names of the document parameters the manager's facsimile signature is put in with: the stamp
''' parameter and the type of the general (plain text) parameters they are.
''' </summary>
Public NotInheritable Class OAHelper
    Public Const FAX_STAMP_PARAM As String = "param_fax_sign_person_stamp"
    Public Const PARAM_GENERAL As String = "text"

    Private Sub New()
    End Sub
End Class
End Namespace
